/*
 * Tracks Exchange calendar appointments and out-of-office (OOF) state for a set of subscribed
 * mailboxes through EWS, and raises .NET events when either changes. Start opens a WCF host for
 * push notifications, connects an ExchangeService, and adds each user. Adding a user subscribes
 * the mailbox, loads its next seven days of appointments into the shared appointments cache, and
 * reads its OOF into oofs. Push notifications enter through listener_EwsPushEvent, which updates
 * the cache and the sorted appointmentEvents list. A one-shot timer runs DoAppointmentEvent at the
 * earliest pending event, while weekly and five-minute timers reload appointments and OOF.
 * Wherever this code sets ImpersonatedUserId on the shared service, it holds esLock.
 */
using Microsoft.Exchange.WebServices.Autodiscover;
using Microsoft.Exchange.WebServices.Data;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.ServiceModel;
using System.Threading;
using System.Security.Cryptography.X509Certificates;
using System.Net.Security;
using System.Xml;
using log4net;
using EwsPushListener;
using UCUsers;

namespace UCUsers
{
    partial class XchgAvailability : IDisposable
    {
        /// <summary>
        /// Class-wide log4net logger, used for exception traces. Progress messages go through OnLog
        /// and the Log event instead.
        /// </summary>
        static readonly ILog log = LogManager.GetLogger(typeof(XchgAvailability));
        /// <summary>
        /// Single EWS client shared by push, timer and public callers. ImpersonatedUserId is a
        /// property of this object, so each mailbox call sets it, makes the request and sets it
        /// back to null while esLock is held. Without that, a concurrent thread could send its
        /// request as another user.
        /// </summary>
        private ExchangeService es;
        /// <summary>
        /// Guards every impersonated use of es. Where appointments is also needed, esLock is taken
        /// first (see processPushedRecurringMasterAppointment); the other paths here release esLock
        /// before touching appointments.
        /// </summary>
        private readonly object esLock = new object();

        /// <summary>
        /// WCF host for the listener. It is created in Start and closed and nulled by Stop or
        /// Dispose.
        /// </summary>
        private ServiceHost host = null;
        /// <summary>
        /// Receives pushed notifications. Its Subscribers collection holds the subscription ids
        /// this class still accepts, and RemoveUser and Stop take ids out of it.
        /// </summary>
        private ListenService listener;
        /// <summary>
        /// One Subscription per mailbox, in the order users were added. It stays null until Start
        /// runs. LicenseCount trims from the end of this list.
        /// </summary>
        private List<Subscription> Users;
        /// <summary>
        /// Latest OOF settings per user address, written by GetOof and read by
        /// InternalGetOofStateAndMessage. The Dictionary uses the default, case-sensitive string
        /// comparer, so the key must match the exact address string used when the user was added.
        /// </summary>
        private Dictionary<string, OofSettings> oofs;
        /// <summary>
        /// Cached appointments of all subscribed users, keyed by EWS ItemId, including recurring
        /// masters. Occurrences and exceptions carry their master's id string in Categories, which
        /// links them back to the master. Code locks on the dictionary object itself.
        /// </summary>
        internal Dictionary<ItemId, Appointment> appointments;
        /// <summary>
        /// Pending start and end events of cached appointments, sorted with AppointmentEvent's own
        /// ordering. The head is the next one due and sets when appointmentEventTimer fires. Code
        /// locks on the list object itself.
        /// </summary>
        internal List<AppointmentEvent> appointmentEvents;

        private int licenseCount;

        /// <summary>
        /// One-shot timer that runs DoAppointmentEvent. It is created disabled in Start and
        /// re-armed whenever the head of appointmentEvents changes.
        /// </summary>
        private System.Threading.Timer appointmentEventTimer;
        /// <summary>
        /// Polls every subscribed user's OOF through GetAllOofs.
        /// </summary>
        private System.Threading.Timer oofTimer;
        /// <summary>
        /// Reloads every user's next seven days of appointments once a week, starting at the next
        /// Sunday midnight UTC.
        /// </summary>
        private System.Threading.Timer sundayTimer;

        /// <summary>
        /// The On* helpers below raise these events synchronously on whichever thread caused the
        /// change: the push listener, a timer, or a public caller. An exception thrown by a handler
        /// is logged and swallowed, so it never reaches the caller.
        /// </summary>
        public event EventHandler<LogEventArgs> Log;
        public event EventHandler<AppointmentBeginEndEventArgs> AppointmentBeginEnd;
        public event EventHandler<AppointmentsUpdateEventArgs> AppointmentsUpdate;
        public event EventHandler<OutOfOfficeChangeEventArgs> OutOfOfficeChange;
        public event EventHandler<AppointmentsDeleteEventArgs> AppointmentsDelete;
        public event EventHandler<AppointmentEventsUpdateEventArgs> AppointmentEventsUpdate;

        /// <summary>
        /// Setting a lower value immediately unsubscribes the surplus users. A value of 999 skips
        /// the limit both here and in AddUser.
        /// </summary>
        public int LicenseCount
        {
            get
            {
                return this.licenseCount; ;
            }
            set
            {
                this.licenseCount = value;
                // Before Start, Users is null and the setter only stores the value.
                if (this.Users != null && this.Users.Count > value)
                {
                    if (value != 999)
                    {
                        OnLog(String.Format("License exceeded: Unsubscribing from {0} users", this.Users.Count - value), 3);
                        // Removes from the end of Users. For example, with 12 users and value 10,
                        // i runs 12 then 11, removing Users[11] and then Users[10]. Because
                        // RemoveUser shrinks the list, walking backwards keeps each index within
                        // range.
                        for (int i = this.Users.Count; i > value; i--)
                        {
                            this.RemoveUser(this.Users[i - 1].User);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Standard dispose pattern. The finalizer calls Dispose(false), which does nothing, so
        /// timers and the host are released only through this explicit call.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        ~XchgAvailability()
        {
            Dispose(false);
        }

        /// <summary>
        /// Stops all three timers so no callback starts after disposal, then closes the WCF host.
        /// It does not stop or clear subscriptions; Stop does that.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (this.oofTimer != null)
                {
                    this.oofTimer.Dispose();
                    this.oofTimer = null;
                }
                if (this.sundayTimer != null)
                {
                    this.sundayTimer.Dispose();
                    this.sundayTimer = null;
                }
                if (this.appointmentEventTimer != null)
                {
                    this.appointmentEventTimer.Dispose();
                    this.appointmentEventTimer = null;
                }
                if (this.host != null)
                {
                    // Close is only attempted when the host is not already Closed.
                    if (this.host.State != CommunicationState.Closed)
                    {
                        this.host.Close();
                    }
                    this.host = null;
                }
            }
        }

        /// <summary>
        /// Builds a dbPacket listing the cached appointments that still have at least one pending
        /// start or end event for the user (compared case-insensitively). Appointments whose events
        /// have all fired are left out. Recurring masters never get events, so they never appear.
        /// Any exception yields an empty packet with no User value.
        /// </summary>
        public UCClient.dbPacket GetAppointments(string user)
        {
            try
            {
                OnLog(String.Format("Appointments requested for user: {0}", user), 129);

                UCClient.dbPacket appts = new UCClient.dbPacket("Appointments");
                appts.set_Value("User", null, user);

                HashSet<ItemId> ids = null;
                // Takes a snapshot of this user's appointment ids and releases appointmentEvents
                // before locking appointments, so this method never holds both locks at once.
                lock (this.appointmentEvents)
                {
                    // Distinct because an appointment usually has both a start and an end event
                    // with the same id.
                    ids = new HashSet<ItemId>((from e in this.appointmentEvents where e.User.Equals(user, StringComparison.OrdinalIgnoreCase) select e.AppointmentId).Distinct());
                }

                IEnumerable<Appointment> filteredAppts = null;
                OnLog("Locking appointments in the GetAppointments command");
                lock (this.appointments)
                {
                    // Copies the matches into a list so the packet is built after the appointments
                    // lock is released.
                    filteredAppts = new List<Appointment>(from a in this.appointments.Values where ids.Contains(a.Id) select a);
                } //lock (this.appointments)
                OnLog("Unlocked appointments in the GetAppointments command");

                // Each Appointment property is read from the object cached by earlier loads or
                // pushes; no EWS call is made here.
                foreach (Appointment appt in filteredAppts)
                {
                    UCClient.dbPacket child = new UCClient.dbPacket("Appointment");
                    child.set_Value("Start", null, appt.Start);
                    child.set_Value("Finish", null, appt.End);
                    child.set_Value("Subject", null, appt.Subject);
                    child.set_Value("State", null, appt.LegacyFreeBusyStatus);
                    child.set_Value("Location", null, appt.Location);
                    child.set_Value("Id", null, appt.Id);
                    child.set_Value("Sensitivity", null, appt.Sensitivity);
                    child.set_Value("Importance", null, appt.Importance);
                    appts.SubPackets.Add(child);
                }

                OnLog(String.Format("Returning appointments for user {0}: {1}", user, appts.OuterXml), 1);

                return appts;
            }
            catch (Exception e)
            {
                log.Fatal("Exception while getting appointments. Returning empty packet", e);
                return new UCClient.dbPacket("Appointments");
            }
        }

        /// <summary>
        /// Public wrapper; see InternalGetOofStateAndMessage for how state and message are derived.
        /// </summary>
        public void GetOofStateAndMessage(string user, out string state, out string message)
        {

            state = InternalGetOofStateAndMessage(user, out message);
        }

        /// <summary>
        /// Turns an OOF reply in HTML into plain text by taking the decoded inner text of the body
        /// element. Null or empty input returns "". Input without a body element ends in the catch
        /// and also returns "". HTML comments, such as the in-schedule marker added by GetOof, do
        /// not appear in the text.
        /// </summary>
        string tryGetOofMessageFromHtml(string html)
        {
            try
            {
                if (!String.IsNullOrEmpty(html)) {
                    OnLog(String.Format("Trying to extract oof reply text from html: {0}", html), 1);
                    HtmlAgilityPack.HtmlDocument d = new HtmlAgilityPack.HtmlDocument();
                    d.LoadHtml(html);
                    return HtmlAgilityPack.HtmlEntity.DeEntitize(d.DocumentNode.SelectSingleNode("//body").InnerText);
                }
                return "";
            }
            catch (Exception e)
            {
                log.Error("Exception extracting oof message from html, returning default value", e);
                return "";
            }
        }

        /// <summary>
        /// Maps the cached OofSettings to a state string: "Disabled" when nothing is cached, the
        /// State name for manual states, and "Enabled" or "Disabled" for Scheduled depending on the
        /// current UTC time. A reply of "not-at-work", set by getOofSettingsFromWorkingHours, turns
        /// a disabled result into "NotAtWork" with an empty message. Exceptions return empty
        /// strings.
        /// </summary>
        string InternalGetOofStateAndMessage(string user, out string message)
        {
            String messageText = String.Empty;
            try
            {
                OnLog(String.Format("GetOofState: {0}", user), 1);

                String toReturn = String.Empty;
                OofSettings oof = null;
                // The lock covers only the lookup. GetOof replaces entries rather than editing
                // them after they are stored, so the object read here stays consistent.
                lock (this.oofs)
                {
                    if (this.oofs.ContainsKey(user))
                    {
                        oof = this.oofs[user];
                    }
                }

                if (oof == null)
                {
                    OnLog(String.Format("Returning oof state 'Disabled' for user {0} (oof is null)", user), 1);
                    messageText = String.Empty;
                    toReturn = "Disabled";
                }
                else if (oof.State != OofState.Scheduled)
                {
                    toReturn = oof.State.ToString();
                    if (oof.State == OofState.Disabled && oof.InternalReply.Message == "not-at-work")
                    {
                        toReturn = "NotAtWork";
                        messageText = "";
                    }
                    else
                    {
                        messageText = tryGetOofMessageFromHtml(oof.InternalReply.Message);
                    }
                    OnLog(String.Format("Returning manual oof state '{1}' for user {0}", user, toReturn), 1);
                }
                else if (oof.Duration.StartTime <= DateTime.UtcNow && DateTime.UtcNow <= oof.Duration.EndTime)
                {
                    OnLog(String.Format("Returning scheduled oof state 'Enabled' for user {0}", user), 1);
                    toReturn = "Enabled";
                    messageText = tryGetOofMessageFromHtml(oof.InternalReply.Message);
                }
                else
                {
                    messageText = String.Empty;
                    toReturn = "Disabled";
                    if (oof.InternalReply.Message == "not-at-work")
                    {
                        toReturn = "NotAtWork";
                        messageText = "";
                    }
                    OnLog(String.Format("Scheduled oof range is outside of current time. Returning oof state '{1}' for user {0}", user, toReturn), 1);
                }
                message = messageText;
                return toReturn;
            }
            catch (Exception e)
            {
                log.Fatal("Exception while getting oof state, returning empty string", e);
                message = String.Empty;
                return String.Empty;
            }
        }

        // returns true if the existing user list has the user (sucessfully subscribed), otherwise returns false
        public bool AddUser(string user)
        {
            // Refuses the user when es is not set or the license limit is reached. Otherwise it
            // subscribes through subscribeToUser, which signals failure with a null or empty id.
            // On success it registers the id and the user, then loads the user's appointments and
            // OOF before returning true.
            try
            {
                if (this.es != null)
                {
                    // With LicenseCount 10 and 10 users already subscribed, Count >= LicenseCount
                    // is true and the eleventh user is refused. With 999 this check is skipped.
                    if (this.Users.Count >= this.LicenseCount && this.LicenseCount != 999)
                    {
                        OnLog(String.Format("Cannot subscribe to availability of user '{0}' as there are not enough licenses", user), 131);

                        return false;
                    }

                    OnLog(String.Format("Subscribing to availability of user: {0}", user), 130);

                    Subscription sub = new Subscription(user);
                    sub.SubscriptionId = this.subscribeToUser(user);

                    if (!String.IsNullOrEmpty(sub.SubscriptionId))
                    {
                        // The id goes into listener.Subscribers and the Subscription into Users.
                        // listener_EwsPushEvent looks events up in Users by subscription id and
                        // ignores any it cannot match.
                        listener.Subscribers.Add(sub.SubscriptionId);
                        this.Users.Add(sub);

                        // Fills the caches right away so GetAppointments and the OOF queries have
                        // data as soon as AddUser returns true.
                        this.getNextWeekAppointments(user);
                        this.GetOof(user);

                        return true;
                    }
                    else
                    {
                        OnLog("Subscription failed", 3);
                        return false;
                    }
                }
                else
                {
                    OnLog(String.Format("Cannot subscribe to user '{0}' as EWS isn't initialized", user), 3);
                    return false;
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while adding user", e);
                return false;
            }
        }

        // returns true if there was a license for the user so they can be added, otherwise returns false
        public bool AddUserIfGetLicense(string user)
        {
            // Returns true when es is set and Engine.CheckLicenseBeforeSubscribeToAvailability
            // does not throw. The method does not add the user itself, and no return value from
            // that call is read; only an exception makes the result false.
            try
            {
                if (this.es != null)
                {
                    Engine.CheckLicenseBeforeSubscribeToAvailability(user);

                    return true;
                }
                else
                {
                    OnLog(String.Format("Cannot subscribe to user '{0}' as EWS isn't initialized", user), 3);
                    return false;
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while checking license before adding user ", e);
                return false;
            }
        }

        /// <summary>
        /// A null or empty user reloads appointments and OOF for every subscribed user by calling
        /// the timer callbacks directly with a null state argument.
        /// </summary>
        public void RefreshAvailability(string user)
        {
            try
            {
                if (!String.IsNullOrEmpty(user))
                {
                    OnLog(String.Format("Refreshing appointments list of user: {0}", user), 129);

                    this.getNextWeekAppointments(user);
                    this.GetOof(user);
                }
                else
                {
                    OnLog("Refreshing appointments list of all subscribed users", 129);

                    this.GetAllUsersNextWeekAppointments(null);
                    this.GetAllOofs(null);
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while refreshing availability", e);
            }
        }

        /// <summary>
        /// Fetches the user's calendar for the next seven days, with recurrences expanded, and
        /// merges it into the appointments cache. Only ids not already cached are reported, as
        /// "CREATE", to UpdateAppointmentEvents. That call happens after esLock is released.
        /// </summary>
        void getNextWeekAppointments(string user)
        {
            try
            {
                OnLog(String.Format("getNextWeekAppointments: {0}", user), 1);

                List<Appointment> updatedAppointments = new List<Appointment>();

                // The lock is taken before the try, so the finally only releases a lock that was
                // acquired.
                Monitor.Enter(this.esLock);
                try
                {
                    OnLog(String.Format("Finding next 7 days of appointments for user '{0}'...", user), 1);

                    ImpersonatedUserId uid = new ImpersonatedUserId(ConnectingIdType.SmtpAddress, user);
                    this.es.ImpersonatedUserId = uid;
                    // A CalendarView from now to now plus 7 days returns individual occurrences of
                    // recurring series rather than their masters. The masters are bound separately
                    // below.
                    FindItemsResults<Appointment> found = this.es.FindAppointments(WellKnownFolderName.Calendar
                        , new CalendarView(DateTime.UtcNow, DateTime.UtcNow.AddDays(7))
                        );
                    this.es.ImpersonatedUserId = null;

                    OnLog(String.Format("... found {0} appointments", found.TotalCount), 1);

                    OnLog("Locking appointments while getting next week's appointments");
                    lock (this.appointments)
                    {
                        foreach (Appointment appt in found.Items)
                        {
                            // A new id is cached and reported. Occurrences and exceptions also get
                            // their recurring master bound, still under esLock, so later pushes
                            // for the master can find them.
                            if (!this.appointments.ContainsKey(appt.Id))
                            {
                                this.appointments.Add(appt.Id, appt);
                                updatedAppointments.Add(appt);

                                if (appt.AppointmentType == AppointmentType.Occurrence || appt.AppointmentType == AppointmentType.Exception)
                                {
                                    this.es.ImpersonatedUserId = uid;
                                    Appointment master = Appointment.BindToRecurringMaster(this.es, appt.Id);
                                    this.es.ImpersonatedUserId = null;
                                    // Stores the master's id string in the occurrence's local
                                    // Categories, which links the occurrence to its master.
                                    // Nothing is saved back to Exchange.
                                    // lockAndDeleteAppointmentAndOccurrences and the
                                    // recurring-master handlers search for this string.
                                    appt.Categories.Add(master.Id.ToString());
                                    if (!this.appointments.ContainsKey(master.Id))
                                    {
                                        this.appointments.Add(master.Id, master);
                                        // The master is cached and included in the CREATE batch.
                                        // UpdateAppointmentEvents makes no events for masters but
                                        // still passes them on through AppointmentsUpdate.
                                        updatedAppointments.Add(master);
                                    }
                                }
                            }
                            else
                            {
                                // The id is already cached. The fresh copy replaces the old one
                                // but keeps the old Categories, so the master link survives a
                                // reload. Refreshed items are not reported as changes.
                                appt.Categories = new StringList(this.appointments[appt.Id].Categories);
                                this.appointments[appt.Id] = appt;
                            }
                        } // foreach (Appointment appt in found.Items)
                    } // lock (this.appointments)
                    OnLog("Unlocked appointments after getting next week's appointments");
                }
                catch (Exception e)
                {
                    // An EWS failure is logged and the method carries on. Any appointments added
                    // before the failure are still reported below as CREATE.
                    log.Fatal("Exception getting next week's appointments of user", e);
                    OnLog("Could not find appointments of user '" + user + "' because: " + e.Message, 132);
                }
                finally
                {
                    // Clears impersonation even when the search or a master bind threw, before
                    // releasing the lock for the next caller.
                    this.es.ImpersonatedUserId = null;
                    Monitor.Exit(this.esLock);
                }

                // Called after esLock is released. UpdateAppointmentEvents takes the
                // appointmentEvents lock itself.
                this.UpdateAppointmentEvents(user, "CREATE", updatedAppointments.ToArray());
            }
            catch (Exception e)
            {
                log.Fatal("Exception while getting next week appointments", e);
            }
        }

        public void RemoveUser(string user)
        {
            // Drops every Subscription for the user (exact, case-sensitive match), deletes their
            // pending events and the cached appointments those events referred to, and removes
            // their OOF entry.
            try
            {
                OnLog(String.Format("Unsubscribing from availability of user: {0}", user), 130);

                foreach (Subscription sub in this.Users)
                {
                    if (sub.User == user)
                    {
                        // Only removes the id from the listener's set, so later notifications for
                        // it are ignored as unrecognized.
                        this.listener.Subscribers.Remove(sub.SubscriptionId);
                    }
                }
                this.Users.RemoveAll(sub => sub.User == user);

                IEnumerable<ItemId> idsToDelete;
                lock (this.appointmentEvents)
                {
                    // ToList takes the snapshot while the lock is held. DeleteAppointmentEvents
                    // edits appointmentEvents, which would break a deferred query running over it.
                    idsToDelete = (from ae in appointmentEvents.FindAll(ae => (ae.User == user))
                                   select ae.AppointmentId).ToList();
                }
                // Distinct because start and end events share an id. Each DeleteAppointmentEvents
                // call raises its own AppointmentEventsUpdate and AppointmentsDelete events.
                foreach (ItemId id in idsToDelete.Distinct())
                {
                    this.DeleteAppointmentEvents(user, id);
                    lock (this.appointments)
                    {
                        this.appointments.Remove(id);
                    }
                }

                lock (this.oofs)
                {
                    this.oofs.Remove(user);
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while removing user", e);
            }
        }

        /// <summary>
        /// Checks the EWS server certificate, accepting it only when Windows reports no policy errors.
        /// </summary>
        /// <param name="sender">The sender object</param>
        /// <param name="certificate">The server certificate</param>
        /// <param name="chain">The validation chain</param>
        /// <param name="sslPolicyErrors">Any policy erros.</param>
        /// <returns>True if there are no policy errors.</returns>
        private static bool ValidateServerCertificate(
                                        object sender,
                                        X509Certificate certificate,
                                        X509Chain chain,
                                        SslPolicyErrors sslPolicyErrors)
        {
            // When chain or its element collection is null, the logged chain length falls back to
            // 0.
            log.InfoFormat("Checking server certificate from {3} for {0} (chain length {1}). Policy errors: {2}", new object[]{
                                                    certificate.Subject,
                                                    chain != null ? chain.ChainElements != null ? chain.ChainElements.Count : 0 : 0,
                                                    sslPolicyErrors,
                                                    sender.ToString()
                                                });

            // Accepts only when the platform reports no policy errors at all. Any flag, such as a
            // name mismatch, rejects the certificate.
            return sslPolicyErrors == SslPolicyErrors.None;
        }

        private static bool RedirectionUrlValidationCallback(string redirectionUrl)
        {
            Uri redirectionUri;
            return Uri.TryCreate(redirectionUrl, UriKind.Absolute, out redirectionUri)
                && redirectionUri.Scheme == Uri.UriSchemeHttps;
        }

        public int Start(string EwsUrlString, string username, string password, string localhost, IEnumerable<string> users)
        {
            // The count is kept outside the try so the catch can still return how many users were
            // subscribed before a failure.
            int subbedUsers = 0, userCount = 0;
            try
            {
                OnLog("Starting EWS", 130);

                // Start always begins with an empty user list. Subscriptions from an earlier run
                // are not carried over.
                this.Users = new List<Subscription>();

                this.listener = new ListenService();
                this.listener.EwsPushEvent += new EventHandler(listener_EwsPushEvent);

                string nHost = localhost;
                // With no host name given, Dns.GetHostEntry("") resolves this machine, and its
                // name goes into the listener URL.
                if (String.IsNullOrEmpty(localhost))
                {
                    nHost = System.Net.Dns.GetHostEntry("").HostName;
                }
                // The host receives the listener instance itself, so notifications reach the
                // object whose EwsPushEvent was hooked above. The URL uses plain http on a fixed
                // port with the path /Notification.
                this.host = new ServiceHost(this.listener, new Uri(String.Format("http://{0}:21020/Notification", nHost)));
                this.host.Open();
                if (this.host != null && this.host.BaseAddresses != null && this.host.BaseAddresses.Count > 0)
                {
                    OnLog("Started EWS event listener on: " + this.host.BaseAddresses[0].ToString(), 130);
                }

                // Requests use the Exchange 2010 schema, and the TimeZoneInfo.Utc argument sets
                // the service's time zone to UTC. The cache code compares appointment times
                // against DateTime.UtcNow.
                this.es = new ExchangeService(ExchangeVersion.Exchange2010, TimeZoneInfo.Utc);

                // "DOMAIN\name" is split into user "name" and domain "DOMAIN". A name without a
                // backslash is sent with no domain.
                int d = username.IndexOf('\\');
                if (d != -1)
                {
                    this.es.Credentials = new WebCredentials(username.Substring(d + 1), password, username.Substring(0, d));
                }
                else
                {
                    this.es.Credentials = new WebCredentials(username, password);
                }

                if (String.IsNullOrEmpty(EwsUrlString))
                {
                    OnLog("EWS URL is not set, attempting to auto-discover...", 129);
                    // The username is used as the e-mail address for autodiscovery, and redirects
                    // pass through RedirectionUrlValidationCallback.
                    this.es.AutodiscoverUrl(username, RedirectionUrlValidationCallback);
                }
                else
                {
                    string ewsUrl = EwsUrlString;

                    if (!ewsUrl.EndsWith(".asmx", StringComparison.OrdinalIgnoreCase)) {
                        if (!ewsUrl.EndsWith("/")) {
                            ewsUrl += "/";
                        }
                        ewsUrl += "ews/exchange.asmx";
                    }

                    if (!ewsUrl.StartsWith("http://", StringComparison.OrdinalIgnoreCase) && !ewsUrl.StartsWith("https://", StringComparison.OrdinalIgnoreCase))
                    {
                        ewsUrl = "https://" + ewsUrl;
                    }

                    this.es.Url = new Uri(ewsUrl);
                }
                OnLog(String.Format("Using EWS URL: {0}", this.es.Url), 129);

                try
                {
                    // A test bind to the service account's calendar. A failure is logged but does
                    // not stop startup. The first successful request is what lets the ServerInfo
                    // check below report a version.
                    Folder.Bind(this.es, WellKnownFolderName.Calendar);
                }
                catch (Exception e)
                {
                    OnLog(String.Format("Exception binding to Calendar: {0}", e.Message), 131);
                    log.Fatal("Could not bind to calendar. Availability may not work.", e);
                }

                if (this.es.ServerInfo != null)
                {
                    OnLog(String.Format("Connected to EWS '{0}' (v{1}.{2:00}.{3:0000}.{4:0000})",
                        this.es.ServerInfo.VersionString,
                        this.es.ServerInfo.MajorVersion,
                        this.es.ServerInfo.MinorVersion,
                        this.es.ServerInfo.MajorBuildNumber,
                        this.es.ServerInfo.MinorBuildNumber
                        ), 129);
                }
                else
                {
                    OnLog("Could not determine Microsoft Exchange version.", 130);
                }

                // The caches are created before users are added, because AddUser fills them.
                // GetOof returns early while oofs is still null.
                this.appointments = new Dictionary<ItemId, Appointment>();
                this.appointmentEvents = new List<AppointmentEvent>();

                OnLog("Creating (disabled) timer for next appointment", 1);
                // Created disabled. UpdateAppointmentEvents arms it once the first event exists.
                this.appointmentEventTimer = new System.Threading.Timer(DoAppointmentEvent, null, Timeout.Infinite, Timeout.Infinite);

                OnLog("Initializing out-of-office", 1);
                this.oofs = new Dictionary<string, OofSettings>();

                OnLog("Subscribing to users...", 1);
                foreach (String user in users)
                {
                    userCount++;
                    // Users that fail to subscribe are skipped; the loop goes on with the rest.
                    if (this.AddUser(user))
                    {
                        subbedUsers++;
                    }
                }

                OnLog(String.Format("Successfully subscribed to {0} users out of {1}", subbedUsers, userCount), 1);

                OnLog("Creating timers for weekly appointment download and out-of-office polling", 1);
                DateTime now = DateTime.UtcNow;
                // Midnight UTC of the next Sunday. On a Wednesday (DayOfWeek 3) this is today plus
                // 4 days. On a Sunday (0) it is plus 7, so the first run is a week away. The timer
                // then repeats every 7 days.
                DateTime nextSunday = now.Date.AddDays(7 - (int)now.Date.DayOfWeek);
                TimeSpan howlongTillNextSunday = nextSunday.Subtract(now);
                this.sundayTimer = new System.Threading.Timer(GetAllUsersNextWeekAppointments, null,
                    howlongTillNextSunday, new TimeSpan(7, 0, 0, 0, 0));
                // Due time 1 ms, so every user's OOF is fetched again almost immediately after
                // Start, then every 5 minutes.
                this.oofTimer = new System.Threading.Timer(GetAllOofs, null, 1, 5 * 60 * 1000); // 5 minutes

                OnLog("Returning from XchgAvailability.Start", 1);

                // Returns the number of users subscribed, not the number requested.
                return subbedUsers;
            }
            catch (Exception e)
            {
                OnLog("Cannot start EWS: " + e.Message, 131);
                log.Fatal("Exception while starting EWS, returning 0", e);
                return subbedUsers;
            }
        }

        public void Stop()
        {
            // Stops push delivery by closing the host and unhooking and clearing the listener, and
            // forgets the users. The timers and the appointment and OOF caches are left alone;
            // Dispose stops the timers.
            try
            {
                OnLog("Stopping EWS", 130);
                if (this.host != null)
                {
                    this.host.Close();
                    this.host = null;
                }
                if (this.listener != null)
                {
                    this.listener.EwsPushEvent -= this.listener_EwsPushEvent;
                    if (this.listener.Subscribers != null)
                    {
                        this.listener.Subscribers.Clear();
                    }
                }
                if (this.Users != null)
                {
                    this.Users.Clear();
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while stopping EWS", e);
            }
        }

        void GetAllUsersNextWeekAppointments(object o)
        {
            // Signature matches TimerCallback because sundayTimer calls it. Users are processed
            // one after another, and each takes esLock only for its own EWS calls.
            try
            {
                OnLog("GetAllUsersNextWeekAppointments", 1);

                foreach (Subscription sub in Users)
                {
                    this.getNextWeekAppointments(sub.User);
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while getting all users next week appointments", e);
            }
        }

        private static AppointmentEvent CloneAppointmentEvent(AppointmentEvent src)
        {
            // Builds a new event for handing out in event arguments. The id is rebuilt from
            // UniqueId alone, so any change key on the source id is not carried over. An exception
            // returns a blank event.
            try
            {
                AppointmentEvent newEvent = new AppointmentEvent();
                newEvent.AppointmentFinish = src.AppointmentFinish;
                if (src.AppointmentId == null)
                {
                    newEvent.AppointmentId = null;
                }
                else
                {
                    newEvent.AppointmentId = new ItemId(src.AppointmentId.UniqueId);
                }
                newEvent.AppointmentStart = src.AppointmentStart;
                newEvent.IsStart = src.IsStart;
                newEvent.Status = src.Status;
                newEvent.Subject = src.Subject;
                newEvent.User = src.User;
                newEvent.When = src.When;
                newEvent.Ignore = src.Ignore;
                return newEvent;
            }
            catch (Exception e)
            {
                log.Fatal("Exception while cloning appointment event, returning empty appointment event", e);
                return new AppointmentEvent();
            }
        }

        void DoAppointmentEvent(object o)
        {
            // Runs from appointmentEventTimer. Under the list lock it pops every event whose When
            // has passed. It then raises begin/end, cache deletions and one "DELETE" batch outside
            // the lock, and re-arms the timer for the new head or disables it when the list is
            // empty.
            try
            {
                OnLog("DoAppointmentEvent", 1);

                // DateTime(0) is earlier than now. When the list is empty the Count test stops the
                // loop, and removeAll disables the timer below.
                DateTime when = new DateTime(0);
                bool removeAll = false;
                List<AppointmentEvent> dueEvents = new List<AppointmentEvent>();

                lock (this.appointmentEvents)
                {

                    AppointmentEvent aeClone = null;
                    if (this.appointmentEvents.Count > 0)
                    {
                        aeClone = CloneAppointmentEvent(this.appointmentEvents[0]);
                        when = aeClone.When;
                    }

                    // With events at 09:00 (start A) and 10:00 (end A) and the time now 10:05,
                    // both are popped. If the next head is at 11:00, the loop stops and the timer
                    // is set for about 55 minutes.
                    while (when < DateTime.UtcNow && this.appointmentEvents.Count > 0)
                    {
                        if (aeClone.IsStart)
                        {
                            OnLog("Appointment started", 130);
                        }
                        else
                        {
                            OnLog("Appointment finished", 130);
                        }
                        OnLog(String.Format("Availability Change: {0}, Started = {1}. Status = {2}", aeClone.Subject, aeClone.IsStart, aeClone.Status));

                        dueEvents.Add(aeClone);
                        appointmentEvents.RemoveAt(0);
                        if (appointmentEvents.Count > 0)
                        {
                            aeClone = (this.appointmentEvents[0]);
                            when = aeClone.When;
                        }
                    } // while (when < DateTime.UtcNow && this.appointmentEvents.Count > 0)

                    if (this.appointmentEvents.Count == 0)
                    {
                        removeAll = true;
                    }
                } // lock (this.appointmentEvents)

                List<ItemId> deletedIds = new List<ItemId>();
                String lastUser = null;
                foreach (AppointmentEvent dueEvent in dueEvents)
                {
                    OnLog(String.Format("Due event: {0}", dueEvent.GetDebugString()), 1);
                    this.OnAppointmentBeginEnd(dueEvent);

                    // Only end events evict the appointment from the cache. A start event leaves
                    // it cached until its end fires.
                    if (!dueEvent.IsStart)
                    {
                        OnLog("Locking appointments while processing an appointment event");
                        lock (this.appointments)
                        {
                            this.appointments.Remove(dueEvent.AppointmentId);
                        }
                        OnLog("Unlocked appointments while processing an appointment event");

                        // Deletions are batched per run of consecutive events for the same user
                        // (compared case-insensitively). For example, ends for u1/A, u1/B and u2/C
                        // raise AppointmentsDelete(u1, [A, B]) and then (u2, [C]).
                        if (lastUser == null || !lastUser.Equals(dueEvent.User, StringComparison.OrdinalIgnoreCase))
                        {
                            if (deletedIds.Count > 0)
                            {
                                this.OnAppointmentsDelete(lastUser, deletedIds.ToArray());
                            }
                            deletedIds = new List<ItemId>();
                            lastUser = dueEvent.User;
                        }

                        if (!deletedIds.Contains(dueEvent.AppointmentId))
                        {
                            deletedIds.Add(dueEvent.AppointmentId);
                        }

                    } // if (!dueEvent.IsStart)
                } // foreach (AppointmentEvent dueEvent in dueEvents)
                // Flushes the last user's batch, which the loop above only sends when the user
                // changes.
                if (deletedIds.Count > 0)
                {
                    this.OnAppointmentsDelete(lastUser, deletedIds.ToArray());
                }
                if (dueEvents.Count > 0)
                {
                    // Every popped event, start or end, goes into one "DELETE" batch because it is
                    // no longer pending.
                    this.OnAppointmentEventsUpdate(dueEvents.ToArray(), "DELETE");
                }

                if (removeAll)
                {
                    OnLog("DoAppointmentEvent has no more appointments, disabling timer", 1);
                    this.appointmentEventTimer.Change(Timeout.Infinite, Timeout.Infinite);
                }
                else
                {
                    // After the loop, when is the head's time and is no longer in the past, so the
                    // one-shot delay is at most a little below zero if the clock moved on.
                    TimeSpan span = when.Subtract(DateTime.UtcNow);
                    OnLog(String.Format("DoAppointmentEvent is setting timer for next appointment at: {0} (in {1})", when.ToString("s"), span), 1);
                    this.appointmentEventTimer.Change(span, new TimeSpan(-1));
                }

            }
            catch (Exception e)
            {
                log.Fatal("Exception while doing appointment event", e);
            }
        }

        static string xmlDefault(XmlDocument doc, string path, string def, XmlNamespaceManager nm = null)
        {
            // Returns the inner text of the first node matching the XPath, or def when doc is
            // null, nothing matches, or the query throws. An XmlDocument with nothing loaded
            // matches nothing and so returns def.
            string rtn = def;
            try
            {
                if (doc == null)
                {
                    rtn = def;
                }
                else
                {
                    XmlNode node = doc.SelectSingleNode(path, nm);
                    if (node == null)
                    {
                        rtn = def;
                    }
                    else
                    {
                        rtn = node.InnerText;
                    }
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while querying xml, returning default", e);
            }
            return rtn;
        }

        static OofSettings CloneOof(OofSettings old)
        {
            // Copies the settings into new objects, including both replies with their Culture.
            // GetOof keeps this copy of the old cached entry to compare against the new one. An
            // exception returns blank OofSettings.
            try
            {
                OofSettings neu = new OofSettings();
                if (old.Duration == null)
                {
                    neu.Duration = null;
                }
                else
                {
                    neu.Duration = new TimeWindow(old.Duration.StartTime, old.Duration.EndTime);
                }
                neu.ExternalAudience = old.ExternalAudience;
                if (old.ExternalReply == null)
                {
                    neu.ExternalReply = null;
                }
                else
                {
                    neu.ExternalReply = new OofReply(old.ExternalReply.Message);
                    neu.ExternalReply.Culture = old.ExternalReply.Culture;
                }
                if (old.InternalReply == null)
                {
                    neu.InternalReply = null;
                }
                else
                {
                    neu.InternalReply = new OofReply(old.InternalReply.Message);
                    neu.InternalReply.Culture = old.InternalReply.Culture;
                }
                neu.State = old.State;
                return neu;
            }
            catch (Exception e)
            {
                log.Fatal("Exception while cloning oof, returning empty oof", e);
                return new OofSettings();
            }
        }

        private OofSettings getOofSettings(string user)
        {
            // lastOp records the step in progress so the log messages say where a failure
            // happened.
            string lastOp = "starting to get oof settings";
            OnLog("Getting out-of-office settings for user: " + user, 129);

            OofSettings oof = null;
            ImpersonatedUserId uid = new ImpersonatedUserId(ConnectingIdType.SmtpAddress, user);

            Monitor.Enter(this.esLock);
            try
            {
                // First tries the OOF call while impersonating the user. On success the fallback
                // below is skipped entirely.
                lastOp = "calling GetUserOofSettings";
                this.es.ImpersonatedUserId = uid;
                oof = this.es.GetUserOofSettings(user);
                this.es.ImpersonatedUserId = null;
            }
            catch (ServiceResponseException sre)
            {
                OnLog("ServiceResponseException on GetUserOofSettings, if ErrorCode = ErrorAccessDenied will try reading IPM item", 3);
                // Only ErrorAccessDenied triggers the fallback, which reads the OOF configuration
                // item from the mailbox's Root folder. Every other service error is rethrown to
                // the outer catch, which logs it and leaves oof null.
                if (sre.ErrorCode == ServiceError.ErrorAccessDenied)
                {
                    try
                    {
                        try
                        {
                            lastOp = "creating SearchFilter";
                            Microsoft.Exchange.WebServices.Data.SearchFilter.IsEqualTo filter = new SearchFilter.IsEqualTo(ItemSchema.ItemClass, "IPM.Microsoft.OOF.UserOOFSettings");
                            lastOp = "setting ImpersonatedUserId for Find";
                            this.es.ImpersonatedUserId = uid;
                            lastOp = "calling FindItems";
                            FindItemsResults<Item> result = this.es.FindItems(WellKnownFolderName.Root,
                                filter, new ItemView(1));
                            lastOp = "clearing ImpersonatedUserId after Find";
                            this.es.ImpersonatedUserId = null;

                            lastOp = "checking FindItemsResults";
                            // No item found is treated as OOF Disabled for all audiences, with no
                            // window and blank replies.
                            if (result == null || result.Items == null || result.Items.Count == 0)
                            {
                                lastOp = "creating Disabled OofSettings";
                                oof = new OofSettings();
                                oof.State = OofState.Disabled;
                                oof.ExternalAudience = OofExternalAudience.All;
                                oof.Duration = null;
                                oof.InternalReply = new OofReply();
                                oof.ExternalReply = new OofReply();
                            }
                            else
                            {
                                lastOp = "setting ImpersonatedUserId for Bind";
                                this.es.ImpersonatedUserId = uid;
                                lastOp = "calling BindToItems";
                                ServiceResponseCollection<GetItemResponse> items = this.es.BindToItems(new ItemId[] { result.Items[0].Id },
                                    BasePropertySet.FirstClassProperties);
                                lastOp = "clearing ImpersonatedUserId after Bind";
                                this.es.ImpersonatedUserId = null;

                                XmlDocument doc = new XmlDocument();
                                // A null resolver means no external DTDs or entities are fetched
                                // while the body is parsed.
                                doc.XmlResolver = null;
                                XmlNamespaceManager namespaceManager = new XmlNamespaceManager(doc.NameTable);
                                namespaceManager.AddNamespace("dt", "http://schemas.microsoft.com/exchange/services/2006/types");
                                // When the body is absent the document stays empty. Every
                                // xmlDefault call below then returns its default, giving Disabled,
                                // audience All, and a window of 2000-01-01 at both ends.
                                if (items[0].Item != null && items[0].Item.Body != null && items[0].Item.Body.Text != null)
                                {
                                    lastOp = "calling LoadXml";
                                    doc.LoadXml(items[0].Item.Body.Text);
                                    lastOp = "creating XmlNamespaceManager";
                                }

                                oof = new OofSettings();

                                lastOp = "getting /OofState";
                                string state = xmlDefault(doc, "/UserOofSettings/OofState", "Disabled");
                                lastOp = "setting State";
                                // "Disabled" and "Enabled" map directly; any other text, including
                                // a misspelling, becomes Scheduled.
                                oof.State = (state == "Disabled") ? OofState.Disabled : (state == "Enabled" ? OofState.Enabled : OofState.Scheduled);
                                lastOp = "getting /ExternalAudience";
                                state = xmlDefault(doc, "/UserOofSettings/ExternalAudience", "All");
                                lastOp = "setting ExternalAudience";
                                // "All" and "Known" map directly; any other text becomes None.
                                oof.ExternalAudience = (state == "All") ? OofExternalAudience.All : (state == "Known" ? OofExternalAudience.Known : OofExternalAudience.None);
                                lastOp = "setting Duration";
                                // The dt prefix resolves to the EWS types namespace registered
                                // above. Convert.ToDateTime parses using the current thread
                                // culture, including the default string.
                                oof.Duration = new TimeWindow(Convert.ToDateTime(xmlDefault(doc, "/UserOofSettings/Duration/dt:StartTime", "01/01/2000 00:00:00", namespaceManager)),
                                    Convert.ToDateTime(xmlDefault(doc, "/UserOofSettings/Duration/dt:EndTime", "01/01/2000 00:00:00", namespaceManager)));

                                lastOp = "creating blank replies";
                                // The reply text is not read from the item, so messages derived
                                // from this path come out empty.
                                oof.InternalReply = new OofReply();
                                oof.ExternalReply = new OofReply();
                            }
                        }
                        catch (Exception x)
                        {
                            log.Fatal("Exception finding UserOOFSettings item while " + lastOp, x);
                            OnLog(String.Format("Could not read OutOf item for '{0}' while {1} because: {2}",
                                    user, lastOp, x.Message), 132);
                            // A failure during the fallback returns null, so GetOof goes on to the
                            // working-hours check.
                            oof = null;
                        }
                    }
                    finally
                    {
                        lastOp = "nulling ImpersonatedUserId";
                        this.es.ImpersonatedUserId = null;
                    }
                }
                else
                {
                    throw;
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception getting OOF while " + lastOp, e);
                OnLog(String.Format("Could not get OutOf settings for '{0}' while {1} because: {2}",
                        user, lastOp, e.Message), 132);
            }
            finally
            {
                // Released on every path: success, fallback, rethrow, or a logged failure.
                Monitor.Exit(this.esLock);
            }

            return oof;
        }

        private OofSettings getOofSettingsFromWorkingHours(string user, OofSettings oof)
        {
            string lastOp = "starting to get oof settings from working hours";
            // Calls es without setting ImpersonatedUserId, so free/busy is queried as the service
            // account. The lock still keeps this call from running while another thread has
            // impersonation set.
            Monitor.Enter(this.esLock);
            try
            {
                bool isTodayWorkingDay = false;

                OnLog("Getting user free/busy availability from EWS...", 1);

                lastOp = "calling GetUserAvailability";
                // Asks free/busy for the next 24 hours only to obtain the attendee's WorkingHours.
                // The free/busy data itself is not examined.
                GetUserAvailabilityResults results = this.es.GetUserAvailability(
                    new AttendeeInfo[] { new AttendeeInfo(user, MeetingAttendeeType.Required, true), },
                    new TimeWindow(DateTime.Now, DateTime.Now.AddDays(1)),
                    AvailabilityData.FreeBusy);

                lastOp = "checking GetUserAvailabilityResults";
                if (results.AttendeesAvailability != null && results.AttendeesAvailability.Count > 0)
                {
                    OnLog("Checking working hours", 1);
                    lastOp = "getting attendee 0 WorkingHours";
                    WorkingHours hours = results.AttendeesAvailability[0].WorkingHours;
                    if (hours != null && hours.DaysOfTheWeek != null)
                    {
                        OnLog(String.Format("Working hours = {0} - {1}", hours.StartTime, hours.EndTime), 1);
                        // Uses this machine's local clock and day. The cast relies on both enums
                        // numbering Sunday to Saturday from 0.
                        DayOfTheWeek today = (DayOfTheWeek)DateTime.Now.DayOfWeek;
                        foreach (DayOfTheWeek dayOfWeek in hours.DaysOfTheWeek)
                        {
                            if (today == dayOfWeek)
                            {
                                isTodayWorkingDay = true;
                                // With working hours 08:00–17:00 and Monday listed, Monday at
                                // 18:30 sets the internal reply to "not-at-work", while Monday at
                                // 09:00 leaves oof unchanged. The break stops the loop at the
                                // first matching day.
                                if (DateTime.Now.TimeOfDay < hours.StartTime || DateTime.Now.TimeOfDay > hours.EndTime)
                                {
                                    OnLog("Not in working hours, manually setting oof", 2);
                                    if (oof == null)
                                    {
                                        lastOp = "creating blank OofSettings for working today";
                                        oof = new OofSettings();
                                    }
                                    lastOp = "setting InternalReply to not-at-work now";
                                    // Only InternalReply is replaced; State keeps its value.
                                    // InternalGetOofStateAndMessage reports a Disabled state or an
                                    // out-of-window schedule with this sentinel reply as
                                    // "NotAtWork".
                                    oof.InternalReply = new OofReply("not-at-work");
                                    break;
                                }
                                else
                                {
                                    OnLog("In working hours, oof will remain disabled", 1);
                                    break;
                                }
                            }
                        }
                        // Today does not appear in DaysOfTheWeek at all, such as a weekend, so the
                        // user is marked not at work for the whole day.
                        if (!isTodayWorkingDay)
                        {
                            OnLog("Not a work day, manually setting oof", 2);
                            if (oof == null)
                            {
                                lastOp = "creating blank OofSettings for not working today";
                                oof = new OofSettings();
                            }
                            lastOp = "setting InternalReply to not-at-work today";
                            oof.InternalReply = new OofReply("not-at-work");
                        }
                    }
                    else
                    {
                        OnLog("No working hours found", 1);
                    }
                }
                else
                {
                    OnLog("No availability found", 1);
                }
            }
            catch (Exception e)
            {
                // On failure the settings passed in are returned, possibly null, so the user is
                // treated as at work.
                log.Fatal("Exceptiongetting working hours while " + lastOp + ", assuming at work", e);
            }
            finally
            {
                Monitor.Exit(this.esLock);
            }
            return oof;
        }

        void GetOof(string user)
        {
            // Works out the user's OOF (mailbox settings, then working hours), stores it in oofs,
            // and raises OutOfOfficeChange when it is new or differs from the previous entry.
            string lastOp = "starting method";
            try
            {
                if (this.oofs == null)
                {
                    OnLog(String.Format("Not ready to get out-of-office settings for user {0}", user), 131);
                    return;
                }

                lastOp = "getting oof settings";
                OofSettings oof = getOofSettings(user);

                lastOp = "checking oof state";
                // Inside an active schedule, an HTML comment marker is appended to the internal
                // reply. The message then differs from the one stored outside the window, so
                // oofChanged fires when the window opens and again when it closes, even though
                // State stays Scheduled. tryGetOofMessageFromHtml drops the comment from the text.
                if (oof != null && oof.State == OofState.Scheduled && oof.Duration.StartTime < DateTime.UtcNow && oof.Duration.EndTime > DateTime.UtcNow)
                {
                    oof.InternalReply = new OofReply((oof.InternalReply == null ? "" : oof.InternalReply.Message) + "<!--in-schedule-->");
                }
                else if (oof == null || oof.State == OofState.Disabled)
                {
                    // A disabled or unreadable OOF is checked against working hours. If both give
                    // nothing, oof stays null and the cached entry is left unchanged.
                    oof = this.getOofSettingsFromWorkingHours(user, oof);
                }

                if (oof != null)
                {
                    #region oof processing
                    OofSettings oldOof = null;
                    lastOp = "locking oofs";
                    // The entry is replaced under the lock, while the comparison and event run
                    // after it is released. A clone of the old entry is kept for that comparison.
                    lock (this.oofs)
                    {
                        lastOp = "checking oofs";
                        if (this.oofs.ContainsKey(user))
                        {
                            lastOp = "cloning oof";
                            oldOof = CloneOof(this.oofs[user]);
                            lastOp = "removing from oofs";
                            this.oofs.Remove(user);
                        }
                        lastOp = "adding to oofs";
                        this.oofs.Add(user, oof);
                    }

                    lastOp = "checking if oof changed";
                    // The first reading for a user always counts as a change.
                    if (oldOof == null || oofChanged(oldOof, oof))
                    {
                        String internalReplyString = "";
                        if (oof.InternalReply != null && oof.InternalReply.Message != null)
                        {
                            internalReplyString = oof.InternalReply.Message;
                        }
                        String externalReplyString = "";
                        if (oof.ExternalReply != null && oof.ExternalReply.Message != null)
                        {
                            externalReplyString = oof.ExternalReply.Message;
                        }

                        OnLog(String.Format("OutOf state is {0}. Internal = '{1}'. External = '{2}'",
                                oof.State, internalReplyString, externalReplyString));

                        lastOp = "checking oof.State";
                        if (oof.State == OofState.Scheduled)
                        {
                            OnLog(String.Format("OutOf state is scheduled from {0} to {1}",
                                oof.Duration.StartTime.ToLocalTime(), oof.Duration.EndTime.ToLocalTime()));
                        }

                        // Passes the stored OofSettings object itself to handlers, not a copy.
                        this.OnOutOfOfficeChange(user, oof);
                    }
                    else
                    {
                        OnLog("Out-of-offfice settings have not changed");
                    }

                    #endregion
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception getting oof while " + lastOp, e);
            }
        }

        public void GetAllOofs(object o)
        {
            try
            {
                // Copies the subscriptions under the lock so the slow EWS calls in GetOof run
                // without holding Users.
                List<Subscription> copyOfSubscriptions = new List<Subscription>();
                lock (this.Users)
                {
                    foreach (Subscription sub in this.Users)
                    {
                        copyOfSubscriptions.Add(new Subscription(sub.User, sub.SubscriptionId));
                    }
                }

                if (copyOfSubscriptions != null && copyOfSubscriptions.Count > 0)
                {
                    OnLog("Getting out-of-office settings for " + copyOfSubscriptions.Count + " subscribed users", 129);
                    foreach (Subscription sub in copyOfSubscriptions)
                    {
                        // Each user is fetched in turn. GetOof catches its own exceptions, so one
                        // failing user does not stop the others.
                        this.GetOof(sub.User);
                    }
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while getting all oofs", e);
            }
        }

        static bool oofChanged(OofSettings prev, OofSettings cur)
        {
            // Returns true when State or ExternalAudience differ, when the window differs while
            // the current state is not Disabled, or when both internal replies exist and their
            // texts differ. ExternalReply is not compared. For example, two Disabled settings with
            // different windows count as unchanged. Any exception returns true.
            try
            {
                if (prev.State != cur.State)
                {
                    return true;
                }
                if (prev.ExternalAudience != cur.ExternalAudience)
                {
                    return true;
                }
                if (prev.Duration != null && cur.Duration != null && cur.State != OofState.Disabled)
                {
                    if (prev.Duration.StartTime != cur.Duration.StartTime)
                    {
                        return true;
                    }
                    if (prev.Duration.EndTime != cur.Duration.EndTime)
                    {
                        return true;
                    }
                }
                if (cur.InternalReply != null && prev.InternalReply != null && prev.InternalReply.Message != cur.InternalReply.Message)
                {
                    return true;
                }
                return false;
            }
            catch (Exception e)
            {
                log.Fatal("Exception while checking if oof changed, returning true", e);
                return true;
            }
        }

        void lockAndDeleteAppointmentAndOccurrences(ItemId id, string user)
        {
            // The id may be a single appointment or a recurring master. Occurrences are found
            // through the master id string kept in their Categories.
            List<ItemId> deleteAppts = new List<ItemId>();

            OnLog("Locking appointments to delete a master appointment and its occurrences");
            lock (this.appointments)
            {
                if (this.appointments.ContainsKey(id))
                {
                    deleteAppts.Add(id);
                }

                // Matches cached items of type Occurrence only; items of type Exception that carry
                // the same id are not included.
                deleteAppts.AddRange((from appt in this.appointments.Values
                                      where appt.AppointmentType == AppointmentType.Occurrence && appt.Categories.Contains(id.ToString())
                                      select appt.Id));
                deleteAppts.ForEach(did => this.appointments.Remove(did));
            }
            OnLog("Unlocked appointments after delete a master appointment and its occurrences");

            // Events are deleted after the appointments lock is released. DeleteAppointmentEvents
            // takes the appointmentEvents lock and raises AppointmentsDelete once for each id.
            deleteAppts.ForEach(did => this.DeleteAppointmentEvents(user, did));
        }

        Item tryGetItem(PushItemEvent pie, ImpersonatedUserId uid, string user)
        {
            // Returns the bound item, or null when binding failed. ErrorItemNotFound is treated as
            // a deletion: the item and its occurrences are purged and null is returned. Other
            // service errors are rethrown to processCalendarItemPushEvent, and non-service
            // exceptions are logged and return null.
            Item item = null;
            try
            {
                lock (this.esLock)
                {
                    this.es.ImpersonatedUserId = uid;
                    item = Item.Bind(this.es, pie.ItemId);
                    this.es.ImpersonatedUserId = null;
                }
            }
            catch (ServiceResponseException sre)
            {
                OnLog(String.Format("ServiceResponseException when binding to item {0}", pie.ItemId), 3);
                if (sre.ErrorCode == ServiceError.ErrorItemNotFound)
                {
                    OnLog("Received EWS notification for presumed-deleted item", 130);
                    this.lockAndDeleteAppointmentAndOccurrences(pie.ItemId, user);
                }
                else
                {
                    log.Fatal("Don't know how to handle this ServiceResponseException", sre);
                    throw;
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while binding to PushItemEvent item", e);
            }
            return item;
        }

        bool processOccurrenceSameAsOriginal(Appointment pushedAppointment, Appointment original, List<ItemId> deleteAppts, List<Appointment> modifiedAppts, ImpersonatedUserId uid)
        {
            // Runs with esLock and the appointments lock both held by
            // processPushedRecurringMasterAppointment. It compares the pushed master's deleted and
            // modified occurrence lists with the cached master's and returns true when the cached
            // occurrences must be reloaded.
            bool allAppointmentsAreNew = false;

            if (pushedAppointment.DeletedOccurrences != null)
            {
                // A changed deleted-occurrence list drops every cached occurrence and exception of
                // this master. The caller then reloads the week, because it is not known which
                // dates went away.
                if (original.DeletedOccurrences == null || !original.DeletedOccurrences.SequenceEqual(pushedAppointment.DeletedOccurrences))
                {
                    deleteAppts.AddRange(from appt in this.appointments.Values
                                         where (appt.AppointmentType == AppointmentType.Occurrence || appt.AppointmentType == AppointmentType.Exception) && appt.Categories.Contains(pushedAppointment.Id.ToString())
                                         select appt.Id);
                    deleteAppts.ForEach(id => this.appointments.Remove(id));
                    allAppointmentsAreNew = true;
                }
            }
            if (pushedAppointment.ModifiedOccurrences != null)
            {
                // A changed modified-occurrence list re-binds only occurrences already cached,
                // keeps their Categories link, and returns them for an "UPDATE" batch.
                if (original.ModifiedOccurrences == null || !original.ModifiedOccurrences.SequenceEqual(pushedAppointment.ModifiedOccurrences))
                {
                    this.es.ImpersonatedUserId = uid;
                    foreach (OccurrenceInfo occInfo in pushedAppointment.ModifiedOccurrences)
                    {
                        if (this.appointments.ContainsKey(occInfo.ItemId))
                        {
                            Appointment app = Appointment.Bind(this.es, occInfo.ItemId);
                            app.Categories = new StringList(this.appointments[occInfo.ItemId].Categories);
                            this.appointments[occInfo.ItemId] = app;
                            modifiedAppts.Add(app);
                        }
                    }
                    this.es.ImpersonatedUserId = null;
                }
            }
            return allAppointmentsAreNew;
        }

        void processPushedRecurringMasterAppointment(Appointment pushedAppointment, ImpersonatedUserId uid, string user)
        {
            // Updates the cached master and its occurrences while holding esLock and then
            // appointments. The delete and update events are raised after both locks are released.
            List<ItemId> deleteAppts = new List<ItemId>();
            List<Appointment> modifiedAppts = new List<Appointment>();
            bool allAppointmentsAreNew = false;

            OnLog("Locking appointments to process a recurring master item event");
            lock (this.esLock)
            lock (this.appointments)
            {
                // The master counts as unchanged when recurrence, subject, start and end all
                // match. Then only occurrence changes are examined; otherwise every cached
                // occurrence of it is dropped and reloaded.
                if (this.appointments.ContainsKey(pushedAppointment.Id))
                {
                    //RecurringMaster exists, check if it has been updated (recurrence changed)
                    Appointment originalAppointment = this.appointments[pushedAppointment.Id];
                    if (originalAppointment.Recurrence.IsSame(pushedAppointment.Recurrence) && originalAppointment.Subject.Equals(pushedAppointment.Subject)
                        && originalAppointment.Start.Equals(pushedAppointment.Start) && originalAppointment.End.Equals(pushedAppointment.End))
                    {
                        //Recurrence is the same, apart from possible deleted/modified occurrences. Check if it has changed.
                        allAppointmentsAreNew = this.processOccurrenceSameAsOriginal(pushedAppointment, originalAppointment, deleteAppts, modifiedAppts, uid);
                    }
                    else
                    {
                        deleteAppts.AddRange(from appt in this.appointments.Values
                                             where (appt.AppointmentType == AppointmentType.Occurrence || appt.AppointmentType == AppointmentType.Exception) && appt.Categories.Contains(pushedAppointment.Id.ToString())
                                             select appt.Id);
                        deleteAppts.ForEach(id => this.appointments.Remove(id));
                        allAppointmentsAreNew = true;
                    }
                    // The cached master is replaced with the pushed copy in both branches.
                    this.appointments[pushedAppointment.Id] = pushedAppointment;
                }
                else
                {
                    // An unknown master is not cached here. The reload below finds its occurrences
                    // and binds the master through them.
                    allAppointmentsAreNew = true;
                }
            } //lock (appointments)
            OnLog("Unlocked appointments after processing a recurring master item event");

            // Event deletions and updates run after the locks are released. The week reload takes
            // esLock again itself.
            deleteAppts.ForEach(id => DeleteAppointmentEvents(user, id));
            UpdateAppointmentEvents(user, "UPDATE", modifiedAppts.ToArray());
            if (allAppointmentsAreNew)
            {
                this.getNextWeekAppointments(user);
            }
        }

        void processCalendarItemPushEvent(PushItemEvent pie, ImpersonatedUserId uid, string user)
        {
            // Handles a change to a calendar item. Masters go to the recurring handler. Other
            // items are added to or refreshed in the cache when they fall inside the seven-day
            // window; otherwise they are dropped or ignored, and the result becomes a CREATE,
            // UPDATE or DELETE of appointment events.
            try
            {
                Item item = tryGetItem(pie, uid, user);

                // A null item means binding failed or the item was deleted, and tryGetItem has
                // already handled that case.
                if (item != null && item is Appointment)
                {
                    Appointment pushedAppointment = item as Appointment;

                    if (pushedAppointment.AppointmentType == AppointmentType.RecurringMaster)
                    {
                        processPushedRecurringMasterAppointment(pushedAppointment, uid, user);
                    }
                    else
                    {
                        // Any sensitivity other than Normal hides the subject before the item is
                        // cached or reported.
                        if (pushedAppointment.Sensitivity != Sensitivity.Normal)
                        {
                            pushedAppointment.Subject = "(Appointment)";
                        }

                        OnLog(String.Format("PushItemEvent for {3} Appointment. Subect = {0}, Id = {1}, When = {2}",
                            pushedAppointment.Subject, pushedAppointment.Id.UniqueId, pushedAppointment.When, pushedAppointment.Sensitivity), 1);
                        string alterationType = "CREATE";

                        OnLog("Locking appointments to process a non-recurring master item event");
                        lock (this.appointments)
                        {
                            // An id already cached is removed first and re-added below only if it
                            // still falls inside the window.
                            if (this.appointments.ContainsKey(pushedAppointment.Id))
                            {
                                OnLog("Received EWS notification for changed item", 130);
                                this.appointments.Remove(pushedAppointment.Id);
                                alterationType = "UPDATE";
                            }
                            if (alterationType == "CREATE")
                            {
                                OnLog("Received EWS notification for new item", 130);
                                // New item rules, with now at 10:00 Monday: one starting next
                                // Tuesday (more than 7 days away) is ignored; one ending today at
                                // 11:00 is cached as CREATE; one that ended at 09:00 is ignored.
                                if (pushedAppointment.Start > DateTime.UtcNow.AddDays(7))
                                {
                                    OnLog(String.Format("Ignoring new item that starts >7 days from now. Subject = {0}, Id = {1}", pushedAppointment.Subject, pushedAppointment.Id.UniqueId), 1);
                                    alterationType = String.Empty;
                                }
                                else if (pushedAppointment.End >= DateTime.UtcNow)
                                {
                                    OnLog("Adding new appointment", 1);
                                    this.appointments.Add(pushedAppointment.Id, pushedAppointment);
                                }
                                else
                                {
                                    OnLog("Ignoring new historical appointment", 1);
                                    alterationType = String.Empty;
                                }
                            }
                            else
                            {
                                // An updated item that moved more than 7 days out, or already
                                // ended, stays out of the cache, and its events are deleted.
                                if (pushedAppointment.Start > DateTime.UtcNow.AddDays(7))
                                {
                                    OnLog(String.Format("About to delete updated appointment that starts >7 days from now. Subject = {0}, Id = {1}", pushedAppointment.Subject, pushedAppointment.Id.UniqueId), 1);
                                    alterationType = "DELETE";
                                }
                                else if (pushedAppointment.End < DateTime.UtcNow)
                                {
                                    OnLog("About to delete updated historical appointment", 1);
                                    alterationType = "DELETE";
                                }
                                else
                                {
                                    OnLog("Updating existing appointment", 1);
                                    this.appointments.Add(pushedAppointment.Id, pushedAppointment);
                                }
                            }
                        } // lock (appointments)
                        OnLog("Unlocked appointments after processing a non-recurring master item event");

                        // An empty alterationType means the item was ignored, so no events are
                        // raised.
                        if (!String.IsNullOrEmpty(alterationType))
                        {
                            if (alterationType != "DELETE")
                            {
                                OnLog(String.Format("Event {4}d item. Subject {0}, Starts {1}, Ends {2}, Status {3}",
                                    pushedAppointment.Subject, pushedAppointment.Start.ToLocalTime(), pushedAppointment.End.ToLocalTime(), pushedAppointment.LegacyFreeBusyStatus, alterationType.ToLower()),
                                    1);
                                // CREATE and UPDATE both go to UpdateAppointmentEvents. There,
                                // UPDATE also decides which old events are replaced.
                                this.UpdateAppointmentEvents(user, alterationType, pushedAppointment);
                            }
                            else
                            {
                                // DeleteAppointmentEvents drops the pending events and raises
                                // AppointmentsDelete for the id.
                                this.DeleteAppointmentEvents(user, pushedAppointment.Id);
                            }
                        }
                    } // else - processing push event for not a RecurringMaster
                } // if item binded successfully, and if it's an Appintment
            }
            catch (Exception e)
            {
                log.Fatal("Exception while processing calendar item push event", e);
            }
        }

        void listener_EwsPushEvent(object sender, EventArgs e)
        {
            // Entry point for pushed notifications. The subscription id is mapped to a user, and
            // item events are passed on only when their parent folder binds as a calendar folder.
            // Folder events and keep-alive status messages are only logged.
            try
            {
                OnLog("Processing pushed event", 1);
                EwsPushEventArgs pushevent = (EwsPushEventArgs)e;

                string user = "";
                // An id not found in Users leaves user empty and uid null, and the event is
                // ignored below.
                Subscription sub = Users.Find(s => s.SubscriptionId == pushevent.SubscriptionId);
                ImpersonatedUserId uid = null;
                if (sub != null)
                {
                    user = sub.User;
                    uid = new ImpersonatedUserId(ConnectingIdType.SmtpAddress, user);
                    OnLog(String.Format("PushEvent for {0}", user), 1);
                }

                // this is the value returned when uid wasn't initialized, i.e. when sub is null
                if (string.IsNullOrEmpty(user))
                {
                    OnLog("Ignoring push event because unrecognized subscription id (probably not for any of our users)", 1);
                }

                else if (pushevent.NotificationEvent != null)
                {
                    OnLog(String.Format("Event for {2}. Name = {0}. Type = {1}", pushevent.EventName, pushevent.NotificationEvent.EventType, user), 1);

                    if (pushevent.NotificationEvent is PushItemEvent)
                    {
                        OnLog("PushItemEvent", 1);
                        PushItemEvent pie = pushevent.NotificationEvent as PushItemEvent;

                        Folder folder = null;
                        try
                        {
                            // The parent folder is bound while impersonating, to find out whether
                            // the item lives in a calendar.
                            lock (this.esLock)
                            {
                                this.es.ImpersonatedUserId = uid;

                                folder = Folder.Bind(this.es, pie.ParentFolderId);
                                this.es.ImpersonatedUserId = null;
                            }

                        }
                        catch (ServiceResponseException sre)
                        {
                            OnLog(String.Format("ServiceResponseException when binding to folder {0}", pie.ParentFolderId), 3);
                            // A folder that can no longer be found means the item is treated as
                            // deleted: it is dropped from the cache and its events are removed.
                            if (sre.ErrorCode == ServiceError.ErrorItemNotFound)
                            {
                                OnLog("Received EWS notification for presumed-deleted folder", 130);

                                OnLog("Locking appointments to process a presumed-deleted folder event");
                                lock (this.appointments)
                                {
                                    if (this.appointments.ContainsKey(pie.ItemId))
                                    {
                                        this.appointments.Remove(pie.ItemId);
                                    }
                                }
                                OnLog("Unlocked appointments after processing a presumed-deleted folder event");

                                this.DeleteAppointmentEvents(user, pie.ItemId);
                            }
                            else
                            {
                                log.Fatal("Don't know how to handle this ServiceResponseException", sre);
                                // Any other service error is rethrown to the outer catch, which
                                // logs it, and the event is dropped.
                                throw;
                            }
                        }
                        catch (Exception ex)
                        {
                            log.Fatal("Exception while binding to PushItemEvent folder", ex);
                        }

                        // Skips items whose folder could not be bound, is named "Deletions", or is
                        // not a CalendarFolder.
                        if (folder == null || folder.DisplayName == "Deletions" || !(folder is CalendarFolder))
                        {
                            OnLog("Ignoring push event because item's folder is not the calendar", 1);
                        }
                        else
                        {
                            OnLog(String.Format("PushItemEvent: Id = {0}. Folder = {2} ({1})", pie.ItemId, pie.ParentFolderId, folder.DisplayName), 1);
                            processCalendarItemPushEvent(pie, uid, user);
                        }// if (folder.DisplayName != "Deletions" && folder is CalendarFolder)
                    }
                    else if (pushevent.NotificationEvent is PushFolderEvent)
                    {
                        // Folder events only produce a log line; the cache is not touched.
                        PushFolderEvent pfe = pushevent.NotificationEvent as PushFolderEvent;
                        OnLog(String.Format("PushFolderEvent: FolderId = {0}. Timestamp = {1}", pfe.FolderId, pfe.Timestamp), 1);
                    }
                }
                else if (pushevent.EventName.Equals("Status", StringComparison.OrdinalIgnoreCase))
                {
                    OnLog("Subscription is alive", 1);
                }
                else
                {
                    OnLog(String.Format("Unrecognized PushEvent {0} ({1})", pushevent.EventName, pushevent.GetType()), 1);
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while processing pushed EWS event", ex);
            }
        }

        private void UpdateAppointmentEvents(string user, string change, Appointment updatedAppointment)
        {
            // Wraps one appointment in an array so both paths share the batch logic.
            UpdateAppointmentEvents(user, change, new Appointment[1] { updatedAppointment });
        }

        List<AppointmentEvent> getAppointmentEventsOfChangedAppointment(Appointment appt, ref Boolean hadStart)
        {
            // Runs with the appointmentEvents lock held. It sets hadStart when the appointment has
            // any start event, and returns the start events that were still in the future but
            // whose appointment now starts in the past. For example, a start event for 14:00, with
            // the meeting moved to 09:00 and the time now 10:00, is returned for deletion.
            List<AppointmentEvent> toDelete = new List<AppointmentEvent>();
            List<AppointmentEvent> appointmentToDebug = this.appointmentEvents.FindAll(al => (al.AppointmentId).Equals(appt.Id));
            foreach (AppointmentEvent ae in appointmentToDebug)
            {
                if (ae.IsStart)
                {
                    hadStart = true;
                    if (ae.AppointmentStart > DateTime.UtcNow && appt.Start < DateTime.UtcNow)
                    {
                        OnLog("Deleting newly historical start event for appointment " + appt.Id.UniqueId, 1);
                        toDelete.Add(ae);
                    }
                }
            }
            return toDelete;
        }

        void checkIfAppointmentNeedsIgnoring(ItemId appointmentId, ref bool ignoreStart, ref bool ignoreEnd)
        {
            // Removes every existing event for the id, so the caller can add fresh ones. Ignore
            // flags carry over only from events that are already due (start) or whose appointment
            // has started (end); future ones reset to false. index-- revisits the slot that
            // RemoveAt shifted the next item into.
            for (int index = 0; index < this.appointmentEvents.Count; index++)
            {
                AppointmentEvent ae = appointmentEvents[index];
                if ((ae.AppointmentId.Equals(appointmentId)))
                {
                    if (ae.IsStart)
                    {
                        if (ae.When > DateTime.UtcNow)
                        {
                            ignoreStart = false;
                        }
                        else
                        {
                            ignoreStart = ae.Ignore;
                        }
                    }
                    else
                    {
                        if (ae.AppointmentStart > DateTime.UtcNow)
                        {
                            ignoreEnd = false;
                        }
                        else
                        {
                            ignoreEnd = ae.Ignore;
                        }
                    }
                    this.appointmentEvents.RemoveAt(index);
                    index--;
                }
            }
        }

        private void UpdateAppointmentEvents(string user, string change, Appointment[] updatedAppointments)
        {
            // Rebuilds the pending start and end events for each non-master appointment, re-sorts
            // the list, and re-arms the timer if the earliest event changed. The events are sorted
            // into CREATE, UPDATE and DELETE batches, which are raised after the lock is released,
            // followed by AppointmentsUpdate for the whole input.
            try
            {
                OnLog(String.Format("UpdateAppointmentEvents: {0}, {1} x{2}", user, change, updatedAppointments.Length), 1);

                // Records the head's time before any change, so the timer is only re-armed when
                // the head actually moves.
                DateTime then = new DateTime(0);

                List<AppointmentEvent> apptToDelete = new List<AppointmentEvent>();
                List<AppointmentEvent> apptToUpdate = new List<AppointmentEvent>();
                List<AppointmentEvent> apptToCreate = new List<AppointmentEvent>();

                lock (appointmentEvents)
                {
                    if (this.appointmentEvents.Count > 0)
                    {
                        then = this.appointmentEvents[0].When;
                    }

                    Boolean hadStart = false;

                    foreach (Appointment appt in updatedAppointments)
                    {
                        if (appt.AppointmentType != AppointmentType.RecurringMaster)
                        {
                            if (change == "UPDATE")
                            {
                                apptToDelete = getAppointmentEventsOfChangedAppointment(appt, ref hadStart);
                            }

                            Boolean ignoreStart = false, ignoreEnd = false;

                            checkIfAppointmentNeedsIgnoring(appt.Id, ref ignoreStart, ref ignoreEnd);

                            // Events are only created for times still ahead. For 09:00–10:00
                            // checked at 09:30, only the end event is added; once the end has
                            // passed, no events are added at all.
                            if (appt.Start > DateTime.UtcNow)
                            {
                                this.appointmentEvents.Add(new AppointmentEvent(user, appt, true, ignoreStart));
                            }
                            if (appt.End > DateTime.UtcNow)
                            {
                                this.appointmentEvents.Add(new AppointmentEvent(user, appt, false, ignoreEnd));
                            }

                            // Sorting after each appointment keeps the head as the next due event,
                            // using AppointmentEvent's own ordering.
                            this.appointmentEvents.Sort();

                            List<AppointmentEvent> appointmentsToDebug = this.appointmentEvents.FindAll(al => (al.AppointmentId).Equals(appt.Id));
                            foreach (AppointmentEvent ae in appointmentsToDebug)
                            {
                                // An update to an appointment that had no start event before
                                // reports its new future start as CREATE rather than UPDATE.
                                if (change == "UPDATE" && hadStart == false && ae.IsStart)
                                {
                                    OnLog("Creating new future start event for appointment " + ae.AppointmentId.UniqueId, 1);
                                    apptToCreate.Add(CloneAppointmentEvent(ae));
                                }
                                else
                                {
                                    switch (change)
                                    {
                                        case "CREATE":
                                            apptToCreate.Add(CloneAppointmentEvent(ae));
                                            break;
                                        case "UPDATE":
                                            apptToUpdate.Add(CloneAppointmentEvent(ae));
                                            break;
                                        case "DELETE":
                                            apptToDelete.Add(CloneAppointmentEvent(ae));
                                            break;
                                        default:
                                            break;
                                    }
                                }
                            } //foreach appointmentToDebug
                        }
                        else
                        {
                            OnLog("Not updating appointment events for Recurring Master", 1);
                        }
                    } // foreach updatedappointments
                    // Re-arms the one-shot timer for the new head. A head time already in the past
                    // gives a negative span.
                    if (this.appointmentEvents.Count > 0 && this.appointmentEvents[0].When != then)
                    {
                        TimeSpan span = this.appointmentEvents[0].When.Subtract(DateTime.UtcNow);
                        OnLog(String.Format("UpdateAppointmentEvents is setting timer for next appointment ({2}) at: {0} (in {1})", this.appointmentEvents[0].When.ToLocalTime(), span, this.appointmentEvents[0].Subject), 1);
                        this.appointmentEventTimer.Change(span, new TimeSpan(-1));
                    }
                }

                //fire events out of the lock, to avoid deadlock
                if (apptToCreate.Count > 0)
                {
                    OnAppointmentEventsUpdate(apptToCreate.ToArray(), "CREATE");
                }
                if (apptToDelete.Count > 0)
                {
                    OnAppointmentEventsUpdate(apptToDelete.ToArray(), "DELETE");
                }
                if (apptToUpdate.Count > 0)
                {
                    OnAppointmentEventsUpdate(apptToUpdate.ToArray(), "UPDATE");
                }

                // Raised for every non-empty input, including recurring masters that produced no
                // events.
                if (updatedAppointments.Length != 0)
                {
                    this.OnAppointmentsUpdate(user, change, updatedAppointments);
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while updating appointment events", ex);
            }
        }

        private void DeleteAppointmentEvents(string user, ItemId id)
        {
            // Removes every pending event for the id under the lock, re-arms or disables the
            // timer, then raises an AppointmentEventsUpdate "DELETE" for the removed events.
            // AppointmentsDelete is raised even when no events were found.
            try
            {
                OnLog(String.Format("DeleteAppointmentEvents: {0}, {1}", user, id), 1);

                DateTime then = new DateTime(0);

                List<AppointmentEvent> apptToDelete = new List<AppointmentEvent>();

                lock (this.appointmentEvents)
                {
                    if (this.appointmentEvents.Count > 0)
                    {
                        then = this.appointmentEvents[0].When;
                    }

                    List<AppointmentEvent> appointmentsToDebug = this.appointmentEvents.FindAll(al => (al.AppointmentId).Equals(id));
                    foreach (AppointmentEvent ae in appointmentsToDebug)
                    {
                        this.appointmentEvents.Remove(ae);
                        apptToDelete.Add(CloneAppointmentEvent(ae));
                    }

                    // The list was already sorted before the removals and Remove keeps order, so
                    // the head is still the earliest event.
                    this.appointmentEvents.Sort();
                    if (this.appointmentEvents.Count > 0 && this.appointmentEvents[0].When != then)
                    {
                        TimeSpan span = this.appointmentEvents[0].When.Subtract(DateTime.UtcNow);
                        OnLog(String.Format("DeleteAppointmentEvents is setting timer for next appointment ({2}) at: {0} (in {1})", this.appointmentEvents[0].When.ToLocalTime(), span, this.appointmentEvents[0].Subject), 1);
                        this.appointmentEventTimer.Change(span, new TimeSpan(-1));
                    }
                    else if (this.appointmentEvents.Count == 0)
                    {
                        OnLog("DeleteAppointmentEvents is disabling timer for next appointment", 1);
                        this.appointmentEventTimer.Change(Timeout.Infinite, Timeout.Infinite);
                    }
                }

                if (apptToDelete.Count > 0)
                {
                    this.OnAppointmentEventsUpdate(apptToDelete.ToArray(), "DELETE");
                }

                this.OnAppointmentsDelete(user, new ItemId[] { id }); ;
            }
            catch (Exception e)
            {
                log.Fatal("Exception while deleting appointment events", e);
            }
        }

        void OnLog(string msg, int level = 0)
        {
            // The handler is copied to a local first, so a handler removed between the check and
            // the call cannot cause a null invocation. The level number is passed through
            // unchanged to LogEventArgs.
            try
            {
                EventHandler<LogEventArgs> handler = this.Log;
                if (handler != null)
                {
                    handler(this, new LogEventArgs(msg, level, LogCategories.Exchange));
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while logging", ex);
            }
        }

        void OnAppointmentBeginEnd(AppointmentEvent appointmentEvent)
        {
            // Raised once for each due event popped by DoAppointmentEvent, outside the
            // appointmentEvents lock.
            try
            {
                OnLog(String.Format("OnAppointmentBeginEnd: {0}", appointmentEvent.GetDebugString()), 1);

                EventHandler<AppointmentBeginEndEventArgs> handler = this.AppointmentBeginEnd;
                if (handler != null)
                {
                    handler(this, new AppointmentBeginEndEventArgs(appointmentEvent));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while firing appointment begin/end event", e);
            }
        }

        void OnAppointmentEventsUpdate(AppointmentEvent[] apptEvents, string changeType)
        {
            // apptEvents holds clones or popped events, never a view of the live list. changeType
            // is one of "CREATE", "UPDATE" or "DELETE".
            try
            {
                OnLog(String.Format("OnAppointmentEventsUpdate: {0} appointments, {1}", apptEvents.Length, changeType), 1);

                EventHandler<AppointmentEventsUpdateEventArgs> handler = this.AppointmentEventsUpdate;
                if (handler != null)
                {
                    handler(this, new AppointmentEventsUpdateEventArgs(apptEvents, changeType));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while firing appointment events update event", e);
            }
        }

        void OnAppointmentsUpdate(string user, string changeType, Appointment[] appts)
        {
            // appts may include recurring masters and appointments that produced no events.
            try
            {
                OnLog(String.Format("OnAppointmentsUpdate: {0}, {1} x{2}", user, changeType, appts.Length), 1);

                EventHandler<AppointmentsUpdateEventArgs> handler = this.AppointmentsUpdate;
                if (handler != null)
                {
                    handler(this, new AppointmentsUpdateEventArgs(user, changeType, appts));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while firing appointments update event", e);
            }
        }

        void OnAppointmentsDelete(string user, ItemId[] ids)
        {
            // Used both for the batched end-event deletions in DoAppointmentEvent and for
            // single-id deletions.
            try
            {
                OnLog(String.Format("OnAppointmentDelete: {0} x{1}", user, ids.Length), 1);

                EventHandler<AppointmentsDeleteEventArgs> handler = this.AppointmentsDelete;
                if (handler != null)
                {
                    handler(this, new AppointmentsDeleteEventArgs(user, ids));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while firing appointments delete event", e);
            }
        }

        void OnOutOfOfficeChange(string user, OofSettings oof)
        {
            // Raised only when GetOof finds the settings new or changed according to oofChanged.
            try
            {
                OnLog(String.Format("OnOutOfOfficeChange: {0}", user), 1);

                EventHandler<OutOfOfficeChangeEventArgs> handler = this.OutOfOfficeChange;
                if (handler != null)
                {
                    handler(this, new OutOfOfficeChangeEventArgs(user, oof));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while firing oof change event", e);
            }
        }

    }
}
