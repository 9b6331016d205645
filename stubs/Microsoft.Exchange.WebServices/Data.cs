// Stand-in for the Exchange Web Services managed API (Microsoft.Exchange.WebServices) that 005_UCUsers calls: only
// the members it uses. There is no Exchange here: each mailbox is a file <smtp address>.xml in the folder
// MailboxStore.Folder(service URL) (appointments, out-of-office, working hours), which a run or a test writes; a push
// subscription posts the calendar's changes to its callback URL as EWS SendNotification requests.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Net;

namespace Microsoft.Exchange.WebServices.Autodiscover
{
    /// <summary>Holds the namespace that the callers import; the stand-in has no autodiscover service.</summary>
    internal static class AutodiscoverNamespace
    {
    }
}

namespace Microsoft.Exchange.WebServices.Data
{
    public enum ExchangeVersion { Exchange2007_SP1, Exchange2010, Exchange2010_SP1, Exchange2010_SP2, Exchange2013 }
    public enum WellKnownFolderName { Calendar, Root, Inbox }
    public enum ConnectingIdType { PrincipalName, SID, SmtpAddress }
    public enum AppointmentType { Single, Occurrence, Exception, RecurringMaster }
    public enum LegacyFreeBusyStatus { Free, Tentative, Busy, OOF, WorkingElsewhere, NoData }
    public enum Sensitivity { Normal, Personal, Private, Confidential }
    public enum Importance { Low, Normal, High }
    public enum OofState { Disabled, Enabled, Scheduled }
    public enum OofExternalAudience { None, Known, All }
    public enum ServiceError { NoError, ErrorAccessDenied, ErrorItemNotFound, ErrorFolderNotFound }
    public enum EventType { Status, NewMail, Deleted, Modified, Moved, Copied, Created, FreeBusyChanged }
    public enum MeetingAttendeeType { Organizer, Required, Optional, Room, Resource }
    public enum AvailabilityData { FreeBusy, Suggestions, FreeBusyAndSuggestions }
    public enum BasePropertySet { IdOnly, FirstClassProperties }
    public enum DayOfTheWeek { Sunday, Monday, Tuesday, Wednesday, Thursday, Friday, Saturday, Day, Weekday, WeekendDay }

    public class WebCredentials
    {
        public WebCredentials(string username, string password) : this(username, password, "") { }
        public WebCredentials(string username, string password, string domain)
        {
            Credentials = new NetworkCredential(username, password, domain);
        }
        public NetworkCredential Credentials { get; }
    }

    public class ImpersonatedUserId
    {
        public ImpersonatedUserId(ConnectingIdType idType, string id)
        {
            IdType = idType;
            Id = id;
        }
        public ConnectingIdType IdType { get; set; }
        public string Id { get; set; }
    }

    public class ServiceId
    {
        public ServiceId(string uniqueId) { UniqueId = uniqueId; }
        public string UniqueId { get; set; }
        public override bool Equals(object obj) { return obj is ServiceId other && other.GetType() == GetType() && other.UniqueId == UniqueId; }
        public override int GetHashCode() { return (UniqueId ?? "").GetHashCode(); }
        public override string ToString() { return UniqueId; }
    }

    public class ItemId : ServiceId
    {
        public ItemId(string uniqueId) : base(uniqueId) { }
    }

    public class FolderId : ServiceId
    {
        public FolderId(string uniqueId) : base(uniqueId) { }
        public FolderId(WellKnownFolderName name) : base(name.ToString()) { }
    }

    public class ExchangeServerInfo
    {
        public int MajorVersion { get; set; }
        public int MinorVersion { get; set; }
        public int MajorBuildNumber { get; set; }
        public int MinorBuildNumber { get; set; }
        public string VersionString { get; set; }
    }

    public class ServiceResponseException : Exception
    {
        public ServiceResponseException(ServiceError errorCode, string message) : base(message) { ErrorCode = errorCode; }
        public ServiceError ErrorCode { get; }
    }

    public class StringList : List<string>
    {
        public StringList() { }
        public StringList(IEnumerable<string> strings) : base(strings) { }
    }

    public class MessageBody
    {
        public string Text { get; set; }
        public static implicit operator MessageBody(string text) { return new MessageBody { Text = text }; }
        public override string ToString() { return Text; }
    }

    public class TimeWindow
    {
        public TimeWindow() { }
        public TimeWindow(DateTime startTime, DateTime endTime) { StartTime = startTime; EndTime = endTime; }
        public DateTime StartTime { get; set; }
        public DateTime EndTime { get; set; }
    }

    public class OofReply
    {
        public OofReply() { Message = ""; }
        public OofReply(string message) { Message = message; }
        public string Message { get; set; }
        public string Culture { get; set; } = "en-US";
        public static implicit operator OofReply(string message) { return new OofReply(message); }
        public override string ToString() { return Message; }
    }

    public class OofSettings
    {
        public OofSettings()
        {
            InternalReply = new OofReply();
            ExternalReply = new OofReply();
        }
        public OofState State { get; set; }
        public OofExternalAudience ExternalAudience { get; set; }
        public TimeWindow Duration { get; set; }
        public OofReply InternalReply { get; set; }
        public OofReply ExternalReply { get; set; }
    }

    public class WorkingHours
    {
        public Collection<DayOfTheWeek> DaysOfTheWeek { get; } = new Collection<DayOfTheWeek>();
        public TimeSpan StartTime { get; set; }
        public TimeSpan EndTime { get; set; }
    }

    public class AttendeeInfo
    {
        public AttendeeInfo(string smtpAddress, MeetingAttendeeType attendeeType, bool excludeConflicts)
        {
            SmtpAddress = smtpAddress;
            AttendeeType = attendeeType;
            ExcludeConflicts = excludeConflicts;
        }
        public string SmtpAddress { get; }
        public MeetingAttendeeType AttendeeType { get; }
        public bool ExcludeConflicts { get; }
    }

    public class AttendeeAvailability
    {
        public WorkingHours WorkingHours { get; set; }
    }

    public class GetUserAvailabilityResults
    {
        public Collection<AttendeeAvailability> AttendeesAvailability { get; } = new Collection<AttendeeAvailability>();
    }

    public class ItemSchema
    {
        public static readonly string ItemClass = "ItemClass";
    }

    public abstract class SearchFilter
    {
        public class IsEqualTo : SearchFilter
        {
            public IsEqualTo(string property, object value) { Property = property; Value = value; }
            public string Property { get; }
            public object Value { get; }
        }
    }

    public class ItemView
    {
        public ItemView(int pageSize) { PageSize = pageSize; }
        public int PageSize { get; }
    }

    public class CalendarView
    {
        public CalendarView(DateTime startDate, DateTime endDate) { StartDate = startDate; EndDate = endDate; }
        public DateTime StartDate { get; }
        public DateTime EndDate { get; }
    }

    public class FindItemsResults<T> : IEnumerable<T>
    {
        public FindItemsResults(IList<T> items) { Items = new Collection<T>(items); }
        public Collection<T> Items { get; }
        public int TotalCount { get { return Items.Count; } }
        public IEnumerator<T> GetEnumerator() { return Items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return Items.GetEnumerator(); }
    }

    public class GetItemResponse
    {
        public Item Item { get; set; }
    }

    public class ServiceResponseCollection<T> : IEnumerable<T>
    {
        private readonly List<T> responses;
        public ServiceResponseCollection(IEnumerable<T> responses) { this.responses = responses.ToList(); }
        public T this[int index] { get { return responses[index]; } }
        public int Count { get { return responses.Count; } }
        public IEnumerator<T> GetEnumerator() { return responses.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return responses.GetEnumerator(); }
    }

    public class PushSubscription
    {
        public PushSubscription(string id, string watermark) { Id = id; Watermark = watermark; }
        public string Id { get; }
        public string Watermark { get; }
    }

    public class Folder
    {
        public FolderId Id { get; set; }
        public string DisplayName { get; set; }

        public static Folder Bind(ExchangeService service, WellKnownFolderName name)
        {
            return Bind(service, new FolderId(name));
        }

        public static Folder Bind(ExchangeService service, FolderId id)
        {
            service.Store.Check(service);
            if (id.UniqueId == WellKnownFolderName.Calendar.ToString()) return new CalendarFolder { Id = id, DisplayName = "Calendar" };
            if (id.UniqueId == WellKnownFolderName.Root.ToString() || id.UniqueId == WellKnownFolderName.Inbox.ToString())
                return new Folder { Id = id, DisplayName = id.UniqueId };
            throw new ServiceResponseException(ServiceError.ErrorItemNotFound, "The specified object was not found in the store.");
        }
    }

    public class CalendarFolder : Folder
    {
    }

    public class Item
    {
        public ItemId Id { get; set; }
        public string Subject { get; set; }
        public MessageBody Body { get; set; }
        public string ItemClass { get; set; }
        public Sensitivity Sensitivity { get; set; }
        public Importance Importance { get; set; }
        public StringList Categories { get; set; } = new StringList();

        public static Item Bind(ExchangeService service, ItemId id)
        {
            return service.Store.Find(service, id);
        }
    }

    public class OccurrenceInfo
    {
        public ItemId ItemId { get; set; }
        public DateTime Start { get; set; }
        public DateTime End { get; set; }
        public override bool Equals(object obj) { return obj is OccurrenceInfo o && Equals(o.ItemId, ItemId) && o.Start == Start && o.End == End; }
        public override int GetHashCode() { return ItemId?.GetHashCode() ?? 0; }
    }

    public class OccurrenceInfoCollection : Collection<OccurrenceInfo>
    {
    }

    public class Recurrence
    {
        public bool IsSame(Recurrence other) { return other != null; }
    }

    public class Appointment : Item
    {
        public DateTime Start { get; set; }
        public DateTime End { get; set; }
        public string Location { get; set; }
        /// <summary>The appointment's time as text.</summary>
        public string When { get { return string.Format("{0:u} - {1:u}", Start, End); } }
        public LegacyFreeBusyStatus LegacyFreeBusyStatus { get; set; }
        public AppointmentType AppointmentType { get; set; }
        public Recurrence Recurrence { get; set; }
        public OccurrenceInfoCollection ModifiedOccurrences { get; set; }
        public OccurrenceInfoCollection DeletedOccurrences { get; set; }

        public static new Appointment Bind(ExchangeService service, ItemId id)
        {
            return Item.Bind(service, id) as Appointment
                ?? throw new ServiceResponseException(ServiceError.ErrorItemNotFound, "The specified object was not found in the store.");
        }

        public static Appointment BindToRecurringMaster(ExchangeService service, ItemId occurrenceId)
        {
            return Bind(service, occurrenceId);
        }
    }

    public delegate bool AutodiscoverRedirectionUrlValidationCallback(string redirectionUrl);

    public class ExchangeService
    {
        public ExchangeService(ExchangeVersion requestedServerVersion, TimeZoneInfo timeZone)
        {
            RequestedServerVersion = requestedServerVersion;
            TimeZone = timeZone;
        }

        public ExchangeVersion RequestedServerVersion { get; }
        public TimeZoneInfo TimeZone { get; }
        public WebCredentials Credentials { get; set; }
        public Uri Url { get; set; }
        public ImpersonatedUserId ImpersonatedUserId { get; set; }
        public ExchangeServerInfo ServerInfo { get; private set; }

        internal MailboxStore Store
        {
            get
            {
                if (Url == null) throw new InvalidOperationException("The Url property on the ExchangeService object must be set.");
                ServerInfo = ServerInfo ?? new ExchangeServerInfo { MajorVersion = 14, MinorVersion = 3, VersionString = "Exchange2010_SP2 (stand-in)" };
                return MailboxStore.For(Url);
            }
        }

        /// <summary>There is no autodiscover service here: the URL must be set.</summary>
        public void AutodiscoverUrl(string emailAddress, AutodiscoverRedirectionUrlValidationCallback validateRedirectionUrlCallback)
        {
            throw new InvalidOperationException("The Autodiscover service couldn't be located.");
        }

        public FindItemsResults<Appointment> FindAppointments(WellKnownFolderName parentFolderName, CalendarView calendarView)
        {
            return new FindItemsResults<Appointment>(Store.Appointments(this)
                .Where(a => a.End > calendarView.StartDate && a.Start < calendarView.EndDate).ToList());
        }

        public FindItemsResults<Item> FindItems(WellKnownFolderName parentFolderName, SearchFilter searchFilter, ItemView view)
        {
            return new FindItemsResults<Item>(new List<Item>());
        }

        public ServiceResponseCollection<GetItemResponse> BindToItems(IEnumerable<ItemId> itemIds, BasePropertySet propertySet)
        {
            return new ServiceResponseCollection<GetItemResponse>(itemIds.Select(id => new GetItemResponse { Item = Item.Bind(this, id) }));
        }

        public OofSettings GetUserOofSettings(string smtpAddress)
        {
            return Store.Oof(this, smtpAddress);
        }

        public GetUserAvailabilityResults GetUserAvailability(IEnumerable<AttendeeInfo> attendees, TimeWindow timeWindow, AvailabilityData requestedData)
        {
            var results = new GetUserAvailabilityResults();
            foreach (AttendeeInfo attendee in attendees)
                results.AttendeesAvailability.Add(new AttendeeAvailability { WorkingHours = Store.WorkingHours(this, attendee.SmtpAddress) });
            return results;
        }

        /// <summary>
        /// Subscribes the impersonated mailbox's folders: every frequency minutes (and at each change of the calendar)
        /// a SendNotification request goes to url.
        /// </summary>
        public PushSubscription SubscribeToPushNotifications(IEnumerable<FolderId> folderIds, Uri url, int frequency, string watermark, params EventType[] eventTypes)
        {
            return Store.Subscribe(this, url, frequency);
        }
    }
}
