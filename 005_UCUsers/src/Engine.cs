/*
 * Runs a background engine that connects a UC server client to an Exchange availability service
 * (xchg) and a directory sync service (ds), and keeps users and availability consistent between
 * them. Start spawns Main, which wires the UC events and blocks until Stop signals. UC config and
 * license replies then create, restart or start those services, and their events push availability
 * and user changes back to UC. Static fields hold the shared settings, license counts and service
 * instances. The canSync gate lets only one user reconciliation run at a time, and none until UC
 * reports its data is current.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Threading;

using log4net;

using UCClient;

namespace UCUsers
{
    static class Engine
    {
        /// <summary>
        /// Exchange Web Services connection settings. LoadConfigAvailability fills them from a UC
        /// config packet or from .config defaults, and ProcessConfigAvailability compares their old
        /// and new values to decide whether the availability service must be rebuilt.
        /// </summary>
        internal static string EwsUsername;
        internal static string EwsPassword;
        internal static string EwsClientAddress;
        internal static string EwsUrlString;
        /// <summary>
        /// Directory connection settings, filled by LoadConfigUserSync. A change to domain, user,
        /// password, container, group or ADAzure makes ProcessConfigUserSync stop and rebuild the
        /// directory sync service.
        /// </summary>
        internal static string ADDomain;
        internal static string ADUsername;
        internal static string ADPassword;
        internal static string ADContainer;
        internal static string ADGroup;
        internal static string ADPhotoPath;
        /// <summary>
        /// Feature flags read from config as "1" or other text. EnableAvailability and EnableADSync
        /// decide whether xchg and ds are created at all; the AD flags are passed on to the
        /// directory side or the debug window.
        /// </summary>
        internal static bool EnableAvailability;
        internal static bool EnableADSync;
        internal static bool ADNoUCDelete;
        internal static bool ADSetTelFromUC;
        internal static bool ADAzure;
        internal static bool ADSyncPhotos;

        /// <summary>
        /// Package-level log4net logger; debugLog also writes through it, mapping numeric levels to
        /// log4net methods.
        /// </summary>
        static ILog log = LogManager.GetLogger(typeof(Engine));
        /// <summary>
        /// Set to 1 only when a preload calendar license reply makes xchg.Start report more than
        /// zero subscriptions. TryAddExchangeUser, GetAppointments and RefreshAvailability refuse
        /// to act while it is 0.
        /// </summary>
        static int xchgLoaded = 0; // not loaded
        /// <summary>
        /// Last calendar license count from UC. It is copied into each new XchgAvailability, so a
        /// service rebuilt after a config change keeps the count already granted.
        /// </summary>
        static int xchgLicenses = 0;
        /// <summary>
        /// Last directory license count from UC, copied into each new DirectorySync in
        /// ProcessConfigUserSync.
        /// </summary>
        static int adLicenses = 0;
        /// <summary>
        /// The engine thread that runs Main. It is a background thread, so it does not hold the
        /// process open.
        /// </summary>
        static Thread engine = null;
        /// <summary>
        /// Created in Start and signalled by Stop. Main blocks on it, and SyncUCUsers polls it with
        /// a zero timeout so a long reconciliation can stop early.
        /// </summary>
        static ManualResetEvent stop = null;
        /// <summary>
        /// The availability service. It is null while availability is disabled or being rebuilt;
        /// many methods dereference it directly and rely on their catch blocks if it is absent.
        /// </summary>
        static XchgAvailability xchg = null;
        static DirectorySync ds = null;
        /// <summary>
        /// The UC server client, created at the start of Main. It is also used as a lock object
        /// around copies of its user list.
        /// </summary>
        static UCServerUsers uc = null;
        /// <summary>
        /// Optional debug window. When not null it receives a copy of nearly every event and can
        /// supply configuration manually instead of the UC server.
        /// </summary>
        static FormDebug debug = null;
        /// <summary>
        /// Gate for user reconciliation. It starts unset so no sync runs before UC reports Current.
        /// Each sync waits on it, resets it to keep others out, and sets it again when done;
        /// uc_CurrentChanged resets it whenever UC stops being current.
        /// </summary>
        static ManualResetEvent canSync = new ManualResetEvent(false);

        /// <summary>
        /// Overwritten from config. Manual debug configuration always sends "1".
        /// </summary>
        internal static int LogLevel = 0;
        /// <summary>
        /// Count of directory license checks requested through CheckLicensesBeforeDirectoryDownload
        /// and not yet answered. While it is above zero, a preload DIR license reply decrements it
        /// and calls ds.DoSync instead of ds.StartSyncNow.
        /// </summary>
        static int waitingForLicensesBeforeDirectoryDownload = 0;

        /// <summary>
        /// Stores the debug window and starts Main on its own thread, so the caller returns at
        /// once. An exception is only logged, leaving the engine not running.
        /// </summary>
        internal static void Start(FormDebug debugWindow)
        {
            try
            {
                // set the form for debug screen
                debug = debugWindow;

                // start a new thread to run our engine, otherwise ourself will inherit, or cause, the calling thread to block
                debugLog("Start engine", 2);
                // The stop event must exist before the thread starts, because Main waits on it and
                // Stop may be called at any time after Start.
                stop = new ManualResetEvent(false);
                engine = new Thread(Main);
                engine.Name = "Engine";
                // A background thread does not keep the process alive if Stop is never called.
                engine.IsBackground = true;
                engine.Start();
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while starting engine", ex);
            }
        }

        /// <summary>
        /// Only signals the stop event. The real teardown of uc, xchg and ds happens on the engine
        /// thread once Main's wait returns. The null check covers a Stop called before any Start.
        /// </summary>
        internal static void Stop()
        {
            try
            {
                debugLog("Stop engine", 2);

                if (stop != null) stop.Set();
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while stopping engine", ex);
            }
        }

        internal static string GetVersionString()
        {
            var version = "?.?.?.? (0.0.0.0)";
            try
            {
                var me = System.Reflection.Assembly.GetExecutingAssembly();
                var build = System.Diagnostics.FileVersionInfo.GetVersionInfo(me.Location);
                version = string.Format("{0} ({1})", me.GetName().Version.ToString(), build.FileVersion);
            }
            catch (Exception ex)
            {
                debugLog("Exception getting UCUsers version info: " + ex.Message, 3);
                log.Fatal("Could not get UCUsers version info", ex);
            }
            return version;
        }

        /// <summary>
        /// Asks the availability service for the out-of-office state of every user, using a null
        /// argument. If xchg is null, the resulting exception is caught and logged.
        /// </summary>
        internal static void GetOofs()
        {
            try
            {
                debugLog("GetOofs");
                xchg.GetAllOofs(null);
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while getting oofs", ex);
            }
        }

        /// <summary>
        /// Subscribes one mailbox to availability, but only after xchg has been started by a
        /// preload license reply (xchgLoaded &gt; 0). Returns the service's answer; returns false
        /// when the service is not running or an exception occurs.
        /// </summary>
        internal static bool TryAddExchangeUser(string user)
        {
            try
            {
                debugLog("TryAddExchangeUser: " + user, 2);

                if (xchg != null && xchgLoaded > 0)
                {
                    return xchg.AddUserIfGetLicense(user);
                }
                else
                {
                    debugLog("Exchange integration is not started, skipping subscription attempt", 3);
                    return false;
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while adding exchange user", ex);
                return false;
            }
        }

        /// <summary>
        /// Removes a mailbox subscription, then reports to UC one fewer calendar license than xchg
        /// currently counts. For example, a LicenseCount of 5 is reported as 4 consumed.
        /// </summary>
        internal static void RemoveExchangeUser(string user)
        {
            try
            {
                debugLog("RemoveExchangeUser: " + user, 2);
                xchg.RemoveUser(user);
                uc.ConsumeCalendarLicenses(xchg.LicenseCount - 1);
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while removing exchange user", ex);
            }
        }

        /// <summary>
        /// Asks the directory service to start a sync now. It is used by the REFRESHUSERS system
        /// page command; if ds is null the exception is only logged.
        /// </summary>
        internal static void SyncUsers()
        {
            try
            {
                debugLog("SyncUsers");

                ds.StartSyncNow();
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while syncing users", ex);
            }
        }

        /// <summary>
        /// Marks every appointment event of the given mailbox whose appointment has already begun
        /// as Ignore, compared case-insensitively. GetUserState then leaves those events out, and
        /// xchg_AppointmentBeginEnd stops syncing for them.
        /// </summary>
        internal static void ForgetActiveAppointments(string email)
        {
            try
            {
                debugLog("ForgetActiveAppointments: " + email, 2);
                if (string.IsNullOrEmpty(email))
                {
                    debugLog("Won't forget appointments, no user was specified", 3);
                }

                try
                {
                    debugLog("ForgetActiveAppointments is acquiring lock on appointment events", 0);
                    // Locks the shared event list with the same monitor GetUserState uses, so the
                    // two never see the list half-changed. The finally block releases it even if
                    // marking throws.
                    Monitor.Enter(xchg.appointmentEvents);
                    debugLog("ForgetActiveAppointments acquired lock on appointment events", 0);
                    foreach (var apptEvent in xchg.appointmentEvents.Where(ev => ev.User.Equals(email, StringComparison.OrdinalIgnoreCase) && ev.AppointmentStart < DateTime.UtcNow))
                    {
                        apptEvent.Ignore = true;
                        debugLog("Forgotten: " + apptEvent.GetDebugString());
                    }
                }
                finally
                {
                    Monitor.Exit(xchg.appointmentEvents);
                    debugLog("ForgetActiveAppointments released lock on appointment events", 0);
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while forgetting active appointments", ex);
            }
        }

        /// <summary>
        /// Computes state when the user's earliest pending event is a start. It expects userEvents
        /// to be non-empty and sorted by When, then AppointmentStart, as GetUserState builds it.
        /// State is filled only if an appointment is already in progress; otherwise GetUserState
        /// falls back to out-of-office data.
        /// </summary>
        static UCAvailabilityInfo getAvailabilityWhereNextEventIsStart(List<AppointmentEvent> userEvents)
        {
            var result = new UCAvailabilityInfo();

            // In-progress appointments are the stop events (not IsStart) whose appointment has
            // already begun. Ordering by latest start, then earliest finish, puts the most recent
            // appointment first.
            var currentEvents = userEvents.Where(ev => ev.AppointmentStart < DateTime.UtcNow && !ev.IsStart).OrderByDescending(ev => ev.AppointmentStart).ThenBy(ev => ev.AppointmentFinish).ToList();

            // choose the last (latest) start, and earliest finish event where the appt actually started.
            // but that's not really true... what if this is a repeat appt? we might be starting another occurance!
            if (currentEvents.Count > 0)
            {
                // The in-progress appointment gives the current state, and its stop event's When
                // becomes Until.
                result.State = currentEvents[0].UCStatus;
                result.Message = currentEvents[0].Subject;
                result.From = currentEvents[0].AppointmentStart;
                result.Until = currentEvents[0].When;
                // If the current appointment ends before the next start, the gap is AVAILABLE. For
                // example, a meeting from 10:00 to 10:30 with the next start at 11:00 gives a busy
                // state until 10:30, then AVAILABLE from 10:30 to 11:00.
                if (result.Until < userEvents[0].When)
                {
                    result.NextState = "AVAILABLE";
                    result.NextMessage = string.Empty;
                    result.NextFrom = result.Until;
                    result.NextUntil = userEvents[0].When;
                }
            }

            // so at this point our current event (PackType) will be:
            // 1) Available: This appointment has just ended (or there are no appointments), result.Until will == the first changed type for this user
            // 2) Busy/Away: This appointment has just started (and we have a stop event), result.Until will == the first changed type for this user
            // 3) Busy/Away: This appointment has not started but we are waiting for a stop event, result.Until will != the first changed type for this user

            if (result.Until == DateTime.MinValue || result.Until >= userEvents[0].When)
            {
                // Used when nothing is in progress (Until is still MinValue) or when the current
                // appointment runs past the next start. The next start then becomes both Until and
                // NextFrom, and its appointment fills the Next fields. For example, busy until
                // 11:30 with a start at 11:00 gives Until = 11:00 and the 11:00 appointment as
                // next.
                result.Until = result.NextFrom = userEvents[0].When;
                result.NextState = userEvents[0].UCStatus;
                result.NextMessage = userEvents[0].Subject;
                result.NextUntil = userEvents[0].AppointmentFinish;
            }

            // make sure we let (i.e. tell) the clients know if there is an event before NextUntil
            if (userEvents.Count > 1 && userEvents[1].When < result.NextUntil)
            {
                // Cuts the next period short at the following event, so clients are updated before
                // anything else changes. For example, NextUntil of 12:00 with a second event at
                // 11:45 becomes 11:45.
                result.NextUntil = userEvents[1].When; // tell the clients well before the next event...
            }

            return result;
        }

        /// <summary>
        /// Computes state when the earliest pending event is a stop, meaning the user is inside
        /// that appointment now. Until is the stop time. The next period is either an appointment
        /// that starts at exactly that instant or AVAILABLE.
        /// </summary>
        static UCAvailabilityInfo getAvailabilityWhereNextEventIsStop(List<AppointmentEvent> userEvents)
        {
            var result = new UCAvailabilityInfo();
            result.State = userEvents[0].UCStatus;
            result.Message = userEvents[0].Subject;
            result.From = userEvents[0].AppointmentStart;
            result.Until = userEvents[0].When;
            // Two events at the same instant mean one appointment ends exactly when another
            // begins. The second one's values become the next state, capped at a third event if
            // that comes sooner.
            if (userEvents.Count > 1 && userEvents[1].When == userEvents[0].When)
            {
                // override values - if the next event is a stop exactly when this event starts, then we won't have gotten a Disappeared event and will just have a changed event
                result.NextState = userEvents[1].UCStatus;
                result.NextMessage = userEvents[1].Subject;
                result.NextFrom = userEvents[1].When;
                result.NextUntil = userEvents[1].AppointmentFinish;
                if (userEvents.Count > 2 && userEvents[2].When < result.NextUntil)
                    result.NextUntil = userEvents[2].When;
            }
            else
            {
                // No back-to-back appointment, so the user is AVAILABLE after the stop until the
                // following event. With no further events, NextUntil is DateTime.MaxValue, meaning
                // no end.
                result.NextState = "AVAILABLE";
                result.NextMessage = string.Empty;
                result.NextFrom = result.Until;
                if (userEvents.Count > 1)
                {
                    result.NextUntil = userEvents[1].When;
                }
                else
                {
                    result.NextUntil = DateTime.MaxValue;
                }
            }
            return result;
        }

        /// <summary>
        /// Builds the availability reported to UC for one mailbox. It copies the user's Busy and
        /// OOF events that are not ignored, sorted by When then AppointmentStart, and picks a
        /// helper by the kind of the first event. If that leaves State empty, out-of-office data
        /// decides. Any exception returns an empty UCAvailabilityInfo.
        /// </summary>
        internal static UCAvailabilityInfo GetUserState(string user)
        {
            try
            {
                debugLog("GetUserState: " + user);

                var result = new UCAvailabilityInfo();

                List<AppointmentEvent> userEvents = null;

                try
                {
                    debugLog("GetUserState is acquiring lock on appointment events", 0);
                    // The copy is made while holding the list's monitor, so the calculation below
                    // works on a private list and does not keep the lock.
                    Monitor.Enter(xchg.appointmentEvents);
                    debugLog("GetUserState acquired lock on appointment events", 0);

                    // Only Busy and OOF free/busy statuses count; appointments of other statuses
                    // never change the UC state. The user match ignores case.
                    userEvents = new List<AppointmentEvent>(
                        xchg.appointmentEvents.FindAll(ev => ev.User.Equals(user, StringComparison.OrdinalIgnoreCase) && (ev.Status == Microsoft.Exchange.WebServices.Data.LegacyFreeBusyStatus.Busy || ev.Status == Microsoft.Exchange.WebServices.Data.LegacyFreeBusyStatus.OOF) && !ev.Ignore)
                        .OrderBy(ev => ev.When).ThenBy(ev => ev.AppointmentStart).ToList()
                        );
                }
                finally
                {
                    Monitor.Exit(xchg.appointmentEvents);
                    debugLog("GetUserState released lock on appointment events", 0);
                }

                if (userEvents.Count > 0)
                {
                    if (userEvents[0].IsStart)
                    {
                        result = getAvailabilityWhereNextEventIsStart(userEvents);
                    }
                    else
                    {
                        result = getAvailabilityWhereNextEventIsStop(userEvents);
                    }
                }
                else
                {
                    // With no relevant events, only the next-state fields are filled. State stays
                    // empty, so the out-of-office check below always runs.
                    result.NextMessage = string.Empty; result.NextState = "AVAILABLE";
                }

                // Reached when there are no events, or when the first event is a start with
                // nothing yet in progress.
                if (string.IsNullOrEmpty(result.State))
                {
                    result = getAvailabilityFromOof(user, result);
                }

                debugLog(string.Format("GetUserState returning {0}", result.GetDebugString()));
                return result;
            }
            catch (Exception ex)
            {
                // An exception yields an empty result rather than propagating into the xchg event
                // handlers that call this through SyncUCAvailability.
                log.Fatal("Exception while getting user state, returning empty availability", ex);
                return new UCAvailabilityInfo();
            }
        }

        /// <summary>
        /// Fills State and Message from the mailbox's out-of-office setting and from the UC user's
        /// UseWorkingHours flag. Working hours count by default, both when no UC user has this
        /// email and when the flag is missing ("1" default).
        /// </summary>
        private static UCAvailabilityInfo getAvailabilityFromOof(string user, UCAvailabilityInfo availability)
        {
            bool useWorkingHours = true;
            dbPacket ucUser = uc.CopyByField("Email", user);
            if (ucUser != null)
            {
                debugLog("Got uc user from email address, will get working hours setting");
                useWorkingHours = IsTrue(ucUser.get_Value("UseWorkingHours", "1").ToString());
            }

            string workingHours = string.Empty, oofMessage = string.Empty;

            // work out: inofice / outofoffice / etc.
            xchg.GetOofStateAndMessage(user, out oofMessage, out workingHours);
            // A null result is treated as empty and so falls into the AVAILABLE default. The
            // comparison ignores case through upper-casing.
            switch ((oofMessage ?? string.Empty).ToUpperInvariant())
            {
                case "ENABLED":
                    availability.State = "AWAY";
                    availability.Message = workingHours;
                    break;
                // Outside working hours, the user shows NOTWORKTIME only if working hours apply to
                // them; otherwise they show AVAILABLE.
                case "NOTATWORK":
                    if (useWorkingHours)
                    {
                        availability.State = "NOTWORKTIME";
                        availability.Message = "";
                    }
                    else
                    {
                        availability.State = "AVAILABLE";
                        availability.Message = string.Empty;
                    }
                    break;
                default: // DISABLED and SCHEDULED
                    availability.State = "AVAILABLE";
                    availability.Message = string.Empty;
                    break;
            }

            return availability;
        }

        /// <summary>
        /// A command-line argument such as "-server=ucserver" wins and yields "ucserver",
        /// everything after the first '='. The prefix is matched without regard to case. Without
        /// one, the UCServer setting is used.
        /// </summary>
        internal static string GetUCServerAddress()
        {
            string server = Environment.GetCommandLineArgs().FirstOrDefault(arg => arg.StartsWith("-server=", StringComparison.OrdinalIgnoreCase));
            if (!string.IsNullOrEmpty(server))
            {
                return server.Substring(server.IndexOf('=') + 1);
            }

            return Properties.Settings.Default.UCServer;
        }


        /// <summary>
        /// Body of the engine thread. It creates the UC client, wires its events, starts it, then
        /// blocks until Stop. After that it stops UC, tears down xchg and ds, and clears the
        /// credential fields. The xchg and ds services are not created here; they are created later
        /// by config events.
        /// </summary>
        static void Main()
        {
            try
            {
                debugLog("Main engine", 2);

                // create uc object
                uc = new UCServerUsers();

                // if in debug mode, use the preferred uc server address
                var server = GetUCServerAddress();
                // A debug window overrides the command-line or settings address.
                if (debug != null)
                {
                    server = debug.UCServer;
                }

                // events
                uc.Log += debug_Log;
                // Handlers are attached before uc.Start so events raised while the client starts
                // reach them.
                uc.StateChanged += uc_StateChanged;
                uc.SystemPageCommand += uc_SystemPageCommand;
                uc.GotConfig += uc_GotConfig;
                uc.GotLicense += uc_GotLicense;
                uc.CurrentChanged += uc_CurrentChanged;
                uc.UserAdded += uc_UserAdded;
                uc.UserChanged += uc_UserChanged;
                uc.UserRemoved += uc_UserRemoved;

                // Packet queue events only feed the debug window's traffic view.
                uc.PacketDequeued += uc_PacketDequeued;
                uc.PacketEnqueued += uc_PacketEnqueued;
                uc.PacketSent += uc_PacketSent;

                // start engines
                uc.Start(server, debug != null && debug.IsManuallyConfigured);

                // wait for exit
                stop.WaitOne();

                // stop engines
                uc.Stop();

                // Teardown order: UC first, then the availability service and the directory
                // service. Each counter and license count is reset so a later run starts from
                // zero.
                if (xchg != null)
                {
                    debugLog("Stopping availability service", 2);
                    xchg.Stop();
                    xchg = null;
                    xchgLoaded = 0;
                    xchgLicenses = 0;
                }

                if (ds != null)
                {
                    debugLog("Stopping directory sync service", 2);
                    ds.Stop();
                    ds = null;
                    waitingForLicensesBeforeDirectoryDownload = 0;
                    adLicenses = 0;
                }

                // clear variables!
                var clear = string.Empty;
                // Connection credentials are blanked once the services are gone.
                ADContainer = clear;
                ADGroup = clear;
                ADUsername = clear;
                ADPassword = clear;
                ADDomain = clear;
                EwsUsername = clear;
                EwsUrlString = clear;
                EwsPassword = clear;
                ADAzure = false;

                debugLog("Main engine returning", 2);
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while doing main", ex);
            }
        }

        /// <summary>
        /// Mirrors a packet the UC client sent; the true flag tells the debug window it was sent
        /// rather than only queued.
        /// </summary>
        static void uc_PacketSent(object sender, PacketEventArgs e)
        {
            if (debug != null) debug.uc_Enqueue(e.Packet, true);
        }

        static void uc_PacketEnqueued(object sender, PacketEventArgs e)
        {
            if (debug != null) debug.uc_Enqueue(e.Packet, false);
        }

        static void uc_PacketDequeued(object sender, PacketEventArgs e)
        {
            if (debug != null) debug.uc_Dequeue(e.Packet);
        }

        /// <summary>
        /// Forwards UC connection state text to the debug window.
        /// </summary>
        static void uc_StateChanged(object sender, StringEventArgs e)
        {
            if (debug != null) debug.uc_StateChange(e.Str);
        }

        /// <summary>
        /// When UC deletes a user, their mailbox subscription is dropped using the packet's Email,
        /// which is empty if the field is missing. The debug window is then updated.
        /// </summary>
        static void uc_UserRemoved(object sender, PacketEventArgs e)
        {
            RemoveExchangeUser(e.Packet.get_Value("Email", "").ToString());
            if (debug != null) debug.uc_RemoveUser(e.Packet);
        }

        /// <summary>
        /// Reacts to a UC user change. The change needs valid args, a valid packet, a ShortName, a
        /// running ds and a matching directory user. The packet's ADSync value then sets the
        /// direction: "ToAD" writes UC values into the directory, and "FromAD" rebuilds the UC user
        /// from the directory and sends it back only if it differs. Any other value takes no sync
        /// action.
        /// </summary>
        static void uc_UserChanged(object sender, PacketEventArgs e)
        {
            try
            {
                if (e != null)
                {
                    if (e.Packet != null && e.Packet.Valid())
                    {
                        debugLog("uc_UserChanged: " + e.Packet.OuterXml, 2);

                        if (!string.IsNullOrEmpty(e.Packet.get_Value("ShortName", "").ToString()))
                        {
                            if (ds != null)
                            {
                                DirectoryUser user = ds[e.Packet.get_Value("ShortName", "").ToString()];
                                if (user != null)
                                {
                                    // Photo bytes are attached to the packet first, so a ToAD
                                    // update or the comparison can include the picture. A failure
                                    // here is logged and the sync continues without it.
                                    try
                                    {
                                        // get the photo bytes
                                        UCServerUsers.AddThumbnailBytesToUser(e.Packet);
                                    }
                                    catch (Exception ex)
                                    {
                                        debugLog("Couldn't get thumbnail photo bytes of user", 4, ex: ex);
                                    }

                                    // depending on the direction of our sync from UC (packet) to directory (user)
                                    var syncDirection = e.Packet.get_Value("ADSync", "").ToString();
                                    // The directory is written only when UpdateFromUCUser reports
                                    // that it changed something.
                                    if (syncDirection.Equals("ToAD", StringComparison.OrdinalIgnoreCase))
                                    {
                                        // sync from UC to AD
                                        if (user.UpdateFromUCUser(e.Packet))
                                        {
                                            ds.UpdateUserInDirectory(user);
                                        }
                                    }
                                    else if (syncDirection.Equals("FromAD", StringComparison.OrdinalIgnoreCase))
                                    {
                                        // sync from AD to UC
                                        dbPacket newUser = UCUserFromDirectoryUser(user, e.Packet);

                                        // compare the changed uc user with an update from the directory user with ucuser update 
                                        debugLog("Comparing changed UC user with the corresponding directory user");
                                        // A non-zero CompareUsers result means the
                                        // directory-derived packet differs from what UC holds, so
                                        // it is sent as a modification. Equal packets cause no
                                        // traffic, which keeps this handler from feeding its own
                                        // change back.
                                        if (UCServerUsers.CompareUsers(e.Packet, newUser, true) != 0)
                                        {
                                            // changes detected, send an update to uc
                                            uc.ModifyUser(newUser);
                                        }
                                    }
                                }
                                else
                                {
                                    debugLog("The changed UC user does not have a corresponding account in the directory, no syncing action to be taken", 3);
                                }
                            }
                            else
                            {
                                debugLog("Cannot process uc user change, directory integration is not loaded", 3);
                            }
                        }
                        else
                        {
                            debugLog("Cannot process uc user change, user has no shortname", 3);
                        }
                    }
                    else
                    {
                        debugLog("Cannot process uc user change, event packet is not valid", 3);
                    }
                }
                else
                {
                    debugLog("Cannot process uc user change, event args are null", 3);
                }

                if (debug != null) debug.uc_ModifyUser(e.Packet);
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while processing uc user change", ex);
            }
        }

        /// <summary>
        /// Handles a user newly added in UC. It rejects the user if ShortName is empty or Id is an
        /// empty GUID. For a user that is neither Deleted nor Disabled, it syncs with the directory
        /// when ds has done its first run, and subscribes the Email to Exchange when the Calendar
        /// flag is true.
        /// </summary>
        static void uc_UserAdded(object sender, PacketEventArgs e)
        {
            try
            {
                // we're a new user, UpdateUsers might also run in the next few moments...? we will all be ok since our access to the dictionary(?) is sync'ed...!
                debugLog("uc_UserAdded: " + e.Packet.OuterXml, 2);

                // not valid?? abort
                var shortname = e.Packet.get_Value("ShortName", "").ToString().ToUpperInvariant();
                // An Id that is not a GUID string, including the empty default, throws here. The
                // catch below logs it and the add is skipped.
                var id = new Guid(e.Packet.get_Value("Id", "").ToString());
                if (string.IsNullOrEmpty(shortname))
                {
                    debugLog("uc_UserAdded - Ignoring request, shortname is empty", 3);
                    return;
                }
                if (id == Guid.Empty)
                {
                    debugLog("uc_UserAdded - Ignoring request, id is empty", 3);
                    return;
                }

                // notify events
                if (debug != null) debug.uc_AddUser(e.Packet);

                // if not deleted or disabled, add user to exchange and to directory, if need to.
                if (!string.IsNullOrEmpty(shortname) && !IsTrue(e.Packet.get_Value("Deleted", null)) && !IsTrue(e.Packet.get_Value("Disabled", null)))
                {
                    // sync with ad?
                    if (ds != null && ds.DoneFirstRun)
                    {
                        try
                        {
                            // get the photo bytes
                            UCServerUsers.AddThumbnailBytesToUser(e.Packet);
                        }
                        catch (Exception ex)
                        {
                            debugLog("Couldn't get thumbnail photo bytes of user", 4, ex: ex);
                        }

                        // depending on the direction of our sync from UC (packet) to directory (user)
                        var syncDirection = e.Packet.get_Value("ADSync", "").ToString();
                        // FromAD users are compared with the directory copy and updated in UC;
                        // ToAD users push their values into the matching directory account.
                        if (syncDirection.Equals("FromAD", StringComparison.OrdinalIgnoreCase))
                        {
                            // from AD to UC
                            debugLog("Going to check if we need to update the new UC user with info from the directory user");
                            UpdateUCUser(e.Packet);
                        }
                        else if (syncDirection.Equals("ToAD", StringComparison.OrdinalIgnoreCase))
                        {
                            // from UC to AD
                            DirectoryUser user = ds[e.Packet.get_Value("ShortName", "").ToString()];
                            if (user != null)
                            {
                                if (user.UpdateFromUCUser(e.Packet))
                                {
                                    ds.UpdateUserInDirectory(user);
                                }
                            }
                            else
                            {
                                debugLog("The user just added to UC does not have a corresponding account in the directory, so no directory user will be updated", 3);
                            }
                        }
                        else
                        {
                            debugLog("The user just added to UC is not configured to sync with the directory");
                        }
                    }
                    else
                    {
                        debugLog("User added to UC but directory integration has not started, so no directory sync action will be taken", 3);
                    }

                    // do exchange?
                    if (IsTrue(e.Packet.get_Value("Calendar", "0")))
                    {
                        var userEmailAddress = e.Packet.get_Value("Email", "").ToString();
                        if (!string.IsNullOrEmpty(userEmailAddress))
                        {
                            if (xchg != null && xchgLoaded > 0)
                            {
                                if (!TryAddExchangeUser(userEmailAddress))
                                {
                                    debugLog("Could not subscribe to user's exchange availability", 3);
                                }
                            }
                            else
                            {
                                debugLog("Exchange user added to UC but Exchange integration has not started, so will not subscribe", 3);
                            }
                        }
                        else
                        {
                            debugLog("The user just added to UC is configured to use Exchange availability, but has no email address configured", 3);
                        }
                    }
                    else
                    {
                        debugLog("The user just added to UC is not configured to use Exchange availability");
                    }
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while processing add uc user", ex);
            }
        }

        /// <summary>
        /// Interprets loosely typed flag values. "1", "-1", "TRUE" and "YES" in any case are true.
        /// Anything else, including null, "0", "" and "no", is false.
        /// </summary>
        internal static bool IsTrue(object val)
        {
            if (val == null) return false;

            var str = val.ToString().ToUpperInvariant();

            if (str == "1" || str == "-1" || str == "TRUE" || str == "YES") return true;

            return false;
        }

        /// <summary>
        /// Reacts to UC reporting whether its data is current. Becoming current opens the sync gate
        /// and, if ds has done its first run, runs a full reconciliation. Losing currency closes
        /// the gate, so later syncs block until UC is current again.
        /// </summary>
        static void uc_CurrentChanged(object sender, CurrentChangedEventArgs e)
        {
            debugLog("uc_CurrentChanged: " + e.IsCurrent.ToString());

            // if we're current, let any waiting directory syncs continue...
            if (e.IsCurrent)
            {
                // The gate must be open before SyncUCUsers is called, since that method waits on
                // it. Here it passes at once, then closes the gate itself while it works.
                canSync.Set();

                // if we're current, sync now incase any changes that we don't know about were received while we weren't current..
                if (ds != null && ds.DoneFirstRun)
                {
                    debugLog("Syncing UC users because UC data is now Current");
                    SyncUCUsers();
                }
            }
            else
            {
                // else, stop users being syncd.
                canSync.Reset();
            }
        }

        /// <summary>
        /// Only logs.
        /// </summary>
        static void uc_GotUsers(object sender, EventArgs e)
        {
            debugLog("uc_GotUsers");
            // depending on the timing, we might just be restarting and the dir sync might have got users before we got uc users
        }

        /// <summary>
        /// Handles a license reply. The packet Id holds a prefix, a colon, then the license id; a
        /// "CHECKLICENSE:" prefix marks a preload check. For example "CHECKLICENSE:CAL" gives
        /// preload true and id "CAL". The count defaults to 999 when missing or unparseable, and
        /// becomes 0 when the result failed or the count is not positive. CAL ids update calendar
        /// licensing and may start xchg; DIR ids update directory licensing and may start a sync.
        /// </summary>
        static void uc_GotLicense(object sender, PacketEventArgs e)
        {
            try
            {
                var id = e.Packet.get_Value("Id", ":").ToString();
                // The Id default ":" makes a missing Id give an empty license id, which then falls
                // to the "Don't know" branch.
                var preload = id.StartsWith("CHECKLICENSE:", StringComparison.OrdinalIgnoreCase);
                id = id.Substring(id.IndexOf(':') + 1);
                int count = 999;
                var result = new dbResult(e.Packet.get_SubPacket("Packet", false));
                if (!int.TryParse(result.get_Value("Count", "999").ToString(), out count)) count = 999;

                if (result.Success && count > 0)
                {
                    debugLog(string.Format("Successfully retrieved '{0}' licenses x{1}", id, count));
                }
                else
                {
                    count = 0;
                    debugLog(string.Format("Failed to retrieve '{0}' license: {1}", id, result.OuterXml), 3);
                }

                // Calendar licenses: store the count, flag NOLICENSE when it is zero, and push it
                // into a running xchg.
                if (id.StartsWith("CAL", StringComparison.OrdinalIgnoreCase))
                {
                    xchgLicenses = count;

                    if (count == 0)
                    {
                        uc.SetState("CALENDAR", "NOLICENSE");
                    }

                    if (xchg != null) xchg.LicenseCount = count;

                    // An id longer than "CAL" plus one character carries a mailbox after the
                    // fourth character. For example "CAL:user1" subscribes "user1". If subscribing
                    // fails, one license is handed back by reporting LicenseCount minus one.
                    if (id.Length > 4)
                    {
                        if (!xchg.AddUser(id.Substring(4)))
                        {
                            debugLog("Cannot subscribe to user's exchange availability, release the license", 3);
                            uc.ConsumeCalendarLicenses(xchg.LicenseCount - 1);
                        }
                    }

                    // preload for all users??
                    if (preload)
                    {
                        var users = new List<string>(uc.GetAvailabilityUserEmailAddresses());
                        var start = xchg.Start(EwsUrlString, EwsUsername, EwsPassword, EwsClientAddress, users.ToArray());
                        xchgLoaded = start > 0 ? 1 : 0;
                        uc.ConsumeCalendarLicenses(start);
                    }
                }
                else if (id.StartsWith("DIR", StringComparison.OrdinalIgnoreCase))
                {
                    adLicenses = count;

                    if (count == 0)
                    {
                        uc.SetState("USERSYNC", "NOLICENSE");
                    }

                    if (ds != null)
                    {
                        ds.LicenseCount = count;
                        if (preload)
                        {
                            // A reply to a CheckLicensesBeforeDirectoryDownload request resumes
                            // the waiting download through DoSync. Any other preload reply starts
                            // a fresh sync.
                            if (waitingForLicensesBeforeDirectoryDownload > 0)
                            {
                                waitingForLicensesBeforeDirectoryDownload--;
                                ds.DoSync();
                            }
                            else
                            {
                                ds.StartSyncNow();
                            }
                        }
                    }
                }
                else
                {
                    debugLog("Don't know how to process this license: " + result.OuterXml, 3);
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while processing uc license check response", ex);
            }
        }

        /// <summary>
        /// Loads configuration when UC answers a config request. Normally the .config defaults are
        /// loaded first for the entity named by the packet Id, then ProcessConfig lets the UC
        /// values override them. With a manually configured debug window, config packets are built
        /// from its fields instead and fed through the same ProcessConfig path.
        /// </summary>
        static void uc_GotConfig(object sender, PacketEventArgs e)
        {
            if (e == null)
                debugLog("uc_GotConfig: Event is null");
            else if (e.Packet == null)
                debugLog("uc_GotConfig: Packet is null");
            else
                debugLog("uc_GotConfig: " + e.Packet.OuterXml);

            if (debug == null || !debug.IsManuallyConfigured)
            {
                debugLog("Getting default settings from .config, to be over-ridden by UCServer config");

                // Defaults are loaded only for the entity this reply is about, so a CALENDAR reply
                // does not reset directory settings, and a USERSYNC reply does not reset calendar
                // settings.
                if (e.Packet != null && e.Packet.Id.Equals("GetConfig:CALENDAR", StringComparison.OrdinalIgnoreCase))
                {
                    EwsPassword = Properties.Settings.Default.EWSPassword;
                    EwsUrlString = Properties.Settings.Default.EWSURL;
                    EwsUsername = Properties.Settings.Default.EWSUsername;
                    EnableAvailability = Properties.Settings.Default.EnableAvailability;
                }

                if (e.Packet != null && e.Packet.Id.Equals("GetConfig:USERSYNC", StringComparison.OrdinalIgnoreCase))
                {
                    ADAzure = Properties.Settings.Default.ADAzure;
                    ADContainer = Properties.Settings.Default.ADContainer;
                    ADDomain = Properties.Settings.Default.ADDomain;
                    ADGroup = Properties.Settings.Default.ADGroup;
                    ADNoUCDelete = Properties.Settings.Default.ADNoUCDelete;
                    ADPassword = Properties.Settings.Default.ADPassword;
                    ADPhotoPath = Properties.Settings.Default.ADPhotoPath;
                    ADSetTelFromUC = Properties.Settings.Default.ADSetTelFromUC;
                    ADSyncPhotos = Properties.Settings.Default.ADSyncPhotos;
                    ADUsername = Properties.Settings.Default.ADUsername;
                    EnableADSync = Properties.Settings.Default.EnableADSync;

                    // and log level
                    LogLevel = Properties.Settings.Default.LogLevel;
                }

                // process config packet
                ProcessConfig(e.Packet);
            }
            else
            {
                // manual configuration - get config values from debug window
                debugLog("Getting settings from manually configured debug window");
                
                // Each entity is wrapped in its own SUCCESS result and processed separately,
                // because ProcessConfig acts only on the first entity of a result.
                var getEnt = new dbPacket("Entities");
                
                var xchgEnt = new dbPacket("Entity");
                xchgEnt.set_Value("Id", null, "CALENDAR");
                xchgEnt.set_Value("EnableAvailability", null, debug.EwsEnabled ? "1" : "0");
                // Plain password keys are used here. The Load methods fall back to them when no
                // encrypted password field is present.
                xchgEnt.set_Value("EWSPassword", null, debug.EwsPassword);
                xchgEnt.set_Value("EWSURL", null, debug.EwsLocation);
                xchgEnt.set_Value("EWSUsername", null, debug.EwsUser);
                xchgEnt.set_Value("LogLevel", null, "1");
                getEnt.SubPackets.Add(xchgEnt);

                ProcessConfig(new dbResult("SUCCESS", getEnt).Packet);


                getEnt = new dbPacket("Entities");

                var dirEnt = new dbPacket("Entity");
                dirEnt.set_Value("Id", null, "USERSYNC");
                dirEnt.set_Value("ADAzure", null, debug.ADAzure ? "1" : "0");
                dirEnt.set_Value("ADContainer", null, debug.ADContainer);
                dirEnt.set_Value("ADDomain", null, debug.ADDomain);
                dirEnt.set_Value("EnableADSync", null, debug.ADEnabled ? "1" : "0");
                dirEnt.set_Value("ADGroup", null, debug.ADGroup);
                dirEnt.set_Value("ADNoUCDelete", null, debug.ADNoUCDelete ? "1" : "0");
                dirEnt.set_Value("ADPassword", null, debug.ADPassword);
                dirEnt.set_Value("ADPhotoPath", null, debug.ADPhotoPath);
                dirEnt.set_Value("ADSetTelFromUC", null, debug.ADSetTelFromUC ? "1" : "0");
                dirEnt.set_Value("ADSyncPhotos", null, debug.SyncPhotos ? "1" : "0");
                dirEnt.set_Value("ADUsername", null, debug.ADUser);
                dirEnt.set_Value("LogLevel", null, "1");
                getEnt.SubPackets.Add(dirEnt);

                ProcessConfig(new dbResult("SUCCESS", getEnt).Packet);
            }
        }

        /// <summary>
        /// Runs a command from the UC system page and puts any reply in e.Result. GETAPPOINTMENTS
        /// and REFRESHAVAILABILITY delegate to the public methods of the same name. REFRESHUSERS
        /// starts a directory sync and answers SUCCESS at once. SET applies new CALENDAR or
        /// USERSYNC settings from the packet's Values subpacket. Each reply echoes the RequestId as
        /// ResponseId, with a fixed default when none was sent.
        /// </summary>
        static void uc_SystemPageCommand(object sender, PacketEventArgs e)
        {
            debugLog("uc_SystemPageCommand: " + e.Packet.OuterXml);

            var command = e.Packet.get_Value("Command", "").ToString().ToUpperInvariant();
            var user = e.Packet.get_Value("User", "").ToString();

            switch (command)
            {
                case "GETAPPOINTMENTS":
                    debugLog(string.Format("Processing request to get list of appointments for '{0}'...", user));
                    e.Result = GetAppointments(user, e.Packet.get_Value("RequestId", "GetAppointments").ToString());
                    break;
                case "REFRESHAVAILABILITY":
                    debugLog(string.Format("Processing request to refresh availability for '{0}'...", user));
                    e.Result = RefreshAvailability(user, e.Packet.get_Value("RequestId", "RefreshAvailability").ToString());
                    break;
                case "REFRESHUSERS":
                    debugLog("Processing request to re-sync ADUsers...");
                    SyncUsers();

                    var refreshAvailablityResult = new dbPacket("Result");
                    refreshAvailablityResult.set_Value("ResponseId", null, e.Packet.get_Value("RequestId", "RefreshUsers"));

                    var result = new dbResult("SUCCESS", refreshAvailablityResult);
                    e.Result = result;
                    break;
                case "SET":
                    // An Id missing from a SET packet throws here, and the exception propagates to
                    // the caller, since this handler has no catch.
                    switch (e.Packet.get_Value("Id", null).ToString().ToUpperInvariant())
                    {
                        case "CALENDAR":
                            debugLog("Received new Exchange configuration", 2);
                            ProcessConfigAvailability(e.Packet.get_SubPacket("Values", false));
                            break;
                        case "USERSYNC":
                            debugLog("Received new AD configuration", 2);
                            ProcessConfigUserSync(e.Packet.get_SubPacket("Values", false));
                            break;
                        default:
                            debugLog(string.Format("Don't know how to process settings for {0}: {1}", e.Packet.get_Value("Id", null), e.Packet.OuterXml), 3);
                            break;
                    }
                    break;
                default:
                    debugLog(string.Format("Don't know how to process session command: {0}", e.Packet.OuterXml), 3);
                    break;
            }
        }

        /// <summary>
        /// Refreshes one UC user from its directory account, found by upper-cased ShortName. The
        /// rebuilt packet is sent only when CompareUsers returns a positive value. Nothing happens
        /// before ds's first run or when the directory has no such account.
        /// </summary>
        static void UpdateUCUser(dbPacket user)
        {
            try
            {
                debugLog("UpdateUCUser: " + user.OuterXml);

                if (ds == null || !ds.DoneFirstRun)
                {
                    debugLog("Can't update UCUser until directory integration is loaded", 3);
                    return;
                }

                // get the directory user for this uc user
                var shortname = user.get_Value("ShortName", "").ToString().ToUpperInvariant();
                var directoryUser = ds[shortname];

                // update the user properly
                if (directoryUser != null)
                {
                    dbPacket newUser = UCUserFromDirectoryUser(directoryUser, user);

                    // compare with the user pack from AD
                    debugLog("Comparing the updating UC user with the corresponding directory user");
                    var result = UCServerUsers.CompareUsers(user, newUser, true);
                    if (result > 0)
                    {
                        uc.ModifyUser(newUser);
                    }
                    else
                    {
                        debugLog("User does not need updating");
                    }
                }
                else
                {
                    debugLog("Do not (yet) have directory account for this UC user, so UC user will not be modified", 3);
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while syncing uc user", ex);
            }
        }

        /// <summary>
        /// Reverses EncryptAES. The first 32 Base64 characters hold the salt: 24 bytes encode to
        /// exactly 32 characters with no padding. The rest is the ciphertext. PBKDF2
        /// (Rfc2898DeriveBytes) over the password and salt gives the 16-byte AES-128 key, then the
        /// next 16 bytes as the IV. Empty input returns "", and any failure, such as bad Base64 or
        /// padding, is logged and also returns "".
        /// </summary>
        static string DecryptAES(string cipher64, string password)
        {
            debugLog("DecryptAES");
            try
            {
                if (string.IsNullOrEmpty(cipher64)) return string.Empty;

                using (RijndaelManaged aes = new RijndaelManaged())
                {
                    aes.Padding = PaddingMode.PKCS7;
                    aes.KeySize = 128;

                    // 32 char long pre-salt, so grab the 16 byte value in our cipher text.
                    var salt = Convert.FromBase64String(cipher64.Substring(0, 32));

                    // create the key from our password
                    Rfc2898DeriveBytes key = new Rfc2898DeriveBytes(password, salt);
                    // The key and IV must be taken in this order with the same sizes as
                    // EncryptAES, since each GetBytes call continues the derived stream.
                    aes.Key = key.GetBytes(16);
                    aes.IV = key.GetBytes(16);

                    // grab the rest of the string after the salt
                    var dataBytes = Convert.FromBase64String(cipher64.Substring(32));

                    // decrypt data
                    byte[] cipherBytes = null;
                    using (MemoryStream ms = new MemoryStream())
                    {
                        using (CryptoStream cs = new CryptoStream(ms, aes.CreateDecryptor(), CryptoStreamMode.Write))
                        {
                            cs.Write(dataBytes, 0, dataBytes.Length);
                            cs.FlushFinalBlock();
                            // The output stream is read only after FlushFinalBlock, which decrypts
                            // and removes the final PKCS7-padded block.
                            cipherBytes = ms.ToArray();
                        }
                    }

                    // Decrypted bytes are read as UTF-8, the encoding EncryptAES used.
                    return Encoding.UTF8.GetString(cipherBytes);
                }
            }
            catch (Exception ex)
            {
                debugLog("Exception while decrypting AES. Returning blank string", 4, ex: ex);
                return "";
            }
        }

        /// <summary>
        /// Produces the format DecryptAES reads: a random 24-byte salt in Base64 (32 characters)
        /// followed directly by the Base64 ciphertext. Key and IV are derived from the password and
        /// salt the same way. Empty text or any failure returns "".
        /// </summary>
        static string EncryptAES(string plainText, string password)
        {
            debugLog("EncryptAES");
            try
            {
                byte[] plainBytes = Encoding.UTF8.GetBytes(plainText);
                if (plainBytes.Length == 0) return "";

                using (RijndaelManaged aes = new RijndaelManaged())
                {
                    aes.Padding = PaddingMode.PKCS7;
                    aes.KeySize = 128;

                    // create key from our password
                    Rfc2898DeriveBytes key = new Rfc2898DeriveBytes(password, 24);

                    // The key and IV come from one derived stream, in the same order DecryptAES
                    // reads them.
                    aes.Key = key.GetBytes(16);
                    aes.IV = key.GetBytes(16);

                    // encrypt data
                    byte[] cipherBytes = null;
                    using (MemoryStream ms = new MemoryStream())
                    {
                        using (CryptoStream cs = new CryptoStream(ms, aes.CreateEncryptor(), CryptoStreamMode.Write))
                        {
                            cs.Write(plainBytes, 0, plainBytes.Length);
                            cs.FlushFinalBlock();
                            cipherBytes = ms.ToArray();
                        }
                    }

                    // return a base64 string, pre-pended with the salt 
                    return Convert.ToBase64String(key.Salt) + Convert.ToBase64String(cipherBytes);
                }
            }
            catch (Exception ex)
            {
                debugLog("Exception while encrypting AES. Returning blank string", 4, ex: ex);
                return "";
            }
        }

        /// <summary>
        /// Copies directory settings from a config packet into the static fields. A missing key
        /// keeps the current field value, except ADContainer and ADGroup, which become "". An
        /// encrypted password is decrypted with a fixed passphrase; without one, the plain
        /// ADPassword key is used, and then the previous value. Flags are true only for exactly
        /// "1". A null packet loads every field from .config instead.
        /// </summary>
        static void LoadConfigUserSync(dbPacket cfg)
        {
            try
            {
                debugLog("LoadConfigUserSync");

                // sync users?
                if (cfg != null)
                {
                    // The previous password is saved first, because the encrypted-password read
                    // overwrites the field before the fallback needs it.
                    var defaultAdPassword = ADPassword;
                    ADAzure = cfg.get_Value("ADAzure", ADAzure ? "1" : "0").ToString() == "1";
                    ADDomain = cfg.get_Value("ADDomain", ADDomain).ToString();
                    ADUsername = cfg.get_Value("ADUsername", ADUsername).ToString();
                    ADPassword = cfg.get_Value("ADEncryptedPassword", "").ToString();
                    ADContainer = cfg.get_Value("ADContainer", "").ToString();
                    ADGroup = cfg.get_Value("ADGroup", "").ToString();
                    if (string.IsNullOrEmpty(ADPassword))
                    {
                        ADPassword = cfg.get_Value("ADPassword", defaultAdPassword).ToString();
                    }
                    else
                    {
                        ADPassword = DecryptAES(ADPassword, "UCUSERS");
                    }
                    ADNoUCDelete = cfg.get_Value("ADNoUCDelete", ADNoUCDelete ? "1" : "0").ToString() == "1";
                    ADSetTelFromUC = cfg.get_Value("ADSetTelFromUC", ADSetTelFromUC ? "1" : "0").ToString() == "1";
                    EnableADSync = cfg.get_Value("EnableADSync", EnableADSync ? "1" : "0").ToString() == "1";

                    // and log level
                    LogLevel = Convert.ToInt32(cfg.get_Value("LogLevel", LogLevel).ToString());

                    // ad photo config
                    ADSyncPhotos = cfg.get_Value("ADSyncPhotos", ADSyncPhotos ? "1" : "0").ToString().Equals("1");
                    ADPhotoPath = cfg.get_Value("ADPhotoPath", ADPhotoPath).ToString();
                }
                else
                {
                    // load user sync from app.config
                    debugLog("Using .config file defaults for directory sync settings");
                    EnableADSync = Properties.Settings.Default.EnableADSync;
                    LogLevel = Properties.Settings.Default.LogLevel;
                    ADAzure = Properties.Settings.Default.ADAzure;
                    ADDomain = Properties.Settings.Default.ADDomain;
                    ADUsername = Properties.Settings.Default.ADUsername;
                    ADPassword = Properties.Settings.Default.ADPassword;
                    ADNoUCDelete = Properties.Settings.Default.ADNoUCDelete;
                    ADSetTelFromUC = Properties.Settings.Default.ADSetTelFromUC;
                    ADContainer = Properties.Settings.Default.ADContainer;
                    ADGroup = Properties.Settings.Default.ADGroup;
                    ADSyncPhotos = Properties.Settings.Default.ADSyncPhotos;
                    ADPhotoPath = Properties.Settings.Default.ADPhotoPath;
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while loading directory sync config", ex);
            }
        }

        /// <summary>
        /// Applies directory sync configuration. It snapshots the connection fields, loads the new
        /// ones, and stops ds when any of them changed or sync was disabled. It then builds and
        /// starts a new DirectorySync when none is running and sync is enabled. Changes only to
        /// ADNoUCDelete, ADSetTelFromUC or the photo settings do not restart a running service. The
        /// result is mirrored into the debug window.
        /// </summary>
        static void ProcessConfigUserSync(dbPacket cfg)
        {
            try
            {
                debugLog("ProcessConfigUserSync");

                // sync users?
                var oldDomain = ADDomain;
                var oldUser = ADUsername;
                var oldPass = ADPassword;
                var oldContainer = ADContainer;
                var oldGroup = ADGroup;
                var oldac = ADAzure;

                LoadConfigUserSync(cfg);

                // Only these six fields define the directory connection; any difference forces a
                // rebuild below.
                if (oldac != ADAzure || oldDomain != ADDomain || oldPass != ADPassword || oldUser != ADUsername || oldContainer != ADContainer || oldGroup != ADGroup)
                {
                    if (ds != null)
                    {
                        debugLog("Directory sync config has changed. Stopping directory sync service.", 2);
                        ds.Stop();
                        ds = null;
                        // A stopped service can no longer be waiting for a license reply, so the
                        // pending-download counter is cleared with it.
                        waitingForLicensesBeforeDirectoryDownload = 0;
                    }
                }
                else if (ds != null)
                {
                    if (EnableADSync)
                    {
                        debugLog("Directory sync config has not changed, no need to restart directory sync service.");
                    }
                    else
                    {
                        debugLog("Directory sync config has changed, directory sync service is no longer enabled.", 2);
                        ds.Stop();
                        ds = null;
                        waitingForLicensesBeforeDirectoryDownload = 0;
                    }
                }

                if (ds == null && EnableADSync)
                {
                    debugLog(string.Format("Directory sync config is: Azure = {4}, Domain = {0}, Container = {5}, Group = {6}, User = {1}, NoUCDelete = {2}, SetTelFromUC = {3}, SyncPhotos = {7}, PhotoPath = {8}",
                    ADDomain, ADUsername, ADNoUCDelete, ADSetTelFromUC, ADAzure, ADContainer, ADGroup, ADSyncPhotos, ADPhotoPath));

                    ds = new DirectorySync();
                    // The new service starts with the last directory license count UC granted.
                    ds.LicenseCount = adLicenses;

                    // register events
                    ds.Log += debug_Log;
                    ds.UserCreate += ad_UserCreate;
                    ds.UserDelete += ad_UserDelete;
                    ds.UserUpdate += ad_UserUpdate;
                    ds.GotUsers += ad_GotUsers;

                    // set the provider to be used...
                    IDirectoryProvider dirProvider;

                    // azure active directory - WAAD
                    if (ADAzure)
                        dirProvider = new WaadProvider(ADUsername, ADPassword, ADDomain, ADGroup);
                    else
                        dirProvider = new AddsProvider(ADDomain, ADUsername, ADPassword, ADContainer, ADGroup);

                    // get thumbs once, there are way more user updates than connected users, so we save a lot of traffic
                    if (uc != null)
                    {
                        // Thumbnails are requested before the directory service starts, so photo
                        // data is already held by the UC client when user updates begin.
                        uc.GetThumbnailsForUsers();
                    }

                    // and start
                    ds.Start(dirProvider);
                }

                if (debug != null)
                {
                    debug.ADAzure = ADAzure;
                    debug.ADContainer = ADContainer;
                    debug.ADDomain = ADDomain;
                    debug.ADEnabled = EnableADSync;
                    debug.ADGroup = ADGroup;
                    debug.ADNoUCDelete = ADNoUCDelete;
                    debug.ADPassword = ADPassword;
                    debug.ADPhotoPath = ADPhotoPath;
                    debug.ADSetTelFromUC = ADSetTelFromUC;
                    debug.ADUser = ADUsername;
                    debug.SyncPhotos = ADSyncPhotos;
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while processing directory sync config", ex);
            }
        }

        /// <summary>
        /// The counter is raised before the request goes out, so the reply handler knows this
        /// preload is a download waiting for licenses.
        /// </summary>
        public static void CheckLicensesBeforeDirectoryDownload()
        {
            waitingForLicensesBeforeDirectoryDownload++;
            uc.CheckDirectoryLicensesBeforeDownload();
        }

        /// <summary>
        /// Asks UC to approve one more calendar license than xchg currently holds before a new
        /// subscription.
        /// </summary>
        public static void CheckLicenseBeforeSubscribeToAvailability(string user)
        {
            uc.CheckCalendarLicensesBeforeSubscribe(user, xchg.LicenseCount + 1);
        }

        /// <summary>
        /// Copies Exchange settings from a config packet, keeping the current value for any missing
        /// key. An encrypted password is decrypted with a fixed passphrase; otherwise the plain
        /// EWSPassword key is used, then the previous value. EnableAvailability is true only for
        /// "1". A null packet loads from .config and clears EwsClientAddress.
        /// </summary>
        static void LoadConfigAvailability(dbPacket cfg)
        {
            try
            {
                debugLog("LoadConfigAvailability");

                // sync availability?
                if (cfg != null)
                {
                    // The previous password is saved before the encrypted-password read overwrites
                    // the field.
                    var defaultEwsPassword = EwsPassword;
                    EwsUrlString = cfg.get_Value("EWSURL", EwsUrlString).ToString();
                    EwsClientAddress = cfg.get_Value("EWSClientAddress", EwsClientAddress).ToString();
                    EwsUsername = cfg.get_Value("EWSUsername", EwsUsername).ToString();
                    EwsPassword = cfg.get_Value("EWSEncryptedPassword", "").ToString();
                    if (string.IsNullOrEmpty(EwsPassword))
                    {
                        EwsPassword = cfg.get_Value("EWSPassword", defaultEwsPassword).ToString();
                    }
                    else
                    {
                        EwsPassword = DecryptAES(EwsPassword, "UCUSERS");
                    }
                    EnableAvailability = cfg.get_Value("EnableAvailability", EnableAvailability ? "1" : "0").ToString() == "1";
                }
                else
                {
                    // load user availability from app.config
                    debugLog("Using .config file defaults for availability settings");
                    EwsUrlString = Properties.Settings.Default.EWSURL;
                    EwsUsername = Properties.Settings.Default.EWSUsername;
                    EwsPassword = Properties.Settings.Default.EWSPassword;
                    EwsClientAddress = string.Empty;
                    EnableAvailability = Properties.Settings.Default.EnableAvailability;
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while loading availability config", ex);
            }
        }

        // trys to find each setting, by the following order:
        // config from uc packet (packet, non null) -> use it; otherwise reset to default from app.config
        static void ProcessConfigAvailability(dbPacket cfg)
        {
            // Rebuilds the availability service when the URL, user, password or client address
            // changed, or stops it when it has been disabled. EnableAvailability is not part of
            // the change test; a disable with unchanged settings is handled in the else branch.
            try
            {
                debugLog("ProcessConfigAvailability");

                var oldUrl = EwsUrlString;
                var oldPass = EwsPassword;
                var oldUser = EwsUsername;
                var oldClientAddress = EwsClientAddress;

                LoadConfigAvailability(cfg);

                // restart const using new config
                if (oldUrl != EwsUrlString || oldUser != EwsUsername || oldPass != EwsPassword || oldClientAddress != EwsClientAddress)
                {
                    if (xchg != null)
                    {
                        debugLog("Config has changed. Stopping availability service.", 2);
                        xchg.Stop();
                        // xchgLoaded is cleared with the service, so callers stop using the old
                        // subscriptions at once.
                        xchgLoaded = 0;
                        xchg = null;
                    }
                }
                else
                {
                    // unchanged config but now being disabled...
                    if (xchg != null)
                    {
                        if (!EnableAvailability)
                        {
                            debugLog("Config has changed, availability service is no longer enabled.", 2);
                            xchg.Stop();
                            xchgLoaded = 0;
                            xchg = null;
                        }
                        else
                        {
                            debugLog("Config has not changed, no need to restart availability service.");
                        }
                    }
                }

                if (xchg == null && EnableAvailability)
                {
                    debugLog(string.Format("Availability config is: URL = {0}, User = {1}, Log = {2}", EwsUrlString, EwsUsername, LogLevel));

                    // start with config...
                    xchg = new XchgAvailability();
                    // The debug window is told about the new service before its events are
                    // attached.
                    if (debug != null) debug.availability_Loaded(xchg, new EventArgs());

                    // The new service starts with the last calendar license count UC granted.
                    xchg.LicenseCount = xchgLicenses;

                    // register events
                    xchg.Log += debug_Log;
                    xchg.AppointmentBeginEnd += xchg_AppointmentBeginEnd;
                    xchg.AppointmentEventsUpdate += xchg_AppointmentEventsUpdate;
                    xchg.AppointmentsUpdate += xchg_AppointmentsChange;
                    xchg.AppointmentsDelete += xchg_AppointmentsDelete;
                    xchg.OutOfOfficeChange += xchg_OutOfOfficeChange;

                    // This only requests a license check. The service is started later in
                    // uc_GotLicense, when the preload reply arrives, so xchgLoaded stays 0 until
                    // then.
                    uc.CheckCalendarLicensesBeforeStartup();
                }
                else
                {
                    debugLog("Availability is already not null or disabled");
                }

                if (debug != null)
                {
                    debug.EwsEnabled = EnableAvailability;
                    debug.EwsPassword = EwsPassword;
                    debug.EwsLocation = EwsUrlString;
                    debug.EwsUser = EwsUsername;
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while processing availability config", ex);
            }
        }

        /// <summary>
        /// Routes a config reply to the directory or calendar handler by the Id of its first
        /// entity. The reply may be an "Entities" packet itself or a wrapper with a "Packet"
        /// subpacket. On failure, or when no valid entity comes back, the entity named in the
        /// request id gets the .config defaults by passing null.
        /// </summary>
        static void ProcessConfig(dbPacket cfg)
        {
            try
            {
                debugLog("ProcessConfig: " + (cfg == null ? "null" : cfg.OuterXml));

                // packet should always be not null
                if (cfg != null)
                {
                    // could be a getentities result or the actual entity packet (the event was faulty)
                    dbResult result = null;
                    if (cfg.Name == "Entities")
                        result = new dbResult(cfg);
                    else
                        result = new dbResult(cfg.get_SubPacket("Packet", false));

                    // continue?
                    if (result.Success)
                    {
                        // we expect a packet containing Settings etc
                        cfg = result.FirstEntity;
                        // Ids other than USERSYNC and CALENDAR are ignored.
                        if (cfg.Valid())
                        {
                            var id = cfg.get_Value("Id", "").ToString();

                            switch (id.ToUpperInvariant())
                            {
                                case "USERSYNC":
                                    ProcessConfigUserSync(cfg);
                                    break;
                                case "CALENDAR":
                                    ProcessConfigAvailability(cfg);
                                    break;
                            }
                        }
                    }

                    // error or no packet?
                    if (!result.Success || !cfg.Valid())
                    {
                        debugLog("Could not " + result.RequestId + " from UC Server... Using defaults from .config file");
                        // The request id is expected to start with a 10-character prefix. For
                        // example "GetConfig:USERSYNC" gives "USERSYNC" and loads the directory
                        // defaults.
                        switch (result.RequestId.Substring(10).ToUpperInvariant())
                        {
                            case "USERSYNC":
                                ProcessConfigUserSync(null);
                                break;
                            case "CALENDAR":
                                ProcessConfigAvailability(null);
                                break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while processing config", ex);
            }
        }

        /// <summary>
        /// Handles the end of a directory download. It reports the number of downloaded users to UC
        /// as consumed directory licenses, then reconciles every UC user, because the download does
        /// not say which users changed.
        /// </summary>
        static void ad_GotUsers(object sender, GotUsersEventArgs e)
        {
            try
            {
                debugLog("usersync_GotUsers: " + e.Users.Length, 1, null, LogCategories.Engine, null);

                if (debug != null) debug.usersync_GotUsers(sender, e);

                // better fix the license count
                debugLog("Correcting license count because just finished downloading directory users");
                uc.ConsumeDirectoryLicenses(e.Users.Length);

                // don't know which users changed, so just check them all.
                debugLog("Syncing UC users because just finished downloading directory users");
                SyncUCUsers();
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while processing got users", ex);
            }
        }


        /// <summary>
        /// Applies one directory change to UC while holding the sync gate. Only CREATE and UPDATE
        /// do anything. The UC user is found by UPN, then by SamAccountName. With no match, a new
        /// UC user is created; otherwise the UC user's ADSync direction decides which side is
        /// updated. The early return comes before the gate is taken, so it leaves canSync
        /// untouched. Exceptions after the gate is taken are caught, so the gate is always
        /// reopened.
        /// </summary>
        static void SyncUCUsers(string change, DirectoryUser user)
        {
            debugLog("SyncUCUsers(change): " + change);

            // exception is logged to file already
            try
            {
                if (ds == null || uc == null) return;

                debugLog("SyncUCUsers(change) is waiting to start syncing", 0);

                // if we are supposed to wait for UC users to load before syncing...
                canSync.WaitOne();
                // Resetting right after the wait closes the gate, so a full SyncUCUsers or another
                // change waits until this one finishes.
                canSync.Reset();

                debugLog("SyncUCUsers(change) is ready to sync", 0);

                // action the change
                switch (change.ToUpperInvariant())
                {
                    case "CREATE":
                    case "UPDATE":
                        // find the corresponding uc user in our ucuser list, using UPN or AD-Key
                        dbPacket ucUser = uc[user.UserPrincipalName];
                        // The AD-key fallback finds UC users whose lookup key is the account name
                        // rather than the UPN.
                        if (ucUser == null)
                            ucUser = uc[user.SamAccountName];

                        // don't have this UC user yet? -- it's a new AD user
                        // whether create or update is the param sent, if we don't have the UCUser, then CREATE
                        if (ucUser == null)
                        {
                            debugLog("User needs creating in UC");
                            // create (broadcast) a uc user from this guys details
                            uc.CreateUser(UCUserFromDirectoryUser(user, null));
                        }
                        else
                        {
                            // decide which way we're syncing and do that, then turn the AdUser into the existing UCUser
                            var syncDirection = ucUser.get_Value("ADSync", "").ToString();
                            if (syncDirection.Equals("FromAD", StringComparison.OrdinalIgnoreCase))
                            {
                                // sync from AD user to UC user 
                                var newUser = UCUserFromDirectoryUser(user, ucUser);

                                // compare the updating uc user with an update from the directory user with ucuser update 
                                debugLog("Comparing UC user with this changed directory user");
                                // A non-zero comparison means the directory-derived packet
                                // differs, so UC is sent the modification.
                                var result = UCServerUsers.CompareUsers(newUser, ucUser, true);
                                if (result != 0)
                                {
                                    debugLog("User needs updating in UC");
                                    // changes detected, send an update to uc
                                    uc.ModifyUser(newUser);
                                }
                            }
                            else if (syncDirection.Equals("ToAD", StringComparison.OrdinalIgnoreCase))
                            {
                                // update the AD user, sync from UC user to AD user
                                if (user.UpdateFromUCUser(ucUser))
                                {
                                    ds.UpdateUserInDirectory(user);
                                    debugLog("User needs updating in directory");
                                }
                            }
                        }
                        break;
                }
            }
            catch (Exception ex)
            {
                debugLog("Exception while syncing UCUser", 4, ex: ex);
            }

            debugLog("SyncUCUsers(change) is allowing UCUser sync", 2);

            // allow other changes to now sync
            canSync.Set();
        }

        /// <summary>
        /// Reconciles all directory users with all UC users while holding the sync gate. Users are
        /// matched by SamAccountName against ShortName. Matched users are updated in the direction
        /// their ADSync value sets, and unmatched directory users are queued for creation. UC users
        /// left unmatched are deleted if they sync FromAD and are not Disabled. Each loop checks
        /// the stop event; returning there skips the final canSync.Set, which happens only once
        /// Stop has been signalled.
        /// </summary>
        static void SyncUCUsers()
        {
            debugLog("SyncUCUsers");

            try
            {
                if (ds == null || uc == null) return;

                debugLog("SyncUCUsers is waiting to start syncing", 0);

                // if we are supposed to wait for UC users to load before syncing...
                canSync.WaitOne();
                canSync.Reset();

                debugLog("SyncUCUsers is ready to sync", 0);

                // events for the ones we want to create and update
                var createUsers = new List<dbPacket>();
                var updateUsers = new List<dbPacket>();

                // we are going to copy our uc users to a new list, because this will allow modification to both lists
                List<dbPacket> ucUsers = new List<dbPacket>();
                // The UC user list is copied under its lock, so the long work below does not hold
                // it and the copy can be changed freely.
                lock (uc)
                {
                    dbPacket[] ucUserArray = new dbPacket[uc.Count];
                    uc.Copy(ref ucUserArray);
                    ucUsers.AddRange(ucUserArray);
                }

                // so to make a list of users to delete that are no longer in AD, we get the AD User list and if we find the user as we work on the UCUsers list-copy, we remove it from that list instead of copying!
                // see http://stackoverflow.com/questions/5964757/synchronized-removal-of-arraylist-items-with-for-loop-vs-iterator/5965011#5965011
                var directoryUsers = new List<DirectoryUser>();
                try
                {
                    debugLog("SyncUCUsers is acquiring lock on user list", 0);
                    // Directory users are copied while holding the directory service's monitor,
                    // which keeps its dictionary steady during the copy.
                    Monitor.Enter(ds);
                    debugLog("SyncUCUsers acquired lock on user list", 0);
                    directoryUsers = new List<DirectoryUser>(ds.directoryUserByGuid.Values);
                }
                finally
                {
                    Monitor.Exit(ds);
                    debugLog("SyncUCUsers released lock on user list", 0);
                }

                foreach (DirectoryUser user in directoryUsers)
                {
                    if (stop.WaitOne(0, false)) return;

                    debugLog(string.Format("Processing directory user: {0} ('{1}')", user.SamAccountName, user.UserPrincipalName));

                    // find the uc user in the ucusers list
                    var i = ucUsers.FindIndex(ucu => user.SamAccountName.Equals(ucu.get_Value("ShortName", "").ToString(), StringComparison.OrdinalIgnoreCase));

                    // check for sync to UC action 
                    if (i != -1)
                    {
                        // Matched UC users are removed from the copy. Whatever remains after this
                        // loop has no directory account.
                        dbPacket currentUser = ucUsers[i].Clone(string.Empty);

                        // remove the UC user from our list to modify
                        ucUsers.RemoveAt(i);

                        // compare...
                        var syncDirection = currentUser.get_Value("ADSync", "").ToString();
                        if (syncDirection.Equals("FromAD", StringComparison.OrdinalIgnoreCase))
                        {
                            // sync ad users to uc users
                            var updatedUser = UCUserFromDirectoryUser(user, currentUser);

                            // compare the found uc user with an update from the directory user with uc user-update
                            debugLog("SyncUCUsers will check if the found UC user needs updating with the current directory user values");
                            if (UCServerUsers.CompareUsers(currentUser, updatedUser, true) != 0)
                            {
                                debugLog("User needs updating in UC");
                                updateUsers.Add(updatedUser);
                            }
                        }
                        else if (syncDirection.Equals("ToAD", StringComparison.OrdinalIgnoreCase))
                        {
                            // sync uc users to ad users
                            debugLog("SyncUCUsers will check if the current directory user needs updating with the found UC user values");
                            if (user.UpdateFromUCUser(currentUser))
                            {
                                debugLog("User needs updating in directory");
                                // changes, so update ad
                                ds.UpdateUserInDirectory(user);
                            }
                        }
                    }
                    else
                    {
                        // create
                        debugLog("User needs creating in UC");
                        dbPacket createUser = UCUserFromDirectoryUser(user, null);
                        createUsers.Add(createUser);
                    }
                }

                // so at this point, any ldapuser that still exists in our uc list was not found on the ad list so needs to be removed from the uc server (if they were not already disabled from the uc server)
                foreach (var ucUser in ucUsers)
                {
                    if (stop.WaitOne(0, false)) return;

                    // don't delete users who have been disabled from the UC Admin...
                    if (!(ucUser.get_Value("ADSync", string.Empty).ToString().Equals("FromAD", StringComparison.OrdinalIgnoreCase)
                        && !IsTrue(ucUser.get_Value("Disabled", null))))
                        continue;

                    // will send delete event
                    uc.DeleteUser(ucUser);
                }

                // Deletions are sent first, then modifications, then creations.
                foreach (var userPack in updateUsers)
                {
                    if (stop.WaitOne(0, false)) return;

                    uc.ModifyUser(userPack);
                }

                foreach (var userPack in createUsers)
                {
                    if (stop.WaitOne(0, false)) return;

                    uc.CreateUser(userPack);
                }
            }
            catch (Exception ex)
            {
                debugLog("Exception while syncing UCUsers", 4, ex: ex);
            }

            debugLog("SyncUCUsers is returning. Allowing UCUser sync", 2);

            // allow other syncs to now sync
            canSync.Set();
        }

        // returns an UC user packet from a directory user user packet, used when adding to the server
        static dbPacket UCUserFromDirectoryUser(DirectoryUser directoryUser, dbPacket oldUser)
        {
            // Builds a UC user packet from a directory account. The phone fields are mapped
            // across; IPPhone feeds both SoftDevice and SecondDevice. ADKey is the directory Id.
            // When an existing UC user is given, its Id is kept and the packet is merged with it.
            // A new user defaults to Calendar "1" and ADSync "FromAD". Any exception returns an
            // empty packet.
            try
            {
                debugLog(string.Format("Building UCUser from directory user: {0}", directoryUser.GetDebugString()), 0);

                var user = new dbPacket();
                user.set_Value("ShortName", true, directoryUser.Logon);
                user.set_Value("Upn", true, directoryUser.UserPrincipalName);
                user.set_Value("Email", true, directoryUser.EmailAddress);
                user.set_Value("DeskDevice", true, directoryUser.VoiceTelephoneNumber);
                user.set_Value("DDI", true, directoryUser.OtherTelephone);
                user.set_Value("SoftDevice", true, directoryUser.IPPhone);
                user.set_Value("SecondDevice", true, directoryUser.IPPhone);
                user.set_Value("Home", true, directoryUser.OtherIPPhone);
                user.set_Value("MobileDevice", true, directoryUser.Mobile);
                user.set_Value("Mobile", true, directoryUser.OtherMobile);
                user.set_Value("Name", true, directoryUser.DisplayName);
                user.set_Value("ADKey", true, directoryUser.Id.Value.ToString());
                // ClassType is always "UA"; the existing comment links it to the UCServer raising
                // its UserAdd event.
                user.set_Value("ClassType", null, "UA"); // api docs specify this is always UA, must be fore UserAdd (AdditionalProperties etc) event to be raised on UCServer.

                user.set_Value("Department", true, directoryUser.Department);

                // only if we have it as children - create or update
                if (oldUser != null && oldUser.get_Value("Id", null) != null)
                {
                    // Carrying the UC Id makes the packet address the existing UC record instead
                    // of describing a new one.
                    user.set_Value("Id", null, oldUser.get_Value("Id", null));
                }

                // binary thumbnail picture
                if (directoryUser.ThumbnailPhotoBytes != null)
                {
                    user.set_Value("PhotoBytes", null, Convert.ToBase64String(directoryUser.ThumbnailPhotoBytes));
                    // The photo is sent inline as Base64, with a new random .jpg file name on
                    // every build.
                    user.set_Value("Photo", null, Guid.NewGuid().ToString() + ".jpg");
                }
                else // if no photo hash set to empty
                {
                    // Empty photo fields clear any picture UC held for a user whose directory
                    // account has none.
                    user.set_Value("PhotoBytes", true, string.Empty);
                    user.set_Value("Photo", true, string.Empty);
                }

                // update the config params? only if we have a packet to merge/update from...
                if (oldUser != null)
                {
                    user.Merge(oldUser, true);
                }
                else // new user... use defaults..
                {
                    // set all the ad-uc sync params..
                    user.set_Value("Calendar", null, "1");
                    user.set_Value("ADSync", null, "FromAD");
                }


                debugLog("Built UCUser: " + user.OuterXml, 0);

                return user;
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while creating ucuser from directory user, returning empty ucuser", ex);
                return new dbPacket();
            }
        }

        // sync uc user availability on all (its) 'appliances'
        static void SyncUCAvailability(string adusername)
        {
            // Recomputes one mailbox's state with GetUserState and sends it to UC. It is called
            // from every Exchange event that can change availability.
            try
            {
                debugLog("SyncUCAvailability: " + adusername);

                var settings = GetUserState(adusername);
                uc.UpdateAvailability(adusername, settings);
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while syncing uc availability", ex);
            }
        }

        // fetch details of appointments for the request user
        public static dbResult GetAppointments(string user, string reqid)
        {
            // Returns a user's appointments as a SUCCESS result. Failures are NOTAVAILABLE when
            // xchg is not loaded, INVALIDUSER when no email can be resolved, and UNDERLYING with
            // the exception message. The user may be given as an email or as a UC user GUID.
            try
            {
                debugLog("GetAppointments");

                dbResult result = null;

                if (xchg == null || xchgLoaded == 0)
                {
                    debugLog("Availability is not enabled/loaded, returning failure", 3);
                    result = new dbResult("FAILURE", "NOTAVAILABLE", "Availability is unavailable");
                }
                else
                {
                    user = UserEmailAddressFromID(user);
                    if (string.IsNullOrEmpty(user))
                    {
                        debugLog("Unknown email address " + user + ", returning failure", 3);
                        result = new dbResult("FAILURE", "INVALIDUSER", "Do not know user's email address");
                    }
                    else
                    {
                        debugLog("Will return appointments for " + user + " user");
                        // they have xml stuff etc, us we create an dbpacket
                        var appointments = xchg.GetAppointments(user);
                        // The request id is echoed as ResponseId so the caller can match the
                        // reply.
                        appointments.set_Value("ResponseId", null, reqid);
                        result = new dbResult("SUCCESS", appointments);
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while getting appointments, returning failure", ex);
                return new dbResult("FAILURE", "UNDERLYING", ex.Message);
            }
        }

        // Helper for our public functions, to return the requested user as an email address
        static string UserEmailAddressFromID(string idOrEmail)
        {
            // Turns a UC user id into an email address. Empty input and anything containing '@'
            // are returned as they are. Otherwise the text must parse as a GUID: an unknown GUID
            // returns the input unchanged, and a non-GUID throws and returns "". For example,
            // "someone@host" is returned directly.
            try
            {
                debugLog("UserEmailAddressFromID:" + idOrEmail);

                // simply return empty strings and those that already have an '@' in
                if (string.IsNullOrEmpty(idOrEmail) || idOrEmail.Contains('@'))
                {
                    return idOrEmail;
                }

                dbPacket user = null;

                // account for exceptions converting the guid
                var uid = new Guid(idOrEmail);

                // otherwise, search for this guid..
                lock (uc)
                {
                    // The user is cloned while holding the lock, so the email is read from a copy
                    // that later UC updates cannot change.
                    user = uc[uid];
                    if (user != null) user = user.Clone(string.Empty);
                }

                if (user != null)
                {
                    var email = user.get_Value("Email", "").ToString();
                    debugLog("Found email address " + email + " of user " + idOrEmail);
                    return email;
                }

                debugLog("Couldn't find email address of user with id of " + idOrEmail, 3);
                return idOrEmail;
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while getting email address from id, returning empty string", ex);
                return string.Empty;
            }
        }

        // fetch availability of the requested user
        public static dbResult RefreshAvailability(string user, string reqid)
        {
            // Asks xchg to re-read one user's availability and answers SUCCESS with the request id
            // echoed. It fails with NOTAVAILABLE when the service is not loaded, and UNDERLYING on
            // an exception. A GUID that cannot be resolved is passed on unchanged.
            try
            {
                debugLog("RefreshAvailability");

                if (xchg == null || xchgLoaded == 0)
                {
                    debugLog("Availability is not enabled/loaded, returning failure", 3);
                    return new dbResult("FAILURE", "NOTAVAILABLE", "Availability is not available");
                }

                user = UserEmailAddressFromID(user);

                debugLog("Will refresh availability for " + user);

                xchg.RefreshAvailability(user);

                var refreshAvailablityResult = new dbPacket("Result");
                refreshAvailablityResult.set_Value("ResponseId", null, reqid);

                return new dbResult("SUCCESS", refreshAvailablityResult);
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while refreshing availability, returning failure", ex);
                return new dbResult("FAILURE", "UNDERLYING", ex.Message);
            }
        }

        // used for unification of code
        static void debugLog(string msg, int level = 1, object sender = null, LogCategories category = LogCategories.Engine, Exception ex = null, bool toFile = true)
        {
            // Writes to log4net by level and copies the message to the debug window. Masking with
            // 127 drops the 128 "send to server" bit before the level is mapped: 0 Debug, 1 Info,
            // 2 Warn, 3 Error, 4 Fatal. A level outside 0–4 reaches only the debug window.
            // Exceptions are swallowed so logging can never break a caller.
            try
            {
                var str = msg;

                // log to file
                if (toFile)
                {
                    switch (level & 127)
                    {
                        case 0:
                            log.Debug(str);
                            break;
                        case 1:
                            log.Info(str);
                            break;
                        case 2:
                            log.Warn(str);
                            break;
                        case 3:
                            log.Error(str, ex);
                            break;
                        case 4:
                            log.Fatal(str, ex);
                            break;
                    }
                }

                if (debug != null) debug.availability_Log(sender, new LogEventArgs(msg, level, category));
            }
            catch
            {
                // silence exceptions
            }
        }

        /// <summary>
        /// Only logs and mirrors the directory update; no UC change is made here.
        /// </summary>
        static void ad_UserUpdate(object sender, UserChangeEventArgs e)
        {
            try
            {
                debugLog(String.Format("ad_UserUpdate: {0}", e.User.GetDebugString()), 2);

                // log event
                if (debug != null) debug.usersync_UserUpdate(sender, e);
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling user update", ex);
            }
        }

        /// <summary>
        /// Only logs and mirrors the directory delete; UC users are removed by the reconciliation
        /// in SyncUCUsers.
        /// </summary>
        static void ad_UserDelete(object sender, UserDeleteEventArgs e)
        {
            try
            {
                debugLog(string.Format("ad_UserDelete: {0}", e.Id), 2);

                // log event
                if (debug != null) debug.usersync_UserDelete(sender, e);
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling user delete", ex);
            }
        }

        /// <summary>
        /// Only logs and mirrors the directory create; UC users are created by SyncUCUsers.
        /// </summary>
        static void ad_UserCreate(object sender, UserChangeEventArgs e)
        {
            try
            {
                debugLog(string.Format("ad_UserCreate: {0}", e.User.GetDebugString()), 2);

                // log event
                if (debug != null) debug.usersync_UserCreate(sender, e);
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling user create", ex);
            }
        }

        /// <summary>
        /// When an appointment starts or ends, the user's UC availability is recomputed, unless the
        /// event was marked Ignore by ForgetActiveAppointments.
        /// </summary>
        static void xchg_AppointmentBeginEnd(object sender, AppointmentBeginEndEventArgs e)
        {
            try
            {
                debugLog(string.Format("xchg_AppointmentBeginEnd: {0}", e.AppointmentEvent.GetDebugString()), 2);

                // log event
                if (debug != null) debug.availability_AppointmentBeginEnd(sender, e);
                if (!e.AppointmentEvent.Ignore)
                {
                    SyncUCAvailability(e.AppointmentEvent.User);
                }
                else
                {
                    debugLog("Ignoring appointment begin/end");
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling appointment begin/end", ex);
            }
        }

        /// <summary>
        /// Shared Log handler for uc, ds and xchg. Every message goes to the file and the debug
        /// window. Bit 128 in the level also sends Exchange and AD category messages to the UC
        /// server. For example, level 131 is written as Error and forwarded.
        /// </summary>
        static void debug_Log(object sender, LogEventArgs e)
        {
            try
            {
                // show/log debug log events based on levels
                debugLog(e.Message, e.Level, sender, e.Category, toFile: true);

                bool shouldLogToServer = (e.Level & 128) == 128;
                if (uc != null && shouldLogToServer && (e.Category == LogCategories.Exchange || e.Category == LogCategories.AD))
                {
                    // send the exchange and ad log events to the server...
                    uc.LogMessage(e.Category, e.Message);
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling log event", ex);
            }
        }

        /// <summary>
        /// Collects the distinct users in a batch of changed events and recomputes each one once
        /// after the loop. A user with many changed events is synced a single time. The duplicate
        /// check is case-sensitive.
        /// </summary>
        static void xchg_AppointmentEventsUpdate(object sender, AppointmentEventsUpdateEventArgs e)
        {
            try
            {
                // log event
                debugLog(string.Format("xchg_AppointmentEventsUpdate - {0}: {1} events", e.ChangeType, e.ApptEvents.Length), 2);
                if (debug != null) debug.availability_AppointmentEventsUpdate(sender, e);

                // get the users this set of stops and starts is for
                var updatedUsers = new List<string>();

                // just update the events
                foreach (AppointmentEvent apptEvent in e.ApptEvents)
                {
                    debugLog("AppointmentEvent updated: " + apptEvent.GetDebugString(), 2);

                    // update uc user state
                    if (!updatedUsers.Contains(apptEvent.User))
                    {
                        debugLog("Will sync user: " + apptEvent.User);
                        updatedUsers.Add(apptEvent.User);
                    }
                }

                // update after
                foreach (string userEmailAddress in updatedUsers)
                {
                    SyncUCAvailability(userEmailAddress);
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling appointment events update", ex);
            }
        }

        /// <summary>
        /// Only logs and mirrors changed appointments; availability follows from appointment event
        /// updates.
        /// </summary>
        static void xchg_AppointmentsChange(object sender, AppointmentsUpdateEventArgs e)
        {
            try
            {
                // log event
                debugLog(string.Format("xchg_AppointmentsChange {0}: User:{1}, x{2}", e.ChangeType, e.User, e.Appointments.Length), 2);
                if (debug != null) debug.availability_AppointmentsChange(sender, e);
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling appointments change", ex);
            }
        }

        static void xchg_AppointmentsDelete(object sender, AppointmentsDeleteEventArgs e)
        {
            try
            {
                debugLog(string.Format("xchg_AppointmentsDelete: User = {1} x{0}", e.DeletedIds.Length, e.User), 2);
                if (debug != null) debug.availability_AppointmentsDelete(sender, e);
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling appointments delete", ex);
            }
        }

        /// <summary>
        /// A change in out-of-office settings can change the fallback state, so the user is
        /// recomputed.
        /// </summary>
        static void xchg_OutOfOfficeChange(object sender, OutOfOfficeChangeEventArgs e)
        {
            try
            {
                debugLog(string.Format("xchg_OutOfOfficeChange: User = {0}, State = {1}", e.User, e.Settings.State), 2);
                if (debug != null) debug.availability_OutOfOfficeChange(sender, e);

                SyncUCAvailability(e.User);
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling oof change", ex);
            }
        }

        /// <summary>
        /// Compares byte arrays element by element. Two nulls are equal, one null is not, and
        /// different lengths are not. It returns at the first difference.
        /// </summary>
        internal static bool AreBytesEqual(byte[] array1, byte[] array2)
        {
            if (array1 == null && array2 == null) return true;
            if (array1 == null || array2 == null) return false;
            if (array1.Length != array2.Length) return false;

            // timings
            var sw = System.Diagnostics.Stopwatch.StartNew();

            for (var i = 0; i < array1.Length; i++)
            {
                if (array1[i] != array2[i]) return false;
            }

            // timings
            sw.Stop();
            // A comparison slower than 250 ms is logged at level 3 + 128. debugLog writes it as
            // Error, and the 128 bit travels with it to the debug window.
            if (sw.ElapsedMilliseconds > 250)
                debugLog(string.Format("Comparing {0} length byte arrays took {1} ms!", array1.Length, sw.ElapsedMilliseconds), 3 + 128);

            return true;
        }

        /// <summary>
        /// Keeps only digits, '*', '#' and '+', in their original order. For example "+1 (555) 0100
        /// x*2" becomes "+15550100*2". A null input throws at the foreach.
        /// </summary>
        internal static string CleanTel(string dirtyTel)
        {
            // filter supplied tel to keep only numbers and permitted chars **, or #, and + (internation prefix)
            var tel = string.Empty;

            foreach (char i in dirtyTel)
            {
                if (i >= '0' && i <= '9')
                {
                    tel += i.ToString();
                }
                else if (i == '*' || i == '#' || i == '+')
                {
                    tel += i.ToString();
                }
            }

            return tel;
        }
    }
}
