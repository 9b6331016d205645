/*
 * Creates a push subscription on one user's calendar through the shared Exchange service object.
 * It impersonates the user for that call only and holds esLock throughout, so no other call on es
 * sees the impersonation.
 */
using System;
using System.Threading;
using Microsoft.Exchange.WebServices.Data;

namespace UCUsers
{
    partial class XchgAvailability
    {
        /// <summary>
        /// Subscribes the user's calendar to push notifications sent to this service's listener (port 21020);
        /// returns the subscription id, or an empty string when Exchange refuses.
        /// </summary>
        private string subscribeToUser(string user)
        {
            // finally clears ImpersonatedUserId and releases the lock on both the success path and
            // the failure path.
            Monitor.Enter(this.esLock);
            try
            {
                this.es.ImpersonatedUserId = new ImpersonatedUserId(ConnectingIdType.SmtpAddress, user);
                // The callback goes to the host's first base address, with a status frequency of 1
                // minute and no watermark. Only Created, Modified and Deleted events are
                // requested.
                PushSubscription subscription = this.es.SubscribeToPushNotifications(
                    new[] { new FolderId(WellKnownFolderName.Calendar) }, this.host.BaseAddresses[0], 1, null,
                    EventType.Created, EventType.Modified, EventType.Deleted);
                OnLog(String.Format("Subscribed to calendar of {0}: {1}", user, subscription.Id), 1);
                return subscription.Id;
            }
            catch (Exception e)
            {
                log.Fatal("Exception while subscribing to user", e);
                // Read as LogEventArgs levels, 131 is 128 + 3: detail level 3, also sent to the UC
                // Server's log.
                OnLog(String.Format("Could not subscribe to calendar of '{0}' because: {1}", user, e.Message), 131);
                return String.Empty;
            }
            finally
            {
                this.es.ImpersonatedUserId = null;
                Monitor.Exit(this.esLock);
            }
        }
    }
}
