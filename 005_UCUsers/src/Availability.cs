/*
 * Models calendar appointments as timed start and end events for one user, each ordered by the
 * moment it falls due, so a sorted collection of them yields the next availability change.
 * UCStatus maps Exchange's free/busy status to the server's availability text. A Subscription
 * pairs a user with a push subscription id, and the remaining classes are event arguments that
 * carry appointments, their events, deleted item ids or out-of-office settings to their handlers.
 */
using System;
using Microsoft.Exchange.WebServices.Data;

namespace UCUsers
{
    /// <summary>
    /// The start or the end of one user's appointment: when it falls due, the user's availability changes.
    /// </summary>
    class AppointmentEvent : IComparable<AppointmentEvent>
    {
        internal string User { get; set; }
        internal ItemId AppointmentId { get; set; }
        internal DateTime AppointmentStart { get; set; }
        internal DateTime AppointmentFinish { get; set; }
        internal bool IsStart { get; set; }
        internal LegacyFreeBusyStatus Status { get; set; }
        internal string Subject { get; set; }
        /// <summary>When the event falls due: the appointment's start or end.</summary>
        internal DateTime When { get; set; }
        /// <summary>Set when the user's availability must not follow this event.</summary>
        internal bool Ignore { get; set; }

        /// <summary>
        /// Starts User and Subject as empty strings rather than null; every other member keeps its
        /// default until set.
        /// </summary>
        internal AppointmentEvent()
        {
            User = Subject = string.Empty;
        }

        /// <summary>
        /// Building both edges of an appointment takes two calls, isStart true then false; for a
        /// meeting from 9:00 to 10:00 they give When 9:00 and When 10:00 with the same
        /// AppointmentId, Status and Subject.
        /// </summary>
        internal AppointmentEvent(string user, Appointment appt, bool isStart, bool ignore)
        {
            User = user;
            AppointmentId = appt.Id;
            AppointmentStart = appt.Start;
            AppointmentFinish = appt.End;
            IsStart = isStart;
            Status = appt.LegacyFreeBusyStatus;
            // A missing subject becomes an empty string, so this constructor never leaves Subject
            // null.
            Subject = appt.Subject ?? string.Empty;
            // When is the only value ordering uses; AppointmentStart and AppointmentFinish keep
            // both ends whichever edge this is.
            When = isStart ? appt.Start : appt.End;
            Ignore = ignore;
        }

        /// <summary>
        /// The server's availability while the appointment runs: busy, away when out of office, else available.
        /// </summary>
        internal string UCStatus
        {
            get
            {
                // Only Busy and OOF change the result; every other status, such as Free or
                // Tentative, gives AVAILABLE.
                switch (Status)
                {
                    case LegacyFreeBusyStatus.Busy:
                        return "BUSY";
                    case LegacyFreeBusyStatus.OOF:
                        return "AWAY";
                    default:
                        return "AVAILABLE";
                }
            }
        }

        /// <summary>
        /// Compares When alone, so a start and an end at the same moment compare equal and a sort
        /// leaves their relative order unspecified.
        /// </summary>
        public int CompareTo(AppointmentEvent other)
        {
            return When.CompareTo(other.When);
        }

        internal string GetDebugString()
        {
            return string.Format("User:{0}, Subject:{1}, {2}:{3}, Start:{4}, Finish:{5}, Status:{6}, Ignore:{7}",
                User, Subject, IsStart ? "Start" : "End", When, AppointmentStart, AppointmentFinish, Status, Ignore);
        }
    }

    /// <summary>
    /// A user whose calendar sends push notifications, under the subscription id Exchange gave.
    /// </summary>
    class Subscription
    {
        internal string User { get; set; }
        internal string SubscriptionId { get; set; }

        /// <summary>
        /// SubscriptionId stays null until it is set.
        /// </summary>
        internal Subscription(string user)
        {
            User = user;
        }

        internal Subscription(string user, string subscriptionId)
        {
            User = user;
            SubscriptionId = subscriptionId;
        }
    }

    class AppointmentBeginEndEventArgs : EventArgs
    {
        public AppointmentEvent AppointmentEvent { get; set; }
        public AppointmentBeginEndEventArgs(AppointmentEvent appointmentEvent)
        {
            AppointmentEvent = appointmentEvent;
        }
    }

    class AppointmentEventsUpdateEventArgs : EventArgs
    {
        public AppointmentEvent[] ApptEvents { get; set; }
        public string ChangeType { get; set; }
        public AppointmentEventsUpdateEventArgs(AppointmentEvent[] apptEvents, string changeType)
        {
            ApptEvents = apptEvents;
            ChangeType = changeType;
        }
    }

    class AppointmentsUpdateEventArgs : EventArgs
    {
        public string User { get; set; }
        public string ChangeType { get; set; }
        public Appointment[] Appointments { get; set; }
        public AppointmentsUpdateEventArgs(string user, string changeType, Appointment[] appointments)
        {
            User = user;
            ChangeType = changeType;
            Appointments = appointments;
        }
    }

    class AppointmentsDeleteEventArgs : EventArgs
    {
        public string User { get; set; }
        /// <summary>
        /// Only the ids of deleted items arrive, so events belonging to them can be matched only by
        /// AppointmentId.
        /// </summary>
        public ItemId[] DeletedIds { get; set; }
        public AppointmentsDeleteEventArgs(string user, ItemId[] deletedIds)
        {
            User = user;
            DeletedIds = deletedIds;
        }
    }

    class OutOfOfficeChangeEventArgs : EventArgs
    {
        public string User { get; set; }
        public OofSettings Settings { get; set; }
        public OutOfOfficeChangeEventArgs(string user, OofSettings settings)
        {
            User = user;
            Settings = settings;
        }
    }
}
