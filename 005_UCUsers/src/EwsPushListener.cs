/*
 * Receives Exchange push notifications as a WCF service with one catch-all operation.
 * SendNotification reads the SOAP body into LINQ to XML and checks each Notification's
 * SubscriptionId against Subscribers. For a known id it raises EwsPushEvent once per child element
 * whose name ends in Event, and PushNotificationEvent.From turns that element into an item or
 * folder event. The reply tells Exchange to keep the subscription (OK) or drop it (Unsubscribe).
 * The single service instance may run several calls at once, so Subscribers is read under its own
 * lock.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Xml;
using System.Xml.Linq;
using Microsoft.Exchange.WebServices.Data;

namespace EwsPushListener
{
    /// <summary>
    /// The push notification contract Exchange calls on the subscriber's callback URL.
    /// </summary>
    [ServiceContract(Namespace = ListenService.Messages)]
    public interface INotificationServiceBinding
    {
        /// <summary>
        /// Action and ReplyAction set to * route every incoming SOAP action to this one method,
        /// which parses the raw message itself.
        /// </summary>
        [OperationContract(Action = "*", ReplyAction = "*")]
        Message SendNotification(Message request);
    }

    /// <summary>
    /// Takes Exchange's SendNotification requests: raises EwsPushEvent for each event of a known subscription and
    /// answers OK, or Unsubscribe for a subscription that isn't (or no longer is) in Subscribers.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class ListenService : INotificationServiceBinding
    {
        public const string Messages = "http://schemas.microsoft.com/exchange/services/2006/messages";
        public const string Types = "http://schemas.microsoft.com/exchange/services/2006/types";
        /// <summary>
        /// m and t qualify element names in the messages and types namespaces; a string converts to
        /// XNamespace implicitly.
        /// </summary>
        private static readonly XNamespace m = Messages, t = Types;

        /// <summary>
        /// Raised on the WCF thread handling the request, so with ConcurrencyMode.Multiple handlers
        /// may run concurrently; e is an EwsPushEventArgs.
        /// </summary>
        public event EventHandler EwsPushEvent;

        /// <summary>
        /// Ids of subscriptions still wanted; SendNotification reads it under lock (Subscribers),
        /// so writers need the same lock.
        /// </summary>
        public List<string> Subscribers { get; } = new List<string>();

        public Message SendNotification(Message request)
        {
            // Stays OK unless some notification in the batch has an unknown id; one unknown id
            // makes the whole reply Unsubscribe, while the known ones in the same body still raise
            // their events.
            string status = "OK";
            try
            {
                XElement body;
                using (XmlDictionaryReader reader = request.GetReaderAtBodyContents())
                {
                    // The first node of the body is the SendNotification element; Descendants then
                    // finds Notification elements at any depth beneath it.
                    body = (XElement)XNode.ReadFrom(reader);
                }
                foreach (XElement notification in body.Descendants(m + "Notification"))
                {
                    string subscriptionId = (string)notification.Element(t + "SubscriptionId");
                    bool known;
                    lock (Subscribers)
                    {
                        known = Subscribers.Contains(subscriptionId);
                    }
                    if (!known)
                    {
                        status = "Unsubscribe";
                        continue;
                    }
                    // Matches elements such as ModifiedEvent, DeletedEvent or StatusEvent but not
                    // SubscriptionId or PreviousWatermark; removing Event from the local name
                    // turns ModifiedEvent into Modified.
                    foreach (XElement ev in notification.Elements().Where(e => e.Name.LocalName.EndsWith("Event")))
                    {
                        OnEwsPushEvent(new EwsPushEventArgs(subscriptionId, ev.Name.LocalName.Replace("Event", ""), PushNotificationEvent.From(ev)));
                    }
                }
            }
            catch (Exception)
            {
            }
            // The reply is built from status as it stands at this point, even after a failure
            // above, and keeps the request's SOAP version.
            var result = new XElement(m + "SendNotificationResult", new XElement(m + "SubscriptionStatus", status));
            return Message.CreateMessage(request.Version, Messages + "/SendNotificationResponse", result.CreateReader());
        }

        private void OnEwsPushEvent(EwsPushEventArgs e)
        {
            // The ?. operator reads the delegate once, so a handler removed just before the call
            // cannot lead to a call on null.
            EwsPushEvent?.Invoke(this, e);
        }
    }

    public class EwsPushEventArgs : EventArgs
    {
        public EwsPushEventArgs(string subscriptionId, string eventName, PushNotificationEvent notificationEvent)
        {
            SubscriptionId = subscriptionId;
            EventName = eventName;
            NotificationEvent = notificationEvent;
        }

        public string SubscriptionId { get; }

        /// <summary>Status, Created, Modified, Deleted, Moved, Copied, NewMail or FreeBusyChanged.</summary>
        public string EventName { get; }

        /// <summary>The item or folder event, null for a status event.</summary>
        public PushNotificationEvent NotificationEvent { get; }
    }

    public abstract class PushNotificationEvent
    {
        private static readonly XNamespace t = ListenService.Types;

        public EventType EventType { get; set; }
        public DateTime Timestamp { get; set; }
        public FolderId ParentFolderId { get; set; }

        internal static PushNotificationEvent From(XElement ev)
        {
            // Returns null for a status event and for any name that is not an EventType member;
            // Enum.TryParse here is case-sensitive.
            if (!Enum.TryParse(ev.Name.LocalName.Replace("Event", ""), out EventType type) || type == EventType.Status) return null;
            PushNotificationEvent result;
            // An ItemId child marks an item event; anything else becomes a folder event, whose
            // FolderId is built from a null id when that element is missing.
            if (ev.Element(t + "ItemId") != null)
                result = new PushItemEvent { ItemId = new ItemId((string)ev.Element(t + "ItemId").Attribute("Id")) };
            else
                result = new PushFolderEvent { FolderId = new FolderId((string)ev.Element(t + "FolderId")?.Attribute("Id")) };
            result.EventType = type;
            // TimeStamp is parsed in the machine's culture; when it is absent or unreadable, the
            // current UTC time is used instead.
            result.Timestamp = DateTime.TryParse((string)ev.Element(t + "TimeStamp"), out DateTime when) ? when : DateTime.UtcNow;
            result.ParentFolderId = new FolderId((string)ev.Element(t + "ParentFolderId")?.Attribute("Id"));
            return result;
        }
    }

    public class PushItemEvent : PushNotificationEvent
    {
        public ItemId ItemId { get; set; }
    }

    public class PushFolderEvent : PushNotificationEvent
    {
        public FolderId FolderId { get; set; }
    }
}
