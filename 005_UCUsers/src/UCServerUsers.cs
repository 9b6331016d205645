/*
 * Keeps an in-memory list of user records that mirrors a server session, and turns the session's
 * asynchronous callbacks into events for the rest of the app. Start opens the session and a
 * background thread. The three session callbacks wrap each incoming packet and enqueue it under a
 * Monitor lock on queueUCEvents. ServiceUCEvents dequeues packets one at a time and routes each
 * through ProcessUC, by category, by request-id prefix or by monitor event name. Outgoing commands
 * go through SendToUCServer; the create, update, disable and availability commands raise
 * PendingChanges, and their replies lower it again. IsCurrent and CurrentChanged report when no
 * tracked reply is still outstanding.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Linq;
using log4net;
using System.DirectoryServices;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Reflection;
using UCUsers.Properties;

namespace UCUsers
{
    // Encapsulates calls and returns to the UC Server for users in this app's main users class.
    internal class UCServerUsers : IDisposable
    {
        /// <summary>
        /// Static log4net logger used only for caught exceptions, each written at Fatal level.
        /// Ordinary progress messages go out through the Log event instead, so they reach whichever
        /// subscriber is attached rather than log4net.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(UCServerUsers));
        /// <summary>
        /// Cached user packets, looked up by Id string or by ShortName, with short names compared
        /// case-insensitively. Add appends without checking for an existing entry, so the get-users
        /// handler calls Contains first. No lock guards this list.
        /// </summary>
        private List<UCClient.dbPacket> users = new List<UCClient.dbPacket>();

        /// <summary>
        /// Created in Start and set to null again by Stop or Dispose. SendToUCServer checks it for
        /// null, but the license request methods call it directly, so they need a session that
        /// Start has opened.
        /// </summary>
        private UCClient.Session sessUC;
        /// <summary>
        /// Shared by the session callback threads, which enqueue, and ServiceUCEvents, which
        /// dequeues. The queue object itself is the Monitor lock and the wait/pulse target, so
        /// every access has to sit inside Monitor.Enter/Exit on it.
        /// </summary>
        private Queue<UCClient.dbPacket> queueUCEvents;
        private string ucserver;
        /// <summary>
        /// Signalled by Stop. ServiceUCEvents polls it with a zero timeout on each pass and after
        /// each wait, and returns once it is set.
        /// </summary>
        private ManualResetEvent stop;
        /// <summary>
        /// The application name, password and resource below are passed unchanged to
        /// AutoConnectService in Start as the service login.
        /// </summary>
        private static readonly string UCAppName = "UCUsers";
        private static readonly string UCSvcPwd = "SVC";
        private static readonly string UCResource = "";

        /// <summary>
        /// When true, configuration is never requested from the server. HostSystemPages raises
        /// GotConfig with a null packet instead, and ProcessUCHost skips GetConfig.
        /// </summary>
        private bool isManuallyConfigured;

        internal UCServerUsers()
        {
            // Assigning through the property runs the setter: it logs, and because gotUsersOnce is
            // still false it cannot raise CurrentChanged. No Log subscriber can be attached yet at
            // this point, so the log call does nothing.
            PendingChanges = 0;
        }
        
        #region Disposable

        public void Dispose()
        {
            // Dispose(true) releases the session and the stop event. Nothing is left for the
            // finalizer to do, so finalization is suppressed.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~UCServerUsers()
        {
            // The finalizer path passes false, so no managed fields are touched; they may already
            // have been finalized.
            Dispose(false);
        }

        /// <summary>
        /// Only releases objects; Stop is what disconnects, unhooks the session handlers and clears
        /// the queue. Each field is set to null after disposal, so a second call skips it.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (sessUC != null)
                {
                    sessUC.Dispose();
                    sessUC = null;
                }
                
                if (stop != null)
                {
                    stop.Dispose();
                    stop = null;
                }
            }
        }

        #endregion

        /// <summary>
        /// Subscribers may be called on the service thread, on the threads that run the session
        /// callbacks (PacketEnqueued and Log), or on whatever thread calls the public methods. Each
        /// raiser catches handler exceptions and writes them to log4net, so a failing subscriber
        /// does not stop packet processing.
        /// </summary>
        internal event EventHandler<PacketEventArgs> UserAdded;
        internal event EventHandler<PacketEventArgs> UserRemoved;
        internal event EventHandler<PacketEventArgs> UserChanged;
        internal event EventHandler<LogEventArgs> Log;
        internal event EventHandler<PacketEventArgs> SystemPageCommand;
        internal event EventHandler<PacketEventArgs> GotConfig;
        internal event EventHandler<PacketEventArgs> GotLicense;
        /// <summary>
        /// Raised only from the PendingChanges setter, when IsCurrent flips after the first full
        /// user list has arrived.
        /// </summary>
        internal event EventHandler<CurrentChangedEventArgs> CurrentChanged;
        internal event EventHandler<StringEventArgs> StateChanged;
        /// <summary>
        /// Observers of queue traffic. PacketDequeued receives null when Stop empties the queue,
        /// which signals that any remaining entries were discarded.
        /// </summary>
        internal event EventHandler<PacketEventArgs> PacketEnqueued;
        internal event EventHandler<PacketEventArgs> PacketDequeued;
        internal event EventHandler<PacketEventArgs> PacketSent;

        /// <summary>
        /// Number of Create, Delete, UserState and Update commands sent whose replies have not yet
        /// come back through ProcessUCResponse.
        /// </summary>
        private int pendingChangeCount;

        internal int PendingChanges
        {
            get
            {
                return pendingChangeCount;
            }
            set
            {
                // Worked example once the user list has arrived: two Create commands move the
                // count 0→1→2. IsCurrent turns false on the first one and CurrentChanged(false)
                // fires once. The two replies bring it 2→1→0, and CurrentChanged(true) fires on
                // the last.
                pendingChangeCount = value;
                
                // More replies than tracked sends would push the count below zero. That is logged
                // as an error and clamped to 0, which IsCurrent then reports as current.
                if (pendingChangeCount < 0)
                {
                    OnLog("Unexpected response from UC Server! UC Users is out of sync!",LogLevelError);
                    pendingChangeCount = 0;
                }
                
                OnLog("Waiting for " + pendingChangeCount + " responses from UC Server",LogLevelDebug);
                
                // wasCurrent starts false while IsCurrent starts true. The first assignment after
                // gotUsersOnce is set (PendingChanges = 0 in the get-users handler) therefore
                // fires CurrentChanged(true). Before that first list arrives, no change is ever
                // reported.
                if (IsCurrent != wasCurrent && gotUsersOnce)
                {
                    wasCurrent = IsCurrent;
                    OnCurrentChanged(IsCurrent);
                }
            }
        }

        /// <summary>
        /// Set only once the initial get-users reply has been processed; it gates CurrentChanged.
        /// </summary>
        private bool gotUsersOnce;
        /// <summary>
        /// Last value reported through CurrentChanged, so the event fires only on a real flip.
        /// </summary>
        private bool wasCurrent;

        internal bool IsCurrent
        {
            get
            {
                // The user monitor handler relies on this: a monitor update that arrives while
                // nothing is pending cannot be the echo of one of this class's own commands.
                return (pendingChangeCount == 0);
            }
        }

        internal UCClient.dbPacket this[System.Guid id]
        {
            get
            {
                // Compares each cached Id string with Guid.ToString(), which is lowercase with
                // hyphens, using default case-sensitive string equality. Returns null when no user
                // matches, and the first match if there are several.
                return users.FirstOrDefault(u => u.Id.Equals(id.ToString()));
            }
        }

        internal UCClient.dbPacket this[string shortname]
        {
            get
            {
                // Matches on ShortName, case-insensitively. Returns the first match, or null when
                // none matches.
                return users.FirstOrDefault(u => u.get_Value("ShortName").ToString().Equals(shortname, StringComparison.OrdinalIgnoreCase));
            }
        }

        // kicks off monitors
        internal void Start(string server, bool manualConfig)
        {
            // The handlers, the queue, the stop event and the service thread are all set up before
            // AutoConnectService runs. Callbacks from the connect attempt lock and enqueue into
            // queueUCEvents, so they need the queue to exist already.
            ucserver = server;
            isManuallyConfigured = manualConfig;
            
            sessUC = new UCClient.Session();

            OnStateChanged("Initializing");

            sessUC.AsyncEvents = true;
            sessUC.AsyncEvent += sessUC_AsyncEvent;
            sessUC.AsyncResponse += sessUC_AsyncResponse;
            sessUC.AsyncMonitor += sessUC_AsyncMonitor;

            queueUCEvents = new Queue<UCClient.dbPacket>();

            stop = new ManualResetEvent(false);
            // A background thread does not keep the process alive. Its whole job is the loop in
            // ServiceUCEvents.
            var tUCEvents = new Thread(ServiceUCEvents) { Name = "UCEvents", IsBackground = true };
            tUCEvents.Start();

            OnLog("Connecting to UC Server on " + ucserver, LogLevelInfo);
            OnStateChanged("Connecting");
            // "Connect" is the request id of this call. A reply carrying it lands in the CONNECT
            // case of ProcessUCOther and is ignored; the connection state is driven by the SYSTEM
            // events handled in ProcessUCSystem.
            sessUC.AutoConnectService(ucserver, UCAppName, UCSvcPwd, UCResource, "Connect");
        }

        internal void Stop()
        {
            try
            {
                // The order matters. The service thread is signalled first. The session is then
                // disconnected and its handlers unhooked so no new packets can be enqueued.
                // Finally the queue is emptied under its lock. Before Start has run, both fields
                // are null and only the log line happens; a second Stop only sets the event again.
                OnLog("Stopping UCServer monitors...");
                
                if (stop != null)
                {
                    stop.Set();
                }

                if (sessUC != null)
                {
                    if (sessUC.Connected)
                    {
                        OnLog("UC Server will be disconnected", LogLevelInfo);
                    }
                    OnStateChanged("Disconnecting");
                    sessUC.Disconnect();
                    // Handlers are removed after Disconnect and before Dispose, so events raised
                    // during the disconnect still reach this class.
                    sessUC.AsyncEvent -= sessUC_AsyncEvent;
                    sessUC.AsyncMonitor -= sessUC_AsyncMonitor;
                    sessUC.AsyncResponse -= sessUC_AsyncResponse;
                    sessUC.Dispose();
                    sessUC = null;
                    try
                    {
                        OnLog("Main is acquiring lock on uc event queue");
                        Monitor.Enter(queueUCEvents);
                        OnLog("GetUserState acquired lock on uc event queue");
                        // Discards every packet that was received but not yet processed. After a
                        // restart, processing begins from an empty queue.
                        queueUCEvents.Clear();
                    }
                    finally
                    {
                        Monitor.Exit(queueUCEvents);
                        OnLog("Main released lock on uc event queue");
                    }
                    // A null packet tells PacketDequeued observers that the queue was flushed
                    // rather than that one packet was taken.
                    OnPacketDequeued(null);
                }
            }
            catch (Exception e)
            {
                // Every failure is swallowed here, so Stop never throws to its caller.
                log.Fatal("Exception while stopping UCServer monitors", e);
            }
        }

        internal void LogMessage(LogCategories from, string msg)
        {
            try
            {
                // Sends a SET to a system page carrying the text. The page id depends on the
                // category: LogCategories.Exchange maps to CALENDAR, LogCategories.AD to USERSYNC,
                // and any other category to X. The LogMsg reply is ignored in ProcessUCOther and
                // does not change PendingChanges.
                OnLog("LogMessage");
                var packet = new UCClient.dbPacket("Packet");
                packet.set_Value("Command", null, "SET");
                packet.set_Value("Entity", null, "SYSTEMPAGE");
                packet.set_Value("Filter\\Id", null, from == LogCategories.Exchange ? "CALENDAR" : (from == LogCategories.AD ? "USERSYNC" : "X"));
                packet.set_Value("Values\\Text", null, msg);
                packet.set_Value("RequestId", null, "LogMsg");
                SendToUCServer(packet);
            }
            catch (Exception e)
            {
                log.Fatal("Exception while logging message", e);
            }
        }

        /// <summary>
        /// The numeric severity order is Verbose 0, Debug 1, Info 2, Warn 3, Error 4, which differs
        /// from the declaration order. OnLog uses Verbose when no level is given.
        /// </summary>
        const int
            LogLevelVerbose = 0,
            LogLevelInfo = 2,
            LogLevelWarn = 3,
            LogLevelDebug = 1,
            LogLevelError = 4;

        private void ServiceUCEvents()
        {
            // The single consumer of queueUCEvents. Because only this thread takes packets off the
            // queue, all handlers reached from ProcessUC run one at a time, in arrival order.
            OnLog("ServiceUCEvents");
            
            try
            {
                // A zero timeout makes this a non-blocking check of the stop signal on each pass.
                while (!stop.WaitOne(0, false))
                {
                    UCClient.dbPacket ucEvent = null;
                    
                    try
                    {
                        OnLog("ServiceUCEvents is acquiring lock on event queue");
                        Monitor.Enter(queueUCEvents);
                        OnLog("ServiceUCEvents acquired lock on event queue");
                        // Waits only when the queue is empty. Monitor.Wait releases the lock while
                        // waiting, so the callbacks can enqueue, and it reacquires the lock before
                        // returning after their PulseAll.
                        if (queueUCEvents.Count == 0)
                        {
                            OnLog("Waiting for event...");
                            Monitor.Wait(queueUCEvents);
                        }

                        // Returning here still runs the finally block, so the lock is always
                        // released when the thread exits.
                        if (stop.WaitOne(0, false)) return;

                        // Count is checked again rather than assumed, because the wait can end
                        // with the queue still empty. In that case nothing is processed and the
                        // loop goes round again.
                        if (queueUCEvents.Count > 0)
                        {
                            ucEvent = queueUCEvents.Dequeue().Clone("");
                        }

                        OnLog("Event dequeued. Pulsing queue");
                        Monitor.PulseAll(queueUCEvents);
                    }
                    finally
                    {
                        Monitor.Exit(queueUCEvents);
                        OnLog("ServiceUCEvents released lock on event queue");
                    }

                    // Processing happens after the lock is released, so slow handlers never block
                    // the callback threads from enqueuing.
                    if (ucEvent != null)
                    {
                        OnPacketDequeued(ucEvent);
                        ProcessUC(ucEvent);
                        ucEvent = null;
                    }
                }
            }
            catch (Exception e)
            {
                // ProcessUC catches its own exceptions, so this only sees failures in the loop
                // itself. Reaching it ends the thread, and queued packets are no longer processed.
                log.Fatal("Exception servicing UC Server events", e);
            }
        }

        public void SetState(string pageHostId, string state)
        {
            // A SET on the SYSTEMPAGE entity with Values\State. The SetState reply is ignored in
            // ProcessUCOther and is not counted in PendingChanges.
            OnLog(string.Format("Setting state of {0} to {1}", pageHostId, state), LogLevelDebug);
            var packet = new UCClient.dbPacket("Packet");
            packet.set_Value("Command", null, "SET");
            packet.set_Value("Entity", null, "SYSTEMPAGE");
            packet.set_Value("Filter\\Id", null, pageHostId);
            packet.set_Value("Values\\State", null, state);
            packet.set_Value("RequestId", null, "SetState");
            SendToUCServer(packet);
        }

        public void CheckCalendarLicensesBeforeSubscribe(string user, int newCount)
        {
            // Unlike the packet senders, the license requests call the session directly, so they
            // need a live session from Start, and none of them changes PendingChanges. The tag
            // SETLICENSE:CAL:<user> is matched by the prefix check in ProcessUCLicense.
            OnLog("Requesting an additional CALENDAR resource for " + user + ". New count = " + newCount, LogLevelDebug);
            sessUC.RequestResource("CALENDAR", newCount, "SETLICENSE:CAL:" + user);
        }

        public void CheckDirectoryLicensesBeforeDownload()
        {
            // The tag CHECKLICENSE:DIR is one of the exact ids ProcessUCLicense accepts before
            // raising GotLicense.
            OnLog("Requesting 9999 DIRECTORY resources (CHECKLICENSE:DIR)...", LogLevelDebug);
            sessUC.RequestResource("DIRECTORY", 9999, "CHECKLICENSE:DIR");
        }

        public void CheckCalendarLicensesBeforeStartup()
        {
            OnLog("Requesting 9999 CALENDAR resources (CHECKLICENSE:CAL)...", LogLevelDebug);
            // The tag CHECKLICENSE:CAL is one of the exact ids ProcessUCLicense accepts before
            // raising GotLicense.
            sessUC.RequestResource("CALENDAR", 9999, "CHECKLICENSE:CAL");
        }

        public void ConsumeCalendarLicenses(int newCount)
        {
            OnLog("Requesting " + newCount + " CALENDAR resources (SETLICENSE:CAL)...", LogLevelDebug);
            // The tag SETLICENSE:CAL without a user suffix is matched exactly, not by the prefix
            // check used for the per-user request.
            sessUC.RequestResource("CALENDAR", newCount, "SETLICENSE:CAL");
        }

        public void ConsumeDirectoryLicenses(int count)
        {
            OnLog("Requesting " + count + " DIRECTORY resources (SETLICENSE:DIR)...", LogLevelDebug);
            // The tag SETLICENSE:DIR is one of the exact ids ProcessUCLicense accepts before
            // raising GotLicense.
            sessUC.RequestResource("DIRECTORY", count, "SETLICENSE:DIR");
        }

        private void ProcessUCConfig(UCClient.dbPacket evt)
        {
            // The id was built by GetConfig as GetConfig:<page> and is compared uppercased. Only
            // the two pages that HostSystemPages hosts raise GotConfig; replies for any other page
            // are logged as warnings.
            var id = evt.get_Value("Id").ToString().ToUpperInvariant();
            if (id == "GETCONFIG:CALENDAR" || id == "GETCONFIG:USERSYNC")
            {
                OnGotConfig(evt);
            }
            else
            {
                OnLog("Don't know how to process config " + evt.get_Value("Id"), LogLevelWarn);
            }
        }

        private void ProcessUCLicense(UCClient.dbPacket evt)
        {
            // Accepts the four fixed tags from the Check and Consume methods, plus any
            // SETLICENSE:CAL:<user> tag from CheckCalendarLicensesBeforeSubscribe; for example
            // SETLICENSE:CAL:USER1 passes the prefix test. Every accepted id raises GotLicense
            // with the whole packet.
            var id = evt.get_Value("Id").ToString().ToUpperInvariant();

            if (id == "CHECKLICENSE:CAL" || id == "CHECKLICENSE:DIR" || id == "SETLICENSE:CAL" || id == "SETLICENSE:DIR")
            {
                OnGotLicense(evt);
            }
            else if (id.StartsWith("SETLICENSE:CAL:", StringComparison.OrdinalIgnoreCase))
            {
                OnGotLicense(evt);
            }
            else
            {
                OnLog("Don't know how to process license " + evt.get_Value("Id"), LogLevelWarn);
            }
        }

        private void ProcessUCHost(UCClient.dbPacket evt)
        {
            // Handles the replies to the two Host requests from HostSystemPages. Each reply posts
            // a version line to its page, sets the page ONLINE, and requests that page's
            // configuration unless manual configuration is on; in that case HostSystemPages has
            // already raised GotConfig(null). All of these sends run on the service thread.
            switch (evt.get_Value("Id").ToString().ToUpperInvariant())
            {
                case "HOST:USERSYNC":
                    OnLog("Async result of host usersync is: " + evt.get_Value("Packet\\Result"), LogLevelDebug);
                    LogMessage(LogCategories.AD, "Active Directory integration version " + Engine.GetVersionString());
                    SetState("USERSYNC", "ONLINE");
                    if (!isManuallyConfigured)
                        GetConfig("USERSYNC");
                    break;

                case "HOST:CALENDAR":
                    OnLog("Async result of host calendar is: " + evt.get_Value("Packet\\Result"), LogLevelDebug);
                    LogMessage(LogCategories.Exchange,
                        "Microsoft Exchange integration version " + Engine.GetVersionString());
                    SetState("CALENDAR", "ONLINE");
                    if (!isManuallyConfigured)
                        GetConfig("CALENDAR");
                    break;

                default:
                    OnLog("Don't know how to process host " + evt.get_Value("Id"), LogLevelWarn);
                    break;
            }
        }

        private void ProcessUCResponseOrOther(UCClient.dbPacket evt)
        {
            // Reached for any id prefix that ProcessUCOther does not list. Ids with a colon, such
            // as Create:USER1 or UserState:<id>=<state>, are replies to this class's own commands.
            // Ids without one come from monitors other than UserMonitor, and are only logged by
            // event name.
            var id = evt.get_Value("Id", "").ToString().ToUpperInvariant();

            if (id.Contains(':'))
            {
                ProcessUCResponse(id, evt);
            }
            else
            {
                string name = evt.get_Value("Name", "").ToString();

                switch (name.ToUpperInvariant())
                {
                    case "REMOVE":
                        OnLog("Received a remove for a '" + evt.get_Value("Packet\\EntityName", "(entity)") + "' that we don't care about");
                        break;
                    case "UPDATE":
                        OnLog("Received an update for a '" + evt.get_Value("Packet\\EntityName", "(entity)") + "' that we don't care about");
                        break;
                    default:
                        OnLog("Don't know how to process " + name + " event:" +  evt.OuterXml, LogLevelWarn);
                        break;
                }
            }
        }

        private void ProcessUCOther(UCClient.dbPacket evt)
        {
            // The what field names the current step, so the Fatal log says where parsing failed.
            string what = "getting id";
            
            try
            {
                string id = evt.get_Value("Id","").ToString();

                if (!string.IsNullOrEmpty(id))
                {
                    // Appending ":" guarantees that IndexOf finds a colon. For "Create:USER1" the
                    // index is 6, so cmd is "Create". For "Connect" the string becomes "Connect:",
                    // the index is 7, and cmd is the whole id.
                    string cmd = id.Substring(0, (id + ":").IndexOf(":"));

                    OnLog(string.Format("Result of '{0}': {1}", cmd, evt.get_Value("Packet\\Result")), LogLevelDebug);

                    what = "processing " + cmd;

                    // Replies to Connect, MonitorUsers, LogMsg and SetState carry nothing to act
                    // on. USERMONITOR is the monitor id set in GetUCUsers, which
                    // sessUC_AsyncMonitor copies into the Id value.
                    switch (cmd.ToUpperInvariant())
                    {
                        case "CONNECT":
                        case "MONITORUSERS":
                        case "LOGMSG":
                        case "SETSTATE":
                            break;
                        case "GETUSERS":
                            ProcessUCGetUsersResponse(evt);
                            break;
                        case "GETCONFIG":
                            ProcessUCConfig(evt);
                            break;
                        case "SETLICENSE":
                        case "CHECKLICENSE":
                            ProcessUCLicense(evt);
                            break;
                        case "HOST":
                            ProcessUCHost(evt);
                            break;
                        case "USERMONITOR":
                            ProcessUCUserMonitorEvent(evt);
                            break;
                        default:
                            ProcessUCResponseOrOther(evt);
                            break;
                    }
                }
                else
                {
                    // Packets with no Id are AsyncEvent wrappers whose category is neither SYSTEM
                    // nor GENERAL; they are only logged.
                    what = "processing unknown category";
                    OnLog(string.Format("Don't know how to process {0} category: {1}", evt.get_Value("Category","no"), evt.OuterXml), LogLevelWarn);
                }
            }
            catch (Exception e)
            {
                log.Fatal(string.Format("Exception while {0} of other xml '{1}'", what, evt.OuterXml), e);
            }
        }

        private void ProcessUC(UCClient.dbPacket evt)
        {
            // AsyncResponse and AsyncMonitor wrappers have no Category value, so the empty default
            // sends them to ProcessUCOther. AsyncEvent wrappers carry the session's event
            // category.
            OnLog("ProcessUC: " + evt.OuterXml);
            
            var what = "";
            
            try
            {
                what = "getting category";
                switch (evt.get_Value("Category","").ToString().ToUpperInvariant())
                {
                    case "SYSTEM":
                        what = "processing system";
                        ProcessUCSystem(evt);
                        break;

                    case "GENERAL":
                        what = "processing general";
                        ProcessUCGeneral(evt);
                        break;

                    default:
                        ProcessUCOther(evt);
                        break;
                }
            }
            catch (Exception e)
            {
                log.Fatal(string.Format("Exception while {0} of event xml '{1}'", what, evt.OuterXml), e);
            }
        }

        private void ProcessUCSystem(UCClient.dbPacket evt)
        {
            try
            {
                OnLog("ProcessUCSystem");
                // READY sends the Host requests and then GetUCUsers. Both are requested again on
                // every READY, so after a reconnect the get-users handler adds only short names it
                // does not already hold.
                var name = evt.get_Value("Name","").ToString().ToUpperInvariant();
                switch (name)
                {
                    case "CONNECTED":
                        OnStateChanged("Connected");
                        // sessUC.Server is read here on the service thread, so this relies on the
                        // session still being present, that is, on Stop not having run.
                        OnLog(String.Format("UCUsers v{0} is connected to UC Server at '{1}'", Engine.GetVersionString(), sessUC.Server), LogLevelInfo);
                        break;

                    case "READY":
                        OnStateChanged("Ready");
                        OnLog("UC Server connection is ready", LogLevelInfo);
                        HostSystemPages();
                        GetUCUsers();
                        break;
                        
                    case "DISCONNECTED":
                        OnStateChanged("Disconnected");
                        OnLog("UC Server is disconnected, auto-reconnecting", LogLevelWarn);
                        break;

                    case "CONNECTIONFAILED":
                        OnStateChanged("Failed");
                        OnLog("Failed to connect to UC Server: " + evt.get_Value("Packet\\Reason"), LogLevelWarn);
                        break;

                    case "POLICYCHANGE":
                        OnLog("Received a policy change");
                        break;

                    default:
                        OnLog("Don't know how to process system " + name + " event: " + evt.OuterXml, LogLevelWarn);
                        break;
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while processing system packet", e);
            }
        }

        #region Event Processors
        
        private void HostSystemPages()
        {
            try
            {
                OnLog("HostSystemPages");
                var packet = new UCClient.dbPacket("Packet");
                // One packet object is sent twice. Hosts\Host\Id and RequestId are overwritten
                // between the sends, so the two requests differ only in those values, and the
                // replies come back as Host:USERSYNC and Host:CALENDAR for ProcessUCHost.
                packet.set_Attribute("Type", null, "Command");
                packet.set_Value("Command", null, "Host");
                packet.set_Value("Entity", null, "SystemPage");
                packet.set_Value("Hosts\\Host\\Id", null, "USERSYNC");
                packet.set_Value("RequestId", null, "Host:USERSYNC");
                SendToUCServer(packet);
                packet.set_Value("Hosts\\Host\\Id", null, "CALENDAR");
                packet.set_Value("RequestId", null, "Host:CALENDAR");
                SendToUCServer(packet);
                // With manual configuration this is the only place GotConfig is raised, once per
                // READY, with a null packet.
                if (isManuallyConfigured) OnGotConfig(null);
            }
            catch (Exception e)
            {
                log.Fatal("Exception while hosting system pages", e);
            }
        }

        private void GetConfig(string page)
        {
            try
            {
                // Requests all values of one system page. The reply id GetConfig:<page> is routed
                // through the GETCONFIG case of ProcessUCOther to ProcessUCConfig.
                OnLog("GetConfig:" + page);
                
                if (isManuallyConfigured)
                    OnGotConfig(null);
                else
                {
                    var packet = new UCClient.dbPacket("Packet");
                    packet.set_Attribute("Type", null, "Command");
                    packet.set_Value("Command", null, "Get");
                    packet.set_Value("Entity", null, "SystemPage");
                    packet.set_Value("Filter\\Id", null, page);
                    packet.set_Value("Values\\All", true, "");
                    packet.set_Value("RequestId", null, "GetConfig:" + page);
                    SendToUCServer(packet);
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while getting config", e);
            }
        }

        private void GetUCUsers()
        {
            try
            {
                // Sends two requests from one packet. The first is a full Get whose GetUsers reply
                // fills the cache through ProcessUCGetUsersResponse. The second reuses the same
                // packet as a Monitor request named UserMonitor, whose events return through
                // sessUC_AsyncMonitor to ProcessUCUserMonitorEvent.
                OnLog("GetUCUsers");
                var packet = new UCClient.dbPacket("Packet");
                packet.set_Attribute("Type", null, "Command");
                packet.set_Value("Command", null, "Get");
                packet.set_Value("Entity", null, "User");
                packet.set_Value("Fields\\All", true, "");
                packet.set_Value("RequestId", null, "GetUsers");
                SendToUCServer(packet);

                // Entity User and Fields\All from the Get stay in the reused packet, so only the
                // command, the ids and the Events list change.
                packet.set_Value("Command", null, "Monitor");
                packet.set_Value("RequestId", null, "MonitorUsers");
                packet.set_Value("MonitorId", null, "UserMonitor");
                // The Events sub-packet names the user fields the monitor request covers. Each
                // field is written as an empty value.
                var events = packet.get_SubPacket("Events", true);
                events.set_Value("ADSync", true, string.Empty);
                events.set_Value("Deleted", true, string.Empty);
                events.set_Value("Department", true, string.Empty);
                events.set_Value("Disabled", true, string.Empty);
                events.set_Value("Email", true, string.Empty);
                events.set_Value("AbsenceText", true, string.Empty);
                events.set_Value("NextAbsenceText", true, string.Empty);
                events.set_Value("Name", true, string.Empty);
                events.set_Value("Photo", true, string.Empty);
                events.set_Value("ShortName", true, string.Empty);
                events.set_Value("Availability", true, string.Empty);
                events.set_Value("AvailabilityUntil", true, string.Empty);
                events.set_Value("NextAvailability", true, string.Empty);
                events.set_Value("NextAvailabilityUntil", true, string.Empty);
                events.set_Value("NextAvailabilityStart", true, string.Empty);
                events.set_Value("AvailabilityStart", true, string.Empty);
                events.set_Value("SecondDevice", true, string.Empty);
                events.set_Value("SoftDevice", true, string.Empty);
                events.set_Value("MobileDevice", true, string.Empty);
                events.set_Value("DDI", true, string.Empty);
                events.set_Value("Home", true, string.Empty);
                events.set_Value("Mobile", true, string.Empty);
                events.set_Value("DeskDevice", true, string.Empty);
                events.set_Value("Calendar", true, string.Empty);
                events.set_Value("UseWorkingHours", true, string.Empty);
                packet.set_Value("Fields\\All", true, "");
                packet.set_Value("Initial", true, "");
                SendToUCServer(packet);
            }
            catch (Exception e)
            {
                log.Fatal("Exception while getting uc users", e);
            }
        }
        
        private void ProcessUCGeneral(UCClient.dbPacket evt)
        {
            /*
             <UCPacket Type="Event">
                <General Category="Data">
                    <Packet Type="Command">
                        <Command>Set</Command>
                        <Entity>Session</Entity>
                        <Filter></Filter>
                        <values><Resource id="CALENDAR">5</Resource></values>
                    </Packet>
                </General>
            </UCPacket>
            */
            try
            {
                OnLog("ProcessUCGeneral");
                // The inner packet decides the route. Type COMMAND passes that inner packet on,
                // while EVENT or a missing type passes the whole wrapper, because the event
                // handler reads the Packet\Event path from the top.
                var generalPacket = evt.get_SubPacket("Packet",false);

                if (generalPacket == null)
                {
                    OnLog("Don't know how to process general event without a packet: " + evt.OuterXml, LogLevelWarn);
                    return;
                }

                var type = generalPacket.get_Attribute("Type","").ToUpperInvariant();

                // Turning an empty Type attribute into null lets the null case below handle
                // packets that have no Type at all.
                if (string.IsNullOrEmpty(type))
                {
                    type = null;
                }

                switch (type)
                {
                    case "COMMAND":
                        ProcessUCGeneralCommand(generalPacket);
                        break;

                    case "EVENT":
                    case null:
                        ProcessUCGeneralEvent(evt);
                        break;

                    default:
                        OnLog("Don't know how to process general " + type + " type: " + evt.OuterXml, LogLevelWarn);
                        break;
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while processing general packet", e);
            }
        }
        
        private void ProcessUCGeneralEvent(UCClient.dbPacket evt)
        {
            /* 
                <UCPacket Type="Event"><General Category="Data"><Packet Type="Event"><Event>Ping</Event></Packet></General></UCPacket>
            */
            try
            {
                OnLog("ProcessUCGeneralEvent");
                // Only Ping is recognised, and it is only logged. Every other general event name
                // produces a warning.
                var evt2 = evt.get_Value("Packet\\Event","").ToString().ToUpperInvariant();
                switch (evt2)
                {
                    case "PING":
                        OnLog("Ping");
                        break;

                    default:
                        OnLog("Don't know how to process general " + evt2 + " event: " + evt.OuterXml, LogLevelWarn);
                        break;
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while processing general event", e);
            }
        }

        private void ProcessUCGeneralCommand(UCClient.dbPacket cmd)
        {
            try
            {
                OnLog("ProcessUCGeneralCommand");
                // Routes on the Entity value. Session commands may still end up at the system page
                // handler, as ProcessUCGeneralCommandSession shows.
                var entity = cmd.get_Value("Entity","").ToString().ToUpperInvariant();

                switch (entity)
                {
                    case "SESSION":
                        ProcessUCGeneralCommandSession(cmd);
                        break;

                    case "SYSTEMPAGE":
                        ProcessUCGeneralCommandSystemPage(cmd);
                        break;

                    default:
                        OnLog("Don't know how to process general " + entity + " command: " + cmd.OuterXml, LogLevelWarn);
                        break;
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while processing general command", e);
            }
        }

        private void ProcessUCGeneralCommandSystemPage(UCClient.dbPacket cmd)
        {
            try
            {
                OnLog("ProcessUCGeneralCommandSystemPage");
                // Subscribers may attach an answer through the event args; OnSystemPageCommand
                // sends it back to the server.
                OnSystemPageCommand(cmd);
            }
            catch (Exception e)
            {
                log.Fatal("Exception while processing general system page command", e);
            }
        }

        private void ProcessUCGeneralCommandSession(UCClient.dbPacket cmd)
        {
            try
            {
                OnLog("ProcessUCGeneralCommandSession");
                /*
                 <UCPacket Type="Event">
                    <General Category="Data">
                        <Packet Type="Command">
                            <Command>Set</Command>
                            <Entity>Session</Entity>
                            <Filter />
                            <values>
                                <Resource id="CALENDAR">5</Resource>
                            </values>
                        </Packet>
                    </General>
                </UCPacket> 
                */
                var command = cmd.get_Value("Command","").ToString().ToUpperInvariant();
                // Only a Set on the session is acknowledged here. Any other session command is
                // forwarded to SystemPageCommand subscribers, like a system page command.
                if (command == "SET")
                {
                    // ignore, assume the session values that were set are the ones we can resize
                    OnLog("Session values have been set");
                }
                else
                {
                    OnSystemPageCommand(cmd);
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while processing general session command", e);
            }
        }

        // we get all users initially and then setup monitoring from that point onward, which is small and efficient to keep us up to date.
        // this routine gets the initial set of users we will monitor for changes.
        private void ProcessUCGetUsersResponse(UCClient.dbPacket evt)
        {
            try
            {
                OnLog("ProcessUCGetUsersResponse");
                // The users are read from Packet\Entities\User. If either sub-packet is missing,
                // the resulting exception is caught below and gotUsersOnce stays false, so
                // CurrentChanged never fires.
                var packet = evt.get_SubPacket("Packet",false).get_SubPacket("Entities",false);
                var entities = packet.get_SubPackets("User"); // the server names each entity by its type

                // Each user is added inside its own try. A record that Add rejects, such as one
                // whose Id does not parse as a Guid or that lacks a short name, is logged and
                // skipped without stopping the rest. Cached users are neither removed nor
                // refreshed here.
                foreach (var entity in entities)
                {
                    try
                    {
                        // add user, unless it is already known from an earlier connection
                        if (!Contains(entity.get_Value("ShortName", "").ToString()))
                            Add(entity);
                    }
                    catch (Exception ex)
                    {
                        log.Fatal("Exception while adding user", ex);
                    }
                }
                // Marks the list as loaded and resets the pending count. The first time, this
                // fires CurrentChanged(true), as traced in the PendingChanges setter.
                gotUsersOnce = true;
                PendingChanges = 0;
            }
            catch (Exception e)
            {
                log.Fatal("Exception while processing get users response", e);
            }
        }

        // monitor deltas
        private void ProcessUCUserMonitorEvent(UCClient.dbPacket evt)
        {
            try
            {
                // ADD and UPDATE read the user from Packet\Values. REMOVE passes the whole Packet,
                // from which Remove reads Id or ShortName. Any failure, such as an unknown id in
                // Remove or an unparsable Guid, is caught at the end, so the related event is not
                // raised.
                OnLog("ProcessUCUserMonitorEvent: " + evt.OuterXml);
                var pevt = evt.get_Value("Packet\\Event","").ToString().ToUpperInvariant();
                switch (pevt)
                {
                    case "ADD":
                        OnLog("User has been added to UC: " + evt.get_SubPacket("Packet", false).OuterXml);
                        Add(evt.get_SubPacket("Packet",false).get_SubPacket("Values",false));
                        break;

                    case "REMOVE":
                        OnLog("User has been removed from UC: " + evt.get_SubPacket("Packet", false).OuterXml);
                        Remove(evt.get_SubPacket("Packet",false));
                        break;

                    case "UPDATE":
                        OnLog("User has been updated in UC: " + evt.get_SubPacket("Packet", false).OuterXml);
                        var mevt = evt.get_SubPacket("Packet\\Values", false);
                        // The Id must parse as a Guid; an empty or malformed Id throws before any
                        // cache change.
                        var id = new Guid(mevt.get_Value("Id", "").ToString());
                        var user = this[id];
                        if (user != null)
                        {
                            if (IsCurrent) // this is just a monitor response, not an action we took... so see if there's something interesting in it
                            {
                                // Only compared while no command of this class is pending. A
                                // different Availability then means the change came from
                                // elsewhere, so the user's remembered active appointments are
                                // dropped by email.
                                if (!mevt.get_Value("Availability").ToString().Equals(user.get_Value("Availability").ToString(), StringComparison.OrdinalIgnoreCase))
                                {
                                    // presence has changed from outside (user logged in/out to uc probably)
                                    Engine.ForgetActiveAppointments(user.get_Value("Email", "").ToString());
                                }
                            }
                            
                            // ignore any changes to these fields from outside
                            mevt.set_Value("Availability", null, user.get_Value("Availability"));
                            mevt.set_Value("AbsenceText", null, user.get_Value("AbsenceText"));

                            // still have to update the users collection even if there's no other change
                            int index = users.FindIndex(u => u.get_Value("ShortName", "").ToString().Equals(user.get_Value("ShortName").ToString(), StringComparison.OrdinalIgnoreCase));
                            if (index != -1)
                            {
                                users.RemoveAt(index);
                                users.Add(mevt);
                            }
                            
                            // When Calendar, Email, ShortName, Deleted or Disabled differ,
                            // subscribers get UserRemoved for the old record and then UserAdded
                            // for the new one. Otherwise they get a single UserChanged.
                            if (CompareSpecialFields(user, mevt))
                            {
                                OnLog("Relevant fields have changed, user will be re-added", LogLevelInfo);
                                Remove(user);
                                Add(mevt);
                            }
                            else
                            {
                                OnUserChanged(mevt);
                            }
                        }
                        else
                        {
                            // adding user because monitor update event for unknown user
                            OnLog("Adding user because monitor update event for unknown user", LogLevelWarn);
                            // A monitor update for an Id not in the cache is treated as an add, so
                            // UserAdded is raised.
                            Add(mevt);
                        }
                        break;

                    default:
                        OnLog("Don't know how to handle " + pevt + " user monitor event: " + evt.OuterXml, LogLevelWarn);
                        break;
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while processing user monitor event", e);
            }
        }

        private static bool CompareSpecialFields(UCClient.dbPacket u1, UCClient.dbPacket u2)
        {
            // Returns true at the first of Calendar, Email, ShortName, Deleted or Disabled that
            // differs. A missing Calendar reads as "1". Email and short name are compared
            // case-insensitively, so an email that changes only in letter case counts as
            // unchanged.
            var cal1 = Engine.IsTrue(u1.get_Value("Calendar", "1"));
            var cal2 = Engine.IsTrue(u2.get_Value("Calendar", "1"));
            if (cal1 != cal2)
                return true;
            var e1 = u1.get_Value("Email", "").ToString();
            var e2 = u2.get_Value("Email", "").ToString();
            if (!e1.Equals(e2, StringComparison.OrdinalIgnoreCase))
                return true;
            var s1 = u1.get_Value("ShortName", "").ToString();
            e2 = u2.get_Value("ShortName", "").ToString();
            if (!s1.Equals(e2, StringComparison.OrdinalIgnoreCase))
                return true;
            cal1 = Engine.IsTrue(u1.get_Value("Deleted"));
            cal2 = Engine.IsTrue(u2.get_Value("Deleted"));
            if (cal1 != cal2)
                return true;
            cal1 = Engine.IsTrue(u1.get_Value("Disabled"));
            cal2 = Engine.IsTrue(u2.get_Value("Disabled"));
            if (cal1 != cal2)
                return true;
            return false;
        }

        private void ProcessUCResponse(string id, UCClient.dbPacket evt)
        {
            try
            {
                OnLog("ProcessUCResponse: " + id);
                // The caller has already uppercased the id. The prefix before the first colon
                // selects the case, and the text after it names the user in the log lines.
                var requestType = id.Substring(0, id.IndexOf(':'));
                switch (requestType.ToUpperInvariant())
                {
                    case "CREATE":
                        if (evt.get_Value("Packet\\Result", "").ToString().Equals("SUCCESS", StringComparison.OrdinalIgnoreCase))
                            OnLog("Successfully created user on UC server: " + id.Substring(id.IndexOf(':') + 1), LogLevelDebug);
                        else
                            OnLog("Failed to create user on UC server: " + evt.OuterXml, LogLevelWarn);
                        // Decremented whether the command succeeded or failed, because each reply
                        // closes exactly one tracked send.
                        PendingChanges--;
                        break;

                    case "DELETE":
                        if (evt.get_Value("Packet\\Result", "").ToString().Equals("SUCCESS", StringComparison.OrdinalIgnoreCase))
                            OnLog("Successfully deleted user from UC server: " + id.Substring(id.IndexOf(':') + 1), LogLevelDebug);
                        else
                            OnLog("Failed to delete user from UC server: " + evt.OuterXml, LogLevelWarn);
                        PendingChanges--;
                        break;

                    case "USERSTATE":
                        if (evt.get_Value("Packet\\Result", "").ToString().Equals("SUCCESS", StringComparison.OrdinalIgnoreCase))
                        {
                            // The id has the form USERSTATE:<id>=<state>, as built in
                            // UpdateAvailability. "USERSTATE:" is 10 characters, so the Guid runs
                            // from index 10 to the '=', and the state is everything after the '='.
                            OnLog("Successfully updated UC server user state: " + id.Substring(10), LogLevelDebug);
                            Guid id1 = new Guid(id.Substring(10, id.IndexOf('=') - 10));
                            var user = this[id1];
                            if (user != null)
                            {
                                user.set_Value("Availability", null, id.Substring(id.IndexOf('=') + 1));
                                // The string indexer matches on ShortName. This therefore first
                                // looks for a record whose short name equals this user's Upn, then
                                // for the record with the same short name, and stores the new
                                // state on that record too.
                                var user2 = this[user.get_Value("Upn").ToString()];
                                if (user2 == null)
                                {
                                    user2 = this[user.get_Value("ShortName").ToString()];
                                }
                                user2.set_Value("Availability", null, id.Substring(id.IndexOf('=') + 1));
                                OnUserChanged(user);
                            }
                        }
                        else
                            OnLog("Failed to update UC server user state: " + evt.OuterXml, LogLevelWarn);
                        // The cached Availability changes only on a successful reply; a failed one
                        // leaves the cache as it was and only logs.
                        PendingChanges--;
                        break;

                    case "UPDATE":
                        if (evt.get_Value("Packet\\Result", "").ToString().Equals("SUCCESS", StringComparison.OrdinalIgnoreCase))
                            OnLog("Successfully updated UC server user: " + id.Substring(id.IndexOf(':') + 1), LogLevelDebug);
                        else
                            OnLog("Failed to update UC server user: " + evt.OuterXml, LogLevelWarn);
                        PendingChanges--;
                        break;

                    default:
                        // Unknown prefixes are logged and do not change PendingChanges.
                        OnLog("Don't know how to process result of " + requestType + " command: " + evt.OuterXml, LogLevelWarn);
                        break;
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while processing uc response", e);
            }
        }
        #endregion

        #region UC Server Actions

        private void SendToUCServer(UCClient.dbPacket packet)
        {
            try
            {
                OnLog("SendToUCServer");
                // With no connected session, the packet is logged and dropped. Exceptions from
                // Send are also only logged, so callers cannot tell whether anything went out.
                if (sessUC != null && sessUC.Connected)
                {
                    OnLog("Sending data to UC Server: " + packet.OuterXml, LogLevelVerbose);
                    sessUC.Send(packet);
                    // PacketSent is raised only after Send returns without throwing.
                    OnPacketSent(packet);
                }
                else
                {
                    OnLog("Not sending data to UC Server, no connected session", LogLevelWarn);
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while sending to uc server", e);
            }
        }

        private void sessUC_AsyncMonitor(string sMonitorId, string sEventName, UCClient.dbPacket xPacket)
        {
            try
            {
                // The wrapper stores the monitor id as Id and the event name as Name, and has no
                // Category. ProcessUC therefore routes it through ProcessUCOther, using the
                // monitor id as the command.
                OnLog(string.Format("sessUC_AsyncMonitor: '{0}'.'{1}' = {2}", sMonitorId, sEventName, xPacket.OuterXml));
                var evt = new UCClient.dbPacket("AsyncMonitor");
                evt.set_Value("Id", null, sMonitorId);
                evt.set_Value("Name", null, sEventName);
                evt.Append(xPacket);

                int count = 0;
                try
                {
                    OnLog("AsyncMonitor is acquiring lock on event queue");
                    Monitor.Enter(queueUCEvents);
                    OnLog("AsyncMonitor acquired lock on event queue, queueing monitor event");
                    // Enqueue and PulseAll happen under the same lock, so ServiceUCEvents, if
                    // waiting, wakes with the packet already in the queue.
                    queueUCEvents.Enqueue(evt);
                    OnPacketEnqueued(evt);
                    OnLog("AsyncMonitor is pulsing event queue");
                    Monitor.PulseAll(queueUCEvents);
                    // The count is read inside the lock so the log line outside it reports the
                    // length just after this enqueue.
                    count = queueUCEvents.Count; // just to get this value before we leave the lock block, doing this outside message
                }
                finally
                {
                    Monitor.Exit(queueUCEvents);
                    OnLog("AsyncMonitor released lock on event queue");
                }

                OnLog(string.Format("After AsyncMonitor, event queue is {0} long", count));
            }
            catch (Exception e)
            {
                log.Fatal("Exception handling AsyncMonitor from UC Server", e);
            }
        }

        private void sessUC_AsyncResponse(string sRequestId, UCClient.dbResult Result)
        {
            try
            {
                // The wrapper stores the request id as Id and appends the reply packet. Handlers
                // later read Packet\Result from it, for example the success check in
                // ProcessUCResponse.
                OnLog(string.Format("sessUC_AsyncResponse: '{0}' = {1}", sRequestId, Result.Packet.OuterXml));
                var evt = new UCClient.dbPacket("AsyncResponse");
                evt.set_Value("Id", null, sRequestId);
                evt.Append(Result.Packet);

                int count = 0;
                try
                {
                    OnLog("AsyncResponse is acquiring lock on event queue");
                    Monitor.Enter(queueUCEvents);
                    OnLog("AsyncResponse acquired lock on event queue, queueing response");
                    queueUCEvents.Enqueue(evt);
                    OnPacketEnqueued(evt);
                    OnLog("AsyncResponse is pulsing event queue");
                    Monitor.PulseAll(queueUCEvents);
                    count = queueUCEvents.Count; // just to get this value before we leave the lock block, doing this outside message
                }
                finally
                {
                    Monitor.Exit(queueUCEvents);
                    OnLog("AsyncResponse released lock on event queue");
                }

                OnLog(string.Format("After AsyncResponse, event queue is {0} long", count));
            }
            catch (Exception e)
            {
                log.Fatal("Exception handling AsyncResponse from UC Server", e);
            }
        }

        private void sessUC_AsyncEvent(string sEventCategory, string sEventName, UCClient.dbPacket xPacket)
        {
            try
            {
                string outerXml = string.Empty;
                // xPacket may be null, for example for connection state events. The wrapper then
                // has only Category and Name, which is enough for ProcessUCSystem;
                // ProcessUCGeneral logs a warning and stops.
                if (xPacket != null)
                    outerXml = xPacket.OuterXml;
                OnLog(string.Format("sessUC_AsyncEvent: '{0}'.'{1}' = {2}", sEventCategory, sEventName, outerXml));
                var evt = new UCClient.dbPacket("AsyncEvent");
                // The category is copied so ProcessUC can route SYSTEM and GENERAL events; any
                // other category falls through to ProcessUCOther, which logs it because there is
                // no Id.
                evt.set_Value("Category", null, sEventCategory);
                evt.set_Value("Name", null, sEventName);

                if (xPacket != null)
                    evt.Append(xPacket);

                int count = 0;
                try
                {
                    OnLog("AsyncEvent is acquiring lock on event queue");
                    Monitor.Enter(queueUCEvents);
                    OnLog("AsyncEvent acquired lock on event queue, queuing event");
                    queueUCEvents.Enqueue(evt);
                    OnPacketEnqueued(evt);
                    OnLog("AsyncEvent is pulsing event queue");
                    Monitor.PulseAll(queueUCEvents);
                    count = queueUCEvents.Count; // just to get this value before we leave the lock block, doing this outside message
                }
                finally
                {
                    Monitor.Exit(queueUCEvents);
                    OnLog("AsyncEvent released lock on event queue");
                }

                OnLog("After AsyncEvent, event queue is " + count + " long");
            }
            catch (Exception e)
            {
                log.Fatal("Exception handling AsyncEvent from UC Server", e);
            }
        }
        #endregion

        #region Uber-collection methods

        /// <summary>
        /// Checks whether an entry with the same short name already exists in the collection of UC users.
        /// </summary>
        /// <param name="shortname">The user's short name to search for (case insensitive).</param>
        /// <returns>True if the UC user is already in the collection, false otherwise.</returns>
        internal bool Contains(string shortname)
        {
            // for No Key Collections
            // Checks whether a specific element is in the UCUsers
            return users.Exists(u => u.get_Value("ShortName").ToString().Equals(shortname, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Checks whether an entry with the same ID already exists in the collection of UC users.
        /// </summary>
        /// <param name="id">The user's ID to search for (case insensitive).</param>
        /// <returns>True if the UC user is already in the collection, false otherwise.</returns>
        internal bool Contains(Guid id)
        {
            // for No Key Collections
            // Checks whether a specific element is in the UCUsers
            return users.Exists(u => u.Id.Equals(id.ToString(), StringComparison.OrdinalIgnoreCase));
        }

        internal void GetThumbnailsForUsers() 
        {
            // Does nothing unless photo sync is enabled. A failure for one user is logged as an
            // error and the loop moves on. Users that already have PhotoBytes are skipped inside
            // AddThumbnailBytesToUser.
            if (Engine.ADSyncPhotos)
            {
                foreach (var user in users)
                {
                    try
                    {
                        AddThumbnailBytesToUser(user);
                    }
                    catch (Exception e)
                    {
                        OnLog("Couldn't get thumbnail photo bytes of user: " + e.Message, LogLevelError);
                    }
                }
            }
        }

        internal static void AddThumbnailBytesToUser(UCClient.dbPacket user)
        {
            // Acts only when photo sync is on, the user names a Photo file, and PhotoBytes is
            // still empty, so a photo is loaded at most once per record.
            if (Engine.ADSyncPhotos && !string.IsNullOrEmpty(user.get_Value("Photo").ToString()) &&
                string.IsNullOrEmpty(user.get_Value("PhotoBytes").ToString()))
            {
                // The configured photo path is used if it exists. Otherwise a Photos folder next
                // to the executing assembly is tried, then a Files folder, and if neither exists
                // the method throws.
                string dir = Engine.ADPhotoPath;
                if (!Directory.Exists(dir))
                {
                    var apppath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                    dir = Path.Combine(apppath, "Photos");
                    if (!Directory.Exists(dir))
                    {
                        dir = Path.Combine(apppath, "Files");
                    }
                    if (!Directory.Exists(dir))
                    {
                        throw new DirectoryNotFoundException("Directory does not exist: " + dir);
                    }
                }
                string file = Path.Combine(dir, user.get_Value("Photo").ToString());
                // Path.Combine returns the Photo value unchanged when it is rooted, and a value
                // such as ..\a.jpg resolves to the parent folder. Both fail the containment check
                // and throw instead of being read.
                if (!IsInsideFolder(dir, file))
                {
                    throw new UnauthorizedAccessException("Photo path is outside the photo directory: " + file);
                }
                if (!File.Exists(file))
                {
                    throw new FileNotFoundException("File does not exist: " + file, file);
                }
                // Image.FromFile keeps the file open until the image is disposed; the using block
                // releases it before the method returns.
                using (Image i = Image.FromFile(file))
                {
                    // A file that is already a 96×96 JPEG is stored as its raw bytes. Anything
                    // else is scaled to exactly 96×96, with no aspect ratio kept, and re-encoded
                    // as JPEG. PhotoBytes always holds base64 text.
                    if (i.Height != 96 || i.Width != 96 ||
                        !i.RawFormat.Equals(ImageFormat.Jpeg))
                    {
                        // GetThumbnailImage requires an abort callback; one that always returns
                        // false lets the scaling run to completion.
                        using (var thumb = i.GetThumbnailImage(96, 96, () => false, IntPtr.Zero))
                        {
                            using (var ms = new MemoryStream())
                            {
                                thumb.Save(ms, ImageFormat.Jpeg);

                                user.set_Value("PhotoBytes", null, Convert.ToBase64String(ms.ToArray()));
                            }
                        }
                    }
                    else
                    {
                        user.set_Value("PhotoBytes", null, Convert.ToBase64String(File.ReadAllBytes(file)));
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a UC Server user to the collection.
        /// </summary>
        /// <param name="user">The UC Server user to add.</param>
        internal void Add(UCClient.dbPacket user)
        {
            // A missing or malformed Id makes the Guid constructor throw before the check below.
            // Photo loading failures are logged and the user is still added. There is no duplicate
            // check, and UserAdded fires after the list insert.
            var id = new Guid(user.get_Value("Id","").ToString());
            var shortName = user.get_Value("ShortName", "").ToString().ToUpperInvariant();

            if (id != Guid.Empty && !string.IsNullOrEmpty(shortName))
            {
                try
                {
                    AddThumbnailBytesToUser(user);
                }
                catch (Exception e)
                {
                    OnLog("Couldn't get thumbnail photo bytes of user: " + e.Message, LogLevelError);
                }
                users.Add(user);
                OnUserAdded(user);
            }
            else
            {
                // Thrown when the Id is Guid.Empty or the short name is empty; the user is not
                // added.
                throw new MissingFieldException("Cannot add UC Server User, Id and Short Name must be specified.");
            }
        }

        /// <summary>
        /// Gets the count of UC Server users in the collection.
        /// </summary>
        internal int Count
        {
            get { return users.Count; }
        }

        /// <summary>
        /// Copies the collection of UC server Users to a specified array, beginning at the first index of the target array.
        /// </summary>
        /// <param name="newArray">The array to copy to.</param>
        internal void Copy(ref UCClient.dbPacket[] newArray)
        {
            // Supports simple Copy Operations
            newArray = new UCClient.dbPacket[users.Count];
            // The caller's array is replaced by a new one of exactly Count elements. It holds the
            // same packet objects as the list, so changes made through it reach the cache.
            users.CopyTo(newArray);
        }

        internal UCClient.dbPacket CopyByField(string fieldName, string fieldValue)
        {
            UCClient.dbPacket user = GetByField(fieldName, fieldValue);
            if (user != null)
            {
                // Returns what Clone("") gives for the first match, rather than the cached object
                // that GetByField returns.
                user = user.Clone("");
            }

            return user;
        }

        internal UCClient.dbPacket GetByField(string fieldName, string fieldValue)
        {
            // A missing field reads as "", so passing "" as fieldValue matches the first user that
            // lacks the field. Comparison ignores case, and only the first match is returned.
            UCClient.dbPacket user = users.FirstOrDefault(u => u.get_Value(fieldName, "").ToString().Equals(fieldValue, StringComparison.OrdinalIgnoreCase));
            
            return user;
        }

        internal void CreateUser(UCClient.dbPacket user)
        {
            try
            {
                OnLog("CreateUser: " + user.OuterXml);

                // An empty short name stops the create. It would also leave the Create: request id
                // with no name for the reply log.
                var shortName = user.get_Value("ShortName", "").ToString();
                
                if (string.IsNullOrEmpty(shortName))
                {
                    OnLog("Not creating UCUser, shortname is empty", LogLevelWarn);
                }
                else
                {
                    OnLog("Will create this user in UC: " + user.OuterXml, LogLevelInfo);
                    var packet = new UCClient.dbPacket("Packet");
                    packet.set_Attribute("Type", null, "Command");
                    packet.set_Value("Command", null, "Create");
                    packet.set_Value("Entity", null, "User");
                    // Any photo is written to disk first, then PhotoBytes is stripped from the
                    // copy that is sent, so the server receives only the Photo file name.
                    SavePhoto(user);
                    var values = user.Clone("Values");
                    values.Remove("PhotoBytes");
                    packet.SubPackets.Add(values);
                    // The reply to Create:<shortname> takes the CREATE branch of ProcessUCResponse
                    // and lowers PendingChanges again. The local cache is not changed by this
                    // method.
                    packet.set_Value("RequestId", null, "Create:" + shortName);
                    // In test mode the packet is built and logged but neither sent nor counted.
                    if (!Settings.Default.TestMode)
                    {
                        SendToUCServer(packet);
                        PendingChanges++;
                    }
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while creating uc user", e);
            }
        }

        static internal int CompareUsers(UCClient.dbPacket user1, UCClient.dbPacket user2, bool ignorePhotoFilename = true)
        {
            var result = 0;
            // Returns 0 when the users match. Otherwise it returns the 1-based position of the
            // first differing field: ShortName is 1, Upn 2, and so on up to ADKey at 13. All these
            // comparisons ignore case.
            foreach (string field in new string[] { "ShortName", "Upn", "Email", "DeskDevice", "DDI", "SecondDevice", "SoftDevice","Home","MobileDevice","Mobile","Name","Department","ADKey"})
            {
                result++;
                if (!user1.get_Value(field, "").ToString().Equals(user2.get_Value(field, "").ToString(),
                    StringComparison.OrdinalIgnoreCase))
                {
                    return result;
                }
            }

            if (Engine.ADSyncPhotos)
            {
                // With photo sync on, a difference in photo content returns 14. PhotoBytes are
                // compared with exact case, since base64 text is case-sensitive.
                if (!user1.get_Value("PhotoBytes").ToString().Equals(user2.get_Value("PhotoBytes").ToString()))
                {
                    // compare photo content
                    return result + 1;
                }
                // A different photo file name returns 15, but only when ignorePhotoFilename is
                // false.
                if (!ignorePhotoFilename && !user1.get_Value("Photo").ToString().Equals(user2.get_Value("Photo").ToString(), StringComparison.OrdinalIgnoreCase))
                {
                    // compare photo file name
                    return result + 2;
                }
            }
            return 0;
        }

        private static void SavePhoto(UCClient.dbPacket user)
        {
            if (Engine.ADSyncPhotos && user != null &&
                !string.IsNullOrEmpty(user.get_Value("Photo").ToString()))
            {
                string dir = Engine.ADPhotoPath;
                // Unlike AddThumbnailBytesToUser, an empty configured path falls back to Photos or
                // Files, and the chosen folder is created if missing rather than causing a throw.
                if (string.IsNullOrEmpty(dir))
                {
                    var apppath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                    dir = Path.Combine(apppath, "Photos");
                    if (!Directory.Exists(dir))
                    {
                        dir = Path.Combine(apppath, "Files");
                    }
                }

                Directory.CreateDirectory(dir);

                var photoDir = dir;
                dir = Path.Combine(dir, user.get_Value("Photo").ToString());
                // A Photo value that resolves outside the folder is skipped without an error, so
                // nothing is written.
                if (!IsInsideFolder(photoDir, dir))
                {
                    return;
                }
                // An existing file is never overwritten. After a write, PhotoBytes is reloaded
                // from the file just written, so it reflects what is on disk.
                if (!File.Exists(dir))
                {
                    File.WriteAllBytes(dir, Convert.FromBase64String(user.get_Value("PhotoBytes").ToString()));
                    user.set_Value("PhotoBytes", null, Convert.ToBase64String(File.ReadAllBytes(dir)));
                }
            }
        }

        private static bool IsInsideFolder(string folder, string path)
        {
            var root = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            return Path.GetFullPath(path).StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        internal void ModifyUser(UCClient.dbPacket user)
        {
            // Sends a Set on the user selected by Filter\Id with every field except PhotoBytes.
            // The Update:<shortname> reply takes the UPDATE branch of ProcessUCResponse. Unlike
            // CreateUser and DeleteUser there is no try/catch here, so an exception from SavePhoto
            // or Clone reaches the caller.
            var packet = new UCClient.dbPacket("Packet");
            packet.set_Attribute("Type", null, "Command");
            packet.set_Value("Command", null, "Set");
            packet.set_Value("Entity", null, "User");
            packet.set_Value("RequestId", null, "Update:" + user.get_Value("ShortName"));
            packet.set_Value("Filter\\Id", null, user.get_Value("Id"));
            SavePhoto(user);
            var values = user.Clone("Values");
            values.Remove("PhotoBytes");
            packet.SubPackets.Add(values);

            if (!Settings.Default.TestMode)
            {
                SendToUCServer(packet);
                PendingChanges++;
            }
        }

        internal void DeleteUser(UCClient.dbPacket user)
        {
            try
            {
                // The server record is never deleted; it is set to Disabled. Nothing is sent when
                // deletion is switched off or the user is already disabled, and in those cases
                // PendingChanges is unchanged.
                OnLog("DeleteUser: " + user.get_Value("ShortName"));

                // if the ucusers is configured not to delete a user when ad deletes it, don't do anything.
                if (Engine.ADNoUCDelete)
                {
                    OnLog("Not deleting user from UC (delete is disabled)", LogLevelWarn);
                }
                else if (Engine.IsTrue(user.get_Value("Disabled")))
                {
                    OnLog("Not deleting user from UC (user is already disabled)", LogLevelInfo);
                }
                else 
                {
                    var packet = new UCClient.dbPacket("Packet");
                    packet.set_Attribute("Type", null, "Command");
                    packet.set_Value("Command", null, "Set");
                    packet.set_Value("Entity", null, "User");
                    packet.set_Value("Filter\\Id", null, user.get_Value("Id"));
                    packet.set_Value("Values\\Disabled", null, "True");
                    // The reply to Delete:<id> takes the DELETE branch of ProcessUCResponse.
                    packet.set_Value("RequestId", null, "Delete:" + user.get_Value("Id"));
                    if (!Settings.Default.TestMode)
                    {
                        SendToUCServer(packet);
                        PendingChanges++;
                    }
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while deleting uc user", e);
            }
        }

        internal void UpdateAvailability(string email, UCAvailabilityInfo availability)
        {
            try
            {
                OnLog("UpdateAvailability: " + email);

                // Looks up the user by email, case-insensitively, taking the first match.
                var user = GetByField("Email", email);
                if (user == null)
                {
                    OnLog("Not updating availability in UC, can't find a user with that email address", LogLevelWarn);
                    return;
                }

                var uid = user.get_Value("Id","").ToString();
                if (string.IsNullOrEmpty(uid))
                {
                    OnLog("Not updating availability in UC, id is empty", LogLevelWarn);
                }
                else
                {
                    // The cached packet is wrapped in the same info type, so
                    // UCAvailabilityInfo.Equals decides whether there is anything to send.
                    var old = new UCAvailabilityInfo {UCPacket = user};
                    if (old.Equals(availability))
                    {
                        OnLog("Not updating availability in UC, nothing has changed", LogLevelInfo);
                        return;
                    }

                    OnLog(string.Format("Will update availability in UC: ShortName = '{0}', Availability = '{1}', Message = '{2}', Until = '{3}', NextAvailability = '{4}', NextMessage = '{5}', NextUntil = '{6}'", user.get_Value("ShortName"), availability.State, availability.Message, availability.Until.ToLocalTime(), availability.NextState, availability.NextMessage, availability.NextUntil.ToLocalTime()), LogLevelInfo);
                    var packet = new UCClient.dbPacket("Packet");
                    packet.set_Attribute("Type", null, "Command");
                    packet.set_Value("Command", null, "Set");
                    packet.set_Value("Entity", null, "User");
                    packet.set_Value("Filter\\Id", null, user.get_Value("Id", "").ToString());
                    // The Values sub-packet is taken whole from the availability object.
                    packet.set_SubPacket("Values", true, availability.UCPacket);
                    // The request id carries the user Id and new state, so ProcessUCResponse can
                    // update the cache from the reply alone. The cache stays unchanged until a
                    // successful reply arrives.
                    packet.set_Value("RequestId", null, "UserState:" + user.get_Value("Id") + "=" + availability.State);
                    if (!Settings.Default.TestMode)
                    {
                        SendToUCServer(packet);
                        PendingChanges++;
                    }
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception while updating user state", e);
            }
        }

        internal void Remove(UCClient.dbPacket user)
        {
            // remove item from UC Server users
            if (!string.IsNullOrEmpty(user.get_Value("Id", "").ToString()))
            {
                // usually a guid
                var id = new Guid(user.get_Value("Id", "").ToString());
                // Removes by Id when one is present, otherwise by short name. Both overloads throw
                // KeyNotFoundException when nothing matches, and that skips the UserRemoved event
                // below. With neither field set, nothing is removed but UserRemoved still fires.
                Remove(id);
            }
            else if (!string.IsNullOrEmpty(user.get_Value("ShortName", "").ToString()))
            {
                // but just in case
                Remove(user.get_Value("ShortName", "").ToString());
            }
            // fire the UserRemoved event
            OnUserRemoved(user);
        }

        /// <summary>
        /// Removes the UC Server user with the specified short name from the collection.
        /// </summary>
        /// <param name="shortname">The short name of the UC Server user to remove (case insensitive).</param>
        internal void Remove(string shortname)
        {
            // Removes only the first entry with a matching short name, ignoring case.
            int index = users.FindIndex(u => u.get_Value("ShortName", "").ToString().Equals(shortname, StringComparison.OrdinalIgnoreCase));
            if (index != -1)
            {
                users.RemoveAt(index);
            }
            else
            {
                throw new System.Collections.Generic.KeyNotFoundException("Cannot remove UC server user, short name not found");
            }
        }

        /// <summary>
        /// Removes the UC Server user with the specified ID from the collection.
        /// </summary>
        /// <param name="id">The text ID of the UC Server user to remove (as a Guid).</param>
        internal void Remove(Guid id)
        {
            // Compares each cached Id with the Guid's string form, ignoring case, and removes only
            // the first match.
            int index = users.FindIndex(u => u.Id.Equals(id.ToString(), StringComparison.OrdinalIgnoreCase));
            if (index != -1)
            {
                users.RemoveAt(index);
            }
            else
            {
                throw new System.Collections.Generic.KeyNotFoundException("Cannot remove UC server user, id not found");
            }
        }

        /// <summary>
        /// Gets an IEnumerable of all the unique IDs in the UC Users collection.
        /// </summary>
        internal IEnumerable<Guid> GetIds()
        {
            // Deferred: each Id is parsed while the result is enumerated, so a malformed Id throws
            // at that point, and changing the list during enumeration throws
            // InvalidOperationException.
            return users.Select(u => new Guid(u.Id));
        }

        /// <summary>
        /// Gets an IEnumerable of all the short names in the UC Users collection.
        /// </summary>
        internal IEnumerable<string> GetShortnames()
        {
            // Deferred like GetIds, and it reads the live list at enumeration time. Users without
            // a short name yield "".
            return users.Select(u => u.get_Value("ShortName", "").ToString());
        }

        /// <summary>
        /// Gets the distinct email addresses of the active, availability-enabled users in the UC Users collection.
        /// </summary>
        internal IEnumerable<string> GetAvailabilityUserEmailAddresses()
        {
            OnLog(String.Format("Getting email addresses from {0} users if active and availability-enabled",users.Count), LogLevelDebug);
            // Unlike the two methods above, this builds a list, so the result does not change when
            // the cache does later. A missing Calendar value reads as "0" here and excludes the
            // user. Distinct uses default case-sensitive string equality.
            return users.Where(u => !string.IsNullOrEmpty(u.get_Value("Email").ToString()) && !Engine.IsTrue(u.get_Value("Disabled")) && !Engine.IsTrue(u.get_Value("Deleted")) && Engine.IsTrue(u.get_Value("Calendar","0"))).Select(u => u.get_Value("Email").ToString()).Distinct().ToList();
        }

        #endregion

        #region Logging & Event triggering
        private void OnStateChanged(string newState)
        {
            try
            {
                // Every raiser below copies the delegate into a local before the null check. A
                // subscriber removed on another thread between the check and the call then cannot
                // leave a null to invoke.
                var se = StateChanged;
                if (se != null)
                {
                    se(this, new StringEventArgs(newState));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception firing state changed", e);
            }
        }

        private void OnPacketEnqueued(UCClient.dbPacket packet)
        {
            try
            {
                var se = PacketEnqueued;
                if (se != null)
                {
                    se(this, new PacketEventArgs(packet));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception firing packet enqueued", e);
            }
        }

        private void OnPacketDequeued(UCClient.dbPacket packet)
        {
            try
            {
                var se = PacketDequeued;
                if (se != null)
                {
                    se(this, new PacketEventArgs(packet));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception firing packet dequeued", e);
            }
        }

        private void OnPacketSent(UCClient.dbPacket packet)
        {
            try
            {
                var se = PacketSent;
                if (se != null)
                {
                    se(this, new PacketEventArgs(packet));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception firing packet sent", e);
            }
        }
        
        /// <summary>
        /// Every message is tagged LogCategories.UC, and Verbose is used when no level is given.
        /// </summary>
        private void OnLog(string msg, int level = LogLevelVerbose)
        {
            try
            {
                var le = Log;
                if (le != null)
                {
                    le(this, new LogEventArgs(msg, level, LogCategories.UC));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception firing logging", e);
            }
        }

        private void OnGotLicense(UCClient.dbPacket lic)
        {
            try
            { 
                var gce = GotLicense;
                if (gce != null)
                {
                    gce(this, new PacketEventArgs(lic));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception firing got license", e);
            }
        }

        private void OnGotConfig(UCClient.dbPacket cfg)
        {
            try
            {
                var gce = GotConfig;
                if (gce != null)
                {
                    gce(this, new PacketEventArgs(cfg));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception firing got config", e);
            }
        }

        private void OnCurrentChanged(bool newValue)
        {
            try
            {
                var cce = CurrentChanged;
                if (cce != null)
                {
                    cce(this, new CurrentChangedEventArgs(newValue));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception firing current changed", e);
            }
        }
        
        private void OnSystemPageCommand(UCClient.dbPacket cmd)
        {
            try
            {
                var evt = SystemPageCommand;
                if (evt != null)
                {
                    // All subscribers share one args object, so the Result left after the last
                    // handler runs is the one used. With no Result, nothing is sent back.
                    PacketEventArgs args = new PacketEventArgs(cmd);
                    evt(this, args);
                    if (args.Result != null)
                    {
                        // the server hands the answer on to the requester by the command's HostRequestId
                        var answer = args.Result.Packet.Clone("Packet");
                        // A command without HostRequestId gets an empty RequestId on its answer.
                        answer.set_Value("RequestId", null, cmd.get_Value("HostRequestId", ""));
                        SendToUCServer(answer);
                    }
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception firing session command event", e);
            }
        }

        private void OnUserAdded(UCClient.dbPacket user)
        {
            try
            {
                var evt = UserAdded;
                if (evt != null)
                {
                    evt(this, new PacketEventArgs(user));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception firing user added event", e);
            }
        }

        private void OnUserChanged(UCClient.dbPacket user)
        {
            try
            {
                var evt = UserChanged;
                if (evt != null)
                {
                    evt(this, new PacketEventArgs(user));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception firing user changed event", e);
            }
        }
        private void OnUserRemoved(UCClient.dbPacket user)
        {
            try
            {
                var evt = UserRemoved;
                if (evt != null)
                {
                    evt(this, new PacketEventArgs(user));
                }
            }
            catch (Exception e)
            {
                log.Fatal("Exception firing user removed event", e);
            }
        }

        #endregion
    }
}
