/*
 * Each instance is one signed-in telephony user, kept in step between a polling web service and a
 * UC session. The constructor queues GetWebServiceUrl and starts a thread that runs processQueue.
 * That thread takes actions from a time-sorted queue and dispatches them through doAction. The
 * chain runs from GetWebServiceUrl to the CdcWebServiceUrl setter, which queues ReadSettings.
 * ReadSettings sets the poll interval and queues ReadCommands, and ReadCommands requeues itself
 * after every poll. Commands from the service become DEVICE or CONNECTION commands on the session.
 * CtiObject change events queue UpdateStatus and UnstickCalls, and every queue access locks the
 * queue's SyncRoot.
 */
using PartnerGateway.CdcObjects;
using PartnerGateway.CdcEnums;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.Threading;
using System.Web;
using UCClient;
using System.Linq;
using System.Diagnostics;
using System.Collections;
using Action = PartnerGateway.CdcObjects.Action;

namespace PartnerGateway
{
    /// <summary>
    /// Each instance owns exactly one background queue thread, started in the constructor. Dispose
    /// stops new entries from being added and cancels the current wait, so that thread leaves its
    /// loop.
    /// </summary>
    public class CdcUser : IDisposable
    {
        /// <summary>
        /// This raw value is stored exactly as set, and may keep a trailing slash. Only the
        /// CdcWebServiceUrl getter trims it, so compare against the property, not this field.
        /// </summary>
        string serviceUrl = string.Empty;
        /// <summary>
        /// This is the fallback that getWebServiceUrl assigns when looking up the URL throws an
        /// exception.
        /// </summary>
        string lastKnownGoodUrl;
        /// <summary>
        /// This is a 0/1 flag swapped with Interlocked.CompareExchange, so at most one processQueue
        /// loop runs per instance. It is never reset to 0.
        /// </summary>
        int processingQueue = 0;
        Dictionary<string, string> settings;
        /// <summary>
        /// This is the local UTC time minus the server timestamp from settings, in seconds. It is
        /// added to each command's Created time. Example: the server stamp reads 10:00:00 while
        /// local time is 10:00:02, so the delta is 2. A command created at 10:00:05 server time
        /// then counts as created at 10:00:07 local.
        /// </summary>
        double serverDeltaSeconds = 0;
        /// <summary>
        /// This is the command polling period in milliseconds. It stays 0 until readSettings first
        /// runs, then holds the server value or the default of 1500.
        /// </summary>
        double readCommandsInterval = 0;
        /// <summary>
        /// This is the Stopwatch timestamp of the previous readCommands call. Zero means there has
        /// been no poll yet, and then the slow-timer check is skipped.
        /// </summary>
        long lastReadCommandsTicks = 0;
        /// <summary>
        /// This uses integer division of Stopwatch.Frequency. Example: a 10,000,000 Hz counter
        /// gives 10,000 ticks per millisecond.
        /// </summary>
        readonly long stopWatchTicksPerMs = Stopwatch.Frequency / 1000;
        /// <summary>
        /// This is 1.5 times the poll interval, in Stopwatch ticks. Example: 1500 ms at 10,000
        /// ticks/ms gives 22,500,000. Until readSettings sets it, it is 0, so any gap between polls
        /// counts as slow.
        /// </summary>
        long maxReadCommandsTicksDelta = 0;
        /// <summary>
        /// These three fields hold logError's run-length state: the last message, how many times in
        /// a row it came, and when that run began.
        /// </summary>
        int sameErrorCount = 0;
        string sameError = "";
        DateTimeOffset sameErrorStart;
        /// <summary>
        /// Dispose(true) sets this. The queue loop checks it before and after each wait and exits
        /// when it is set.
        /// </summary>
        bool disposed = false;

        /// <summary>
        /// A null backing value is normalised to empty. One trailing slash is removed, so "svc/"
        /// reads as "svc" and "svc//" reads as "svc/".
        /// </summary>
        public string CdcWebServiceUrl {
            get {
                if (serviceUrl == null)
                {
                    serviceUrl = string.Empty;
                }
                if (serviceUrl.EndsWith("/"))
                {
                    return serviceUrl.Substring(0, serviceUrl.Length - 1);
                }
                else
                {
                    return serviceUrl;
                }
            }
            // The new value is compared case-insensitively with the raw stored value. Assigning
            // the same URL again therefore changes nothing and queues nothing. A null value never
            // equals the stored string, so it always goes through the empty-URL branch.
            set
            {
                if (serviceUrl == null)
                {
                    serviceUrl = string.Empty;
                }
                if (!serviceUrl.Equals(value, StringComparison.OrdinalIgnoreCase))
                {
                    // When the URL becomes empty, the CTI action list is cleared before the new
                    // value is stored.
                    if (string.IsNullOrEmpty(value))
                    {
                        Engine.Log(TraceEventType.Information, 1000 + UserNumber, "Blanking action list because Service Url is becoming empty");
                        this.CtiObject.ClearActions();
                    }

                    serviceUrl = value;

                    // A non-empty URL is saved to this device's DEVICE record under
                    // CdcWebServiceUrl. A ReadSettings is then queued to run now, unless one is
                    // already waiting. That is how a URL lookup starts the settings and polling
                    // chain.
                    if (!string.IsNullOrEmpty(serviceUrl))
                    {
                        dbValues v = new dbValues();
                        v.set_Value("CdcWebServiceUrl", null, value);
                        Engine.Log(TraceEventType.Information, 3, String.Format("Session.dbSet({0}, Id={1}, {2})...", "DEVICE", this.UCDeviceIdentifier, v.DebugOutput()));
                        dbResult r = ucSession.dbSet("DEVICE", new dbFilter("Id=" + this.UCDeviceIdentifier), v);
                        Engine.Log(TraceEventType.Verbose, 3, String.Format("...Session.dbSet({0}): {1}", this.UCDeviceIdentifier, r.OuterXml));

                        Engine.Log(TraceEventType.Information, 1000 + this.UserNumber, "Enabling service actions. User is on " + serviceUrl);
                        if (!IsQueued(UserActionName.ReadSettings))
                        {
                            this.EnqueueAction(DateTimeOffset.UtcNow, UserActionName.ReadSettings);
                        }
                    }
                    else
                    {
                        // Pending ReadSettings and ReadCommands entries are removed, so polling
                        // stops until a non-empty URL is assigned. These entries are removed
                        // whether or not they are marked Processing.
                        RemoveQueuedActions(UserActionName.ReadSettings, UserActionName.ReadCommands);
                    }
                }
            }
        }

        public string SoftphoneVersion { get; set; }

        public string User { get; set; }

        public string Password { get; set; }

        public string UCDeviceIdentifier { get; set; }

        public CdcObjects.Object CtiObject { get; set; }

        public List<int> ProcessedCommands { get; set; }

        public int UserNumber { get; private set; }

        /// <summary>
        /// doAction dispatches on these values. Nothing only writes a log line. HandleUpdateFromUC
        /// is created only through the packet constructor of UserAction.
        /// </summary>
        public enum UserActionName : int
        {
            Nothing,
            GetWebServiceUrl,
            ReadSettings,
            ReadCommands,
            UpdateStatus,
            UnstickCalls,
            HandleUpdateFromUC,
        }

        /// <summary>
        /// This is a queue entry. processQueue sets Processing on the entry it has picked as next.
        /// IsQueued then treats that entry as not queued, and the removal after the wait deletes
        /// only marked entries.
        /// </summary>
        public class UserAction
        {
            public UserActionName Name { get; set; }

            public dbPacket Packet { get; set; }

            public bool Processing { get; set; }

            public UserAction(UserActionName actionName)
            {
                this.Name = actionName;
                this.Packet = null;
            }

            /// <summary>
            /// An entry built from a packet always gets HandleUpdateFromUC, so the packet reaches
            /// processUpdateFromUC.
            /// </summary>
            public UserAction(dbPacket packet)
            {
                this.Name = UserActionName.HandleUpdateFromUC;
                this.Packet = packet;
            }

            /// <summary>
            /// This is used in queue logs. Packet-carrying entries also print the packet's debug
            /// output.
            /// </summary>
            public override string ToString()
            {
                string s = this.Name.ToString();

                if (this.Name == UserActionName.HandleUpdateFromUC && this.Packet != null)
                {
                    s = string.Format("{0}({1})", "HandleUpdateFromUC", this.Packet.DebugOutput());
                }

                return s;
            }
        }

        /// <summary>
        /// Entries are keyed by their due time. Actions due at the very same DateTimeOffset share
        /// one list and run in insertion order. SortedList keeps the earliest key at index 0, which
        /// processQueue peeks. processQueue sets this field to null when its loop ends.
        /// </summary>
        SortedList<DateTimeOffset, List<UserAction>> actionQueue;

        /// <summary>
        /// This is volatile because Dispose writes it from another thread while the queue thread
        /// reads it. False rejects all new entries, and the loop ends once the queue is empty.
        /// </summary>
        volatile bool allowActionQueueAdding;

        /// <summary>
        /// This is the token source the queue thread waits on. Cancelling it, immediately or by
        /// timer, wakes the thread early. The queue thread replaces it before every wait.
        /// </summary>
        CancellationTokenSource bumpQueue;

        /// <summary>
        /// This is the earliest future bump already scheduled for the current wait. It is cleared
        /// whenever a new wait begins, so later bumps are compared only against that wait.
        /// </summary>
        DateTimeOffset? nextBump;

        /// <summary>
        /// The order matters. The queue is created and adding is allowed before the first
        /// EnqueueAction, and the thread starts only after GetWebServiceUrl is queued to run now.
        /// Any exception is logged rather than rethrown, and the caller gets the object in whatever
        /// state was reached.
        /// </summary>
        public CdcUser(string username, string password, string lastKnownGoodUrl, string ucId,
            string softphoneVersion, string pbxType, int lastSavedCallId, Session session)
        {
            try
            {
                this.UserNumber = Engine.GetNextUserNumber();

                this.settings = new Dictionary<string, string>();
                // The CTI object is seeded with the PBX type and lastSavedCallId, with an empty
                // action list.
                this.CtiObject = new CdcObjects.Object(pbxType)
                {
                    Head = new Head(pbxType),
                    Actions = new List<Action>(),
                    LastCallId = lastSavedCallId
                };
                // Both handlers are attached before the queue exists.
                CtiObject.ActionsChanged += CtiObject_ActionsChanged;
                CtiObject.CallIdGenerated += CtiObject_CallIdGenerated;
                this.User = username;
                this.Password = password;
                this.UCDeviceIdentifier = ucId;
                this.SoftphoneVersion = softphoneVersion;
                this.ProcessedCommands = new List<int>();
                this.ucSession = session;
                this.lastKnownGoodUrl = lastKnownGoodUrl;

                this.actionQueue = new SortedList<DateTimeOffset, List<UserAction>>();
                this.allowActionQueueAdding = true;
                // No thread is waiting yet, so bumpQueue is null and BumpQueueAt only logs. The
                // new thread finds this entry on its first pass.
                this.EnqueueAction(DateTimeOffset.UtcNow, UserActionName.GetWebServiceUrl);
                Thread newProcessQueue = new Thread(processQueue);
                newProcessQueue.Start();

                Engine.Log(TraceEventType.Information, 1000 + this.UserNumber, string.Format("Created #{0} user {1} for {2}", this.UserNumber, this.User, this.UCDeviceIdentifier));
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception while constructing CTI Data Connector user: " + ex.ToString());
            }
        }

        /// <summary>
        /// This writes the generated number to the CdcLastCallId column of this device's DEVICE
        /// record. It runs on whichever thread raises the event, and any failure is only logged.
        /// </summary>
        private void CtiObject_CallIdGenerated(object sender, CdcObjects.Object.IntEventArgs e)
        {
            try
            {
                dbFilter f = new dbFilter();
                f.set_Value("Id", null, this.UCDeviceIdentifier);
                dbValues v = new dbValues();
                v.set_Value("CdcLastCallId", null, e.Int);
                Engine.Log(TraceEventType.Information, 3, string.Format("Session.dbSet({0}, {1}, {2})...", "DEVICE", f.DebugOutput(), v.DebugOutput()));
                dbResult r = this.ucSession.dbSet("DEVICE", f, v);
                logResult("Save last call id of user " + this.UserNumber, r);
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Error, 1000 + this.UserNumber, "Failed to save last call id: " + ex.ToString());
            }
        }

        /// <summary>
        /// Each change queues one UpdateStatus to run now, unless one is already waiting. While
        /// actions exist, an UnstickCalls is also queued 1 second later. If the list is empty,
        /// pending UnstickCalls entries are removed.
        /// </summary>
        private void CtiObject_ActionsChanged(object sender, EventArgs e)
        {
            Engine.Log(TraceEventType.Information, 1000 + this.UserNumber, "Actions changed");
            if (!IsQueued(UserActionName.UpdateStatus))
            {
                this.EnqueueAction(DateTimeOffset.UtcNow, UserActionName.UpdateStatus);
            }
            if (this.CtiObject.Actions.Count > 0)
            {
                if (!IsQueued(UserActionName.UnstickCalls))
                {
                    this.EnqueueAction(DateTimeOffset.UtcNow.AddMilliseconds(1000), UserActionName.UnstickCalls);
                }
            }
            else
            {
                RemoveQueuedActions(UserActionName.UnstickCalls);
            }
        }

        public void Dispose()
        {
            this.Dispose(true);

            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Only the disposing path does work. It sets disposed first, so the woken queue thread
        /// breaks out. It then rejects new entries and cancels and drops the current wait source.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.disposed = true;
                Engine.Log(TraceEventType.Information, 1000 + this.UserNumber, "User is being disposed");
                // Passing an empty message ends any run of repeated errors. If the last error came
                // more than once, its "occurred N times" summary is written now.
                logError("");
                allowActionQueueAdding = false;
                if (this.bumpQueue != null)
                {
                    bumpQueue.Cancel();
                    bumpQueue.Dispose();
                    bumpQueue = null;
                }
            }
        }

        /// <summary>
        /// Keys are walked from last to first, and entries within a list from last to first. That
        /// way RemoveAt never shifts an index still to be visited, and lists left empty are
        /// dropped. Matching ignores the Processing flag. The return value counts entries removed
        /// across all due times.
        /// </summary>
        public int RemoveQueuedActions(params UserActionName[] action)
        {
            int removed = 0;
            int newLength = 0;
            lock (((ICollection)this.actionQueue).SyncRoot)
            {
                for (int a = this.actionQueue.Keys.Count - 1; a >= 0; a--)
                {
                    List<UserAction> actions = this.actionQueue[this.actionQueue.Keys[a]];

                    for (int b = actions.Count - 1; b >= 0; b--)
                    {
                        if (action.Contains(actions[b].Name))
                        {
                            removed++;
                            actions.RemoveAt(b);
                        }
                    }

                    if (actions.Count == 0)
                    {
                        this.actionQueue.RemoveAt(a);
                    }
                }

                newLength = this.actionQueue.Count;
            }

            Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, string.Format("Removed {0} actions of type [{1}]. Queue length is {2}", removed, string.Join(", ", action.Select<UserActionName, string>(u => u.ToString())), newLength));
            // The queue is bumped even when nothing was removed. A waiting thread then recomputes
            // the earliest entry instead of sleeping toward a time that may be gone.
            this.BumpQueueAt(DateTimeOffset.UtcNow);
            return removed;
        }

        /// <summary>
        /// Requests are dropped with a warning once Dispose has run. Otherwise the entry is
        /// appended after any others due at exactly the same time, and the waiting thread is asked
        /// to wake at that time.
        /// </summary>
        public void EnqueueAction(DateTimeOffset when, UserActionName action)
        {
            if (!this.allowActionQueueAdding)
            {
                Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, "Not allowed to enqueue connection event, user is probably being removed.");
                return;
            }
            int newLength;
            lock (((ICollection)this.actionQueue).SyncRoot)
            {
                if (!this.actionQueue.ContainsKey(when))
                {
                    this.actionQueue.Add(when, new List<UserAction>());
                }
                this.actionQueue[when].Add(new UserAction(action));
                newLength = this.actionQueue.Count;
            }
            Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, string.Format("Queued {0} for {1}. Queue length is {2}", action, when, newLength));
            this.BumpQueueAt(when);
        }

        /// <summary>
        /// This is the packet-carrying twin of EnqueueAction. It adds a HandleUpdateFromUC entry
        /// and bumps the wait the same way, and any exception is logged rather than passed to the
        /// caller.
        /// </summary>
        public void EnqueueConnectionEvent(DateTimeOffset when, dbPacket packet)
        {
            try
            {
                if (!this.allowActionQueueAdding)
                {
                    Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, "Not allowed to enqueue connection event, user is probably being removed.");
                    return;
                }
                int newLength;
                lock (((ICollection)this.actionQueue).SyncRoot)
                {
                    if (!this.actionQueue.ContainsKey(when))
                    {
                        this.actionQueue.Add(when, new List<UserAction>());
                    }
                    this.actionQueue[when].Add(new UserAction(packet));
                    newLength = this.actionQueue.Count;
                }
                Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, string.Format("Queued connection event for {0}. Queue length is {1}", when, newLength));
                this.BumpQueueAt(when);
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception while enqueueing connection event: " + ex.ToString());
            }
        }

        /// <summary>
        /// The loop peeks the earliest entry under the lock and waits outside the lock until that
        /// entry is due or a bump arrives. After a bump it peeks again. After a timeout it removes
        /// the marked entry and runs it. Each action therefore runs on this thread, one at a time.
        /// </summary>
        private void processQueue()
        {
            try
            {
                // If a loop is already running for this instance, a second start is refused.
                if (Interlocked.CompareExchange(ref processingQueue, 1, 0) == 1)
                {
                    logError("Ignoring attempt to start another queue");
                    return;
                }

                int count = 0;
                // The loop continues while the user is not disposed, and either adding is allowed
                // or the last peek saw entries. After Dispose, remaining entries do not keep it
                // alive, because disposed is checked first.
                while (!disposed && (this.allowActionQueueAdding || count > 0))
                {
                    try
                    {
                        DateTimeOffset nextActionTime = DateTimeOffset.MaxValue;
                        UserAction nextAction = null;

                        // Empty lists at the head are discarded until a non-empty one is found.
                        // Its first entry is marked Processing but stays in the queue until it is
                        // due. If everything is empty, nextActionTime stays MaxValue and
                        // nextAction stays null.
                        lock (((ICollection)actionQueue).SyncRoot)
                        {
                            count = actionQueue.Count;
                            while (count > 0)
                            {
                                nextActionTime = actionQueue.Keys[0];
                                List<UserAction> nextActions = actionQueue[nextActionTime];
                                if (nextActions != null && nextActions.Count > 0)
                                {
                                    nextAction = nextActions[0];
                                    nextActions[0].Processing = true;
                                    break;
                                }
                                actionQueue.RemoveAt(0);
                                nextActionTime = DateTimeOffset.MaxValue;
                                count = actionQueue.Count;
                            }
                        }

                        TimeSpan until = nextActionTime - DateTimeOffset.UtcNow;
                        Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, string.Format("The next action is '{0}' at {1} (in {2})", nextAction, nextActionTime, until));
                        // A zero or negative wait means the entry is already due, so the wait is
                        // skipped and it runs at once.
                        if (TimeSpan.Zero < until)
                        {
                            // WaitOne rejects timeouts above Int32.MaxValue milliseconds. An empty
                            // queue gives MaxValue minus now, which always goes through this cap.
                            if (2147483647 < until.TotalMilliseconds)
                            {
                                until = new TimeSpan(2147483647);
                            }
                            Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, string.Format("Waiting {0} for the queue to be bumped", until));
                            try
                            {
                                // Every wait gets a fresh source, and the previous one is
                                // disposed. Clearing nextBump lets any bump time schedule a timer
                                // on the new source.
                                if (bumpQueue != null)
                                {
                                    bumpQueue.Dispose();
                                }
                                bumpQueue = new CancellationTokenSource();
                                nextBump = null;

                                if (bumpQueue != null)
                                {
                                    CancellationToken c = bumpQueue.Token;

                                    if (disposed)
                                    {
                                        break;
                                    }

                                    // True means the token was cancelled, either by a bump or by
                                    // Dispose. The source is then dropped, and while it is null,
                                    // BumpQueueAt only logs. The loop continues and peeks again.
                                    // False means the timeout passed, so the head entry is due and
                                    // falls through to run.
                                    if (bumpQueue.Token.WaitHandle.WaitOne(until))
                                    {
                                        if (disposed)
                                        {
                                            break;
                                        }

                                        nextBump = null;
                                        if (bumpQueue != null)
                                        {
                                            bumpQueue.Dispose();
                                            bumpQueue = null;
                                        }
                                        Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "The queue has been bumped. Re-checking queue");
                                        continue;
                                    }
                                }
                            }
                            catch (OperationCanceledException)
                            {
                                Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "The wait for an action was canceled");
                            }

                            if (disposed)
                            {
                                break;
                            }
                        }
                        // All entries at that due time marked Processing are removed, not only
                        // nextAction. The key is dropped if its list becomes empty. count is
                        // updated so the log and the loop condition see the new length.
                        if (nextAction != null)
                        {
                            lock (((ICollection)actionQueue).SyncRoot)
                            {
                                for (int a = actionQueue[nextActionTime].Count - 1; a >= 0; a--)
                                {
                                    if (actionQueue[nextActionTime][a].Processing)
                                    {
                                        actionQueue[nextActionTime].RemoveAt(a);
                                    }
                                }
                                if (actionQueue[nextActionTime].Count == 0)
                                {
                                    actionQueue.Remove(nextActionTime);
                                    count = actionQueue.Count;
                                }
                            }
                            // An UnstickCalls that comes due after all actions have gone is
                            // skipped rather than run.
                            if (UserActionName.UnstickCalls != nextAction.Name || 0 < CtiObject.Actions.Count)
                            {
                                Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, string.Format("Taking action {0}. Queue length is now {1}", nextAction, count));
                                this.doAction(nextAction);
                            }
                        }
                        else
                        {
                            // The queue was empty when peeked and the capped wait ran out, so the
                            // loop simply looks again.
                            Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, string.Format("No action was queued even after waiting {0}. Re-checking queue", until));
                        }
                    }
                    catch (Exception ex)
                    {
                        Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception while processing action queue: " + ex.ToString());
                    }
                }

                Engine.Log(TraceEventType.Information, 1000 + this.UserNumber, "The queue is complete or the user is disposed. Disposing of queue. Thread will exit");
                // Once the loop exits, the queue is set to null. Later IsQueued calls then fail
                // inside their try and return false.
                this.actionQueue = null;
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception while processing CTI Data Connector user queue: " + ex.ToString());
            }
        }

        /// <summary>
        /// Each action name maps to one handler, and all exceptions are logged here so the queue
        /// thread keeps going. UpdateStatus sends CtiObject as the obj parameter with no response
        /// expected, and its result is not used.
        /// </summary>
        private void doAction(UserAction action)
        {
            try
            {
                if (action == null)
                {
                    logError("Cannot do null action");
                    return;
                }

                switch (action.Name)
                {
                    case UserActionName.GetWebServiceUrl:
                        this.getWebServiceUrl();
                        break;
                    case UserActionName.ReadSettings:
                        this.readSettings();
                        break;
                    case UserActionName.ReadCommands:
                        this.readCommands();
                        break;
                    case UserActionName.UnstickCalls:
                        this.unstickCalls();
                        break;
                    case UserActionName.UpdateStatus:
                        var result = doWebRequest("UpdateStatus", true, "obj", this.CtiObject, false).Item2;
                        break;
                    case UserActionName.HandleUpdateFromUC:
                        processUpdateFromUC(action.Packet);
                        break;
                    case UserActionName.Nothing:
                        Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "Nop");
                        break;
                }
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception while doing CTI Data Connector user action: " + ex.ToString());
            }
        }

        /// <summary>
        /// Every action whose HasFailed is true is removed by its call id. Only when none failed
        /// and actions remain does this method requeue itself for 1 second later. When at least one
        /// was removed, it does not requeue itself here.
        /// </summary>
        private void unstickCalls()
        {
            try
            {
                string[] CallIds = this.CtiObject.Actions.Where(a => a.HasFailed()).Select(a => a.Call.CallId).ToArray();
                foreach (string CallId in CallIds)
                {
                    this.CtiObject.RemoveAction(CallId);
                }
                if (CallIds == null || CallIds.Length == 0)
                {
                    if (this.CtiObject.Actions.Count > 0)
                    {
                        this.EnqueueAction(DateTimeOffset.UtcNow.AddMilliseconds(1000), UserActionName.UnstickCalls);
                    }
                }
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception while unsticking CTI Data Connector user calls: " + ex.ToString());
            }
        }

        public void BumpQueueAt(DateTimeOffset time)
        {
            // The queue thread disposes and replaces the source as it runs: it is read once, and a bump of one it has
            // just disposed is dropped.
            CancellationTokenSource bump = this.bumpQueue;
            // With no source, nothing is waiting that could be woken, so the request is only
            // logged.
            if (bump != null)
            {
                // Only a time earlier than the bump already scheduled is accepted. Example: a bump
                // is set for now+5s. A request for now+2s calls CancelAfter(2s), which replaces
                // the earlier timer, while a request for now+8s is ignored. A time at or before
                // now cancels at once and leaves nextBump unchanged.
                if (!this.nextBump.HasValue || this.nextBump.Value > time)
                {
                    TimeSpan until = time - DateTimeOffset.UtcNow;
                    if (until.Ticks <= 0)
                    {
                        Engine.Log(TraceEventType.Verbose, 1000 + UserNumber, string.Format("Bumping queue now, bump was needed {0} ago", until));
                        try { bump.Cancel(); } catch (ObjectDisposedException) { }
                    }
                    else
                    {
                        nextBump = time;
                        Engine.Log(TraceEventType.Verbose, 1000 + UserNumber, string.Format("Bumping queue in {0}", until));
                        try { bump.CancelAfter(until); } catch (ObjectDisposedException) { }
                    }
                }
                else
                {
                    Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, string.Format("Not rescheduling queue bump to {0} as next bump is already happening at {1}", time, nextBump));
                }
            }
            else
            {
                Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "Can't schedule bump as queue isn't waiting");
            }
        }

        /// <summary>
        /// A null result is logged as "no connection". Success or Pending counts as a normal reply,
        /// and anything else is logged as a failure with the result XML.
        /// </summary>
        private static void logResult(string command, dbResult result)
        {
            try
            {
                if (result == null)
                {
                    Engine.Log(TraceEventType.Warning, 3, "Could not find a connection to " + command);
                }
                else if (result.Success || result.Pending)
                {
                    Engine.Log(TraceEventType.Verbose, 3, command + " returned: " + result.OuterXml);
                }
                else
                {
                    Engine.Log(TraceEventType.Warning, 3, command + " failed: " + result.OuterXml);
                }
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 3, string.Format("Cannot log result of '{0}' = '{1}': ", command, result) + ex.ToString());
            }
        }

        /// <summary>
        /// step records the last stage reached, so the exception log names where a dial failed. The
        /// command counts as processed only when a dial was tried, or when an exception occurred.
        /// </summary>
        private void processDial(CdcCommand command)
        {
            string step = "start";
            try
            {
                bool dial = true;
                if (this.CtiObject == null || this.CtiObject.Actions == null)
                {
                    Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, "Cannot check for existing dial command because the user has no CTI object / actions");
                }
                else
                {
                    step = "enum existing actions";
                    // Any existing action whose dialed number equals the requested number,
                    // ignoring case, blocks the dial, unless that action is a hangup. The command
                    // then stays unprocessed and is re-examined if the next poll returns it again.
                    foreach (Action action in this.CtiObject.Actions)
                    {
                        step = "get existing call";
                        Call call = action.Call;
                        if (call == null)
                        {
                            Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, "Cannot check existing action because the call is null");
                        }
                        else
                        {
                            step = "get existing dialed number";
                            TelNumber dialedNumber = call.DialedNumber;
                            if (dialedNumber == null)
                            {
                                Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, "Cannot check existing action because the dialed number is null");
                            }
                            else
                            {
                                step = "get existing tel";
                                if (dialedNumber.Number == null)
                                {
                                    Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, "Cannot check existing action because the dialed number tel is null");
                                }
                                else
                                {
                                    step = "test existing tel and perform code";
                                    if (dialedNumber.Number.Equals(command.Number, StringComparison.OrdinalIgnoreCase) && action.Perform != CdcEnums.Action.ACTION_HANGUPCALL)
                                    {
                                        Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, string.Format("Ignoring dial command because there is already an action where {0} is the dialed number", command.Number));
                                        dial = false;
                                    }
                                }
                            }
                        }
                    }
                }
                if (dial)
                {
                    step = "create call packet";
                    dbPacket dialPacket = new dbPacket();
                    step = "set destination";
                    dialPacket.set_Value("Destination", null, command.Number);
                    step = "set id";
                    dialPacket.set_Value("Id", null, this.UCDeviceIdentifier);
                    step = "generate guids";
                    string newConnId = Guid.NewGuid().ToString();
                    string newCallId = Guid.NewGuid().ToString();

                    Action exist = null;
                    bool foundDialtone = false;

                    // The first action that is not incoming and is in the DIALTONE state is
                    // reused. Its connection and call ids replace the new GUIDs, so MAKECALL
                    // carries no new ids. The existing call-info entry for that call id is updated
                    // in place.
                    step = "enumerate actions";
                    foreach (Action action in this.CtiObject.Actions)
                    {
                        if (CallType.CALLTYPE_INCOMING != action.Call.CallDirection && "DIALTONE".Equals(action.GalnotecState, StringComparison.OrdinalIgnoreCase))
                        {
                            step = "use existing ids";
                            newConnId = action.GalnotecConnId;
                            newCallId = action.Call.GalnotecCallId;
                            exist = action;
                            foundDialtone = true;

                            step = "update CTI call info";
                            Engine.UCCallInfo[newCallId].CalledTel = command.Number;
                            Engine.UCCallInfo[newCallId].CallerTel = this.User;
                            // A number longer than 4 characters counts as external. Example:
                            // "1234" is internal and "12345" is external.
                            Engine.UCCallInfo[newCallId].External = command.Number.Length > 4;

                            Engine.Log(TraceEventType.Information, 1000 + this.UserNumber, String.Format("Dial command will happen on the existing DIALTONE connection '{0}'/#{1}", newConnId, action.Call.CallId));
                            break;
                        }
                    }

                    // With no dialtone action, the fresh GUIDs are sent as NewCallId and
                    // NewConnectionId, and a call-info entry is registered under the new call id.
                    if (exist == null)
                    {
                        step = "use new ids";
                        dialPacket.set_Value("NewCallId", null, newCallId);
                        dialPacket.set_Value("NewConnectionId", null, newConnId);

                        step = "create new CTI call info";
                        UCCallInfo info = new UCCallInfo();
                        info.Id = newCallId;
                        info.CalledTel = command.Number;
                        info.CallerTel = this.User;
                        info.Start = DateTimeOffset.UtcNow;
                        info.External = command.Number.Length > 4;
                        Engine.UCCallInfo.Add(newCallId, info);
                    }

                    step = "sending command";
                    Engine.Log(TraceEventType.Information, 3, String.Format("Session.dbCommand({0}, {1}, {2})...", "DEVICE", "MAKECALL", dialPacket.DebugOutput()));
                    dbResult r = this.ucSession.dbCommand("DEVICE", "MAKECALL", dialPacket);
                    logResult("Dial", r);

                    // On success or pending, a new action is built only if no dialtone action was
                    // reused. Both paths then get the dialed number, the object fields, the
                    // dialing perform and the PENDING state. On failure, the call-info entry keyed
                    // by newCallId is removed.
                    step = "test result";
                    if (r.Success || r.Pending)
                    {
                        if (exist == null)
                        {
                            step = "create new action";
                            exist = new Action();

                            step = "setting new action call id";
                            // The local call id comes from the CTI object's counter. It is
                            // separate from the GUID sent to the UC session.
                            exist.Call.CallId = this.CtiObject.GetNextCallId();

                            step = "setting new action CTI ids";
                            exist.Call.GalnotecCallId = newCallId;
                            exist.GalnotecConnId = newConnId;
                            exist.Start = DateTimeOffset.UtcNow;

                            step = "setting new action direction";
                            exist.Call.CallDirection = CallType.CALLTYPE_OUTGOING;
                        }

                        step = "setting new action Salesforce number";
                        exist.Call.DialedSFNumber = command.Number;

                        step = "setting new action dialed number";
                        exist.Call.DialedNumber = new TelNumber()
                        { Number = command.Number };

                        if (command.ObjectId == null)
                        {
                            Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, "Cannot set new action object because object id is null");
                        }
                        else
                        {
                            step = "testing object id";
                            // An object id starting with "003" (case-sensitive) or "00q" (any
                            // case) fills the Who fields. Any other id fills the What fields.
                            if (command.ObjectId.StartsWith("003") || command.ObjectId.StartsWith("00q", StringComparison.OrdinalIgnoreCase))
                            {
                                step = "setting new action person";

                                exist.Call.WhoId = command.ObjectId;
                                exist.Call.WhoName = command.ObjectName;
                                exist.Call.WhoType = command.ObjectType;
                            }
                            else
                            {
                                step = "setting new action company";
                                exist.Call.WhatId = command.ObjectId;
                                exist.Call.WhatName = command.ObjectName;
                                exist.Call.WhatType = command.ObjectType;
                            }
                        }

                        step = "setting new action perform";
                        exist.Perform = CdcEnums.Action.ACTION_DIALINGCALL;
                        exist.GalnotecState = "PENDING";

                        if (this.CtiObject.Actions == null)
                        {
                            Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, "Cannot append new call because actions is null");
                        }
                        else if (!foundDialtone)
                        {
                            step = "appending action";
                            Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, string.Format("Creating a new action for this dial-pending call {0}/{1}", exist.Call.CallId, exist.Call.GalnotecCallId));
                            this.CtiObject.AddAction(exist);
                            step = "add pending call";
                            Engine.AddPendingCall(this.UCDeviceIdentifier, command.Number, exist.Call.GalnotecCallId, newConnId, this.User);
                        }
                        else
                        {
                            step = "updating action";
                            Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, string.Format("Updated existing dialtone action for this dial-pending call {0}/{1}", exist.Call.CallId, exist.Call.GalnotecCallId));
                            this.CtiObject.OnActionsChanged();
                        }
                    }
                    else
                    {
                        Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, "Dial failed.");
                        Engine.UCCallInfo.Remove(newCallId);
                    }
                }
                command.Processed = dial;
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception while processing CTI Data Connector user dial " + step + ": " + ex.ToString());
                // A command that threw is marked processed, so its id is remembered and it is not
                // run again.
                command.Processed = true;
            }
        }

        /// <summary>
        /// Only entries not marked Processing count. The action now running does not block queuing
        /// a fresh copy of itself, and this is how readCommands and readSettings can requeue. Any
        /// exception makes it return false.
        /// </summary>
        public bool IsQueued(UserActionName action)
        {
            try
            {
                lock (((ICollection)this.actionQueue).SyncRoot)
                {
                    foreach (List<UserAction> actions in this.actionQueue.Values)
                    {
                        if (actions != null)
                        {
                            foreach (UserAction uact in actions)
                            {
                                if (uact != null)
                                {
                                    if (uact.Name.Equals(action) && !uact.Processing)
                                    {
                                        Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, string.Format("{0} is queued (and not processing)", uact));
                                        return true;
                                    }
                                }
                            }
                        }
                    }
                }
                Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, string.Format("{0} is not queued (or is processing)", action));
                return false;
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception searching queue: " + ex.ToString());
                return false;
            }
        }

        /// <summary>
        /// The command is marked processed before anything is sent, so it is never retried. Each
        /// matching action is handled. A held one gets UNHOLD on its connection, a dialing one gets
        /// ANSWER, and any other state is only logged.
        /// </summary>
        private void processAnswer(CdcCommand command)
        {
            try
            {
                command.Processed = true;
                foreach (Action action in CtiObject.Actions)
                {
                    if (action.Call.CallId.Equals(command.CallId, StringComparison.OrdinalIgnoreCase))
                    {
                        if (action.Perform == CdcEnums.Action.ACTION_HOLDCALL)
                        {
                            Engine.Log(TraceEventType.Information, (int)Engine.LogLevel.Calls, string.Format("User {0} Unhold", this.UCDeviceIdentifier));
                            string connectionId = action.GalnotecConnId;

                            dbResult r = null;
                            // UNHOLD goes through checkResult, so a NOTHOSTED reply turns the
                            // action into a hangup. The ANSWER path below does not check its
                            // result.
                            if (connectionId != null)
                            {
                                dbPacket unhold = new dbPacket();
                                unhold.set_Value("Id", null, connectionId);
                                Engine.Log(TraceEventType.Information, 3, String.Format("Session.dbCommand({0}, {1}, {2})...", "CONNECTION", "UNHOLD", unhold.DebugOutput()));
                                r = this.ucSession.dbCommand("CONNECTION", "UNHOLD", unhold);
                                logResult("Unhold", r);
                                checkResult(r, action);
                            }
                            else
                            {
                                Engine.Log(TraceEventType.Error, (int)Engine.LogLevel.Calls, "Cannot Unhold without a Held/HeldXfer connection");
                            }
                        }
                        else if (action.Perform == CdcEnums.Action.ACTION_DIALINGCALL)
                        {
                            dbResult r = null;
                            dbPacket answer = new dbPacket();
                            answer.set_Value("Id", null, action.GalnotecConnId);
                            Engine.Log(TraceEventType.Information, 3, String.Format("Session.dbCommand({0}, {1}, {2})...", "CONNECTION", "ANSWER", answer.DebugOutput()));
                            r = this.ucSession.dbCommand("CONNECTION", "ANSWER", answer);
                            logResult("Answer", r);
                        }
                        else
                        {
                            Engine.Log(TraceEventType.Error, (int)Engine.LogLevel.Calls, "Cannot Answer without a Ringing connection");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception while processing CTI Data Connector user answer: " + ex.ToString());
            }
        }

        /// <summary>
        /// Entries are listed under their due time, with a " (processing)" marker where set. The
        /// total line is inserted at the front after all entries are counted. The "in" figure is
        /// now minus the due time. Any exception gives an empty string.
        /// </summary>
        public string GetQueueDebugString()
        {
            try
            {
                StringBuilder sb = new StringBuilder();

                lock (((ICollection)actionQueue).SyncRoot)
                {
                    int count = 0;
                    foreach (DateTimeOffset key in this.actionQueue.Keys)
                    {
                        TimeSpan timeUntil = DateTimeOffset.UtcNow - key;
                        sb.AppendLine(string.Format("        {0} (in {1:#\\m;-#\\m;''}{2:s\\.ff\\s}):", key, timeUntil.Minutes, timeUntil));
                        foreach (UserAction uact in this.actionQueue[key])
                        {
                            sb.AppendLine(string.Format("            {0}{1}", uact.Name, uact.Processing ? " (processing)" : ""));
                            count++;
                        }
                    }
                    sb.Insert(0, string.Format("    {0} queued actions...\r\n", count));
                }

                return sb.ToString();
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Error, 7, string.Concat(new object[]
                {
                    "Could not create debug string for user #",
                    this.UserNumber,
                    "'s action queue: ",
                    ex.ToString()
                }));
                return "";
            }
        }

        /// <summary>
        /// Only a NOTHOSTED error code has an effect. The action becomes a hangup with HangupTime
        /// set 55 seconds before now, and the change event is raised. An action already hanging up
        /// only raises the event. Every other result is ignored.
        /// </summary>
        private void checkResult(dbResult result, Action action)
        {
            if ("NOTHOSTED".Equals(result.ErrorCode, StringComparison.OrdinalIgnoreCase))
            {
                if (CdcEnums.Action.ACTION_HANGUPCALL != action.Perform)
                {
                    Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, "Faking hangup of unhosted action #" + action.Call.CallId);
                    action.Perform = CdcEnums.Action.ACTION_HANGUPCALL;
                    Call call = action.Call;
                    DateTimeOffset now = DateTimeOffset.UtcNow;
                    now = now.AddSeconds(-55.0);
                    call.HangupTime = now.ToString();
                    this.CtiObject.OnActionsChanged();
                }
                else
                {
                    this.CtiObject.OnActionsChanged();
                }
            }
        }

        /// <summary>
        /// Every action whose local call id matches is sent HANGUP on its connection id. The
        /// command is marked processed only if some action matched. readCommands handles the
        /// unmatched case.
        /// </summary>
        private void processHangup(CdcCommand command)
        {
            try
            {
                foreach (Action action in CtiObject.Actions)
                {
                    if (action.Call.CallId.Equals(command.CallId, StringComparison.OrdinalIgnoreCase))
                    {
                        command.Processed = true;
                        string callId = action.Call.GalnotecCallId;
                        dbPacket hangup = new dbPacket();
                        hangup.set_Value("Id", null, action.GalnotecConnId);
                        Engine.Log(TraceEventType.Information, 3, String.Format("Session.dbCommand({0}, {1}, {2})...", "CONNECTION", "HANGUP", hangup.DebugOutput()));
                        dbResult r = this.ucSession.dbCommand("CONNECTION", "HANGUP", hangup);
                        logResult("Hangup", r);
                        checkResult(r, action);
                    }
                }
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception while processing CTI Data Connector user hangup: " + ex.ToString());
                command.Processed = true;
            }
        }

        /// <summary>
        /// This is local only. The action is removed from the CTI object and nothing is sent to the
        /// UC session. The command is marked processed even if no action matched.
        /// </summary>
        private void processTerminate(CdcCommand command)
        {
            try
            {
                command.Processed = true;
                Engine.Log(TraceEventType.Information, 1000 + this.UserNumber, string.Format("Will forget mirage call {0}. Action count before processing: {1}", command.CallId, CtiObject.Actions.Count));
                this.CtiObject.RemoveAction(command.CallId);
                Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, string.Format("Action count after processing: {0}", CtiObject.Actions.Count));
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception while processing CTI Data Connector user terminate: " + ex.ToString());
            }
        }

        /// <summary>
        /// Only the first matching action in the CONNECTED state is put on hold. If none qualifies,
        /// the error is logged and the command is still marked processed, so it is not retried.
        /// </summary>
        private void processHold(CdcCommand command)
        {
            try
            {
                foreach (Action action in CtiObject.Actions)
                {
                    if (action.Call.CallId.Equals(command.CallId, StringComparison.OrdinalIgnoreCase))
                    {
                        if ("CONNECTED".Equals(action.GalnotecState, StringComparison.OrdinalIgnoreCase))
                        {
                            command.Processed = true;
                            dbPacket hold = new dbPacket();
                            hold.set_Value("Id", null, action.GalnotecConnId);
                            Engine.Log(TraceEventType.Information, 3, String.Format("Session.dbCommand({0}, {1}, {2})...", "CONNECTION", "HOLD", hold.DebugOutput()));
                            dbResult r = this.ucSession.dbCommand("CONNECTION", "HOLD", hold);
                            logResult("Hold", r);
                            checkResult(r, action);
                            break;
                        }
                    }
                }
                if (!command.Processed)
                {
                    Engine.Log(TraceEventType.Error, (int)Engine.LogLevel.Calls, "Cannot Hold without a Connected connection");
                    command.Processed = true;
                }
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception while processing CTI Data Connector user hold: " + ex.ToString());
                command.Processed = true;
            }
        }

        /// <summary>
        /// This follows the same pattern as processHold. The first matching CONNECTED action gets
        /// SETUPTRANSFER with the command's number as Destination. If none qualifies, the command
        /// is still marked processed.
        /// </summary>
        private void processSetupTransfer(CdcCommand command)
        {
            try
            {
                foreach (Action action in CtiObject.Actions)
                {
                    if (action.Call.CallId.Equals(command.CallId, StringComparison.OrdinalIgnoreCase))
                    {
                        if ("CONNECTED".Equals(action.GalnotecState, StringComparison.OrdinalIgnoreCase))
                        {
                            command.Processed = true;
                            dbResult r = null;
                            dbPacket hold = new dbPacket();
                            hold.set_Value("Id", null, action.GalnotecConnId);
                            hold.set_Value("Destination", null, command.Number);
                            Engine.Log(TraceEventType.Information, 3, String.Format("Session.dbCommand({0}, {1}, {2})...", "CONNECTION", "SETUPTRANSFER", hold.DebugOutput()));
                            r = this.ucSession.dbCommand("CONNECTION", "SETUPTRANSFER", hold);
                            logResult("Setup Transfer", r);
                            checkResult(r, action);
                            break;
                        }
                    }
                }
                if (!command.Processed)
                {
                    Engine.Log(TraceEventType.Error, (int)Engine.LogLevel.Calls, "Cannot Begin Transfer without a Connected connection");
                    command.Processed = true;
                }
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception while processing CTI Data Connector user setup transfer: " + ex.ToString());
                command.Processed = true;
            }
        }

        /// <summary>
        /// The target action must be RINGBACK, CONNECTED, HELD or HELDXFER. Its partner is the
        /// first action with the same UC call id whose perform is transfer. TRANSFERCOMPLETE sends
        /// the target as Id and the partner's connection as ConsultId. Without a match or a
        /// partner, the command stays unprocessed, so a later poll may retry it.
        /// </summary>
        private void processCompleteTransfer(CdcCommand command)
        {
            try
            {
                using (List<Action>.Enumerator enumerator = this.CtiObject.Actions.GetEnumerator())
                {
                    while (enumerator.MoveNext())
                    {
                        Action existingAction = enumerator.Current;
                        if (existingAction.Call.CallId.Equals(command.CallId, StringComparison.OrdinalIgnoreCase))
                        {
                            string callId = existingAction.Call.GalnotecCallId;
                            string state = existingAction.GalnotecState.ToUpperInvariant();
                            if (!(state == "RINGBACK") && !(state == "CONNECTED") && !(state == "HELD") && !(state == "HELDXFER"))
                            {
                                Engine.Log(TraceEventType.Error, (int)Engine.LogLevel.Calls, "Cannot End Transfer without a Ringback/Connected/Held/HeldXfer connection");
                            }
                            else
                            {
                                string otherConnId = (from a in this.CtiObject.Actions
                                                      where a.Call.GalnotecCallId.Equals(existingAction.Call.GalnotecCallId, StringComparison.OrdinalIgnoreCase) && CdcEnums.Action.ACTION_TRANSFERCALL == a.Perform
                                                      select a.GalnotecConnId).FirstOrDefault();
                                if (otherConnId == null)
                                {
                                    Engine.Log(TraceEventType.Warning, (int)Engine.LogLevel.Calls, "Cannot End Transfer without a Transfering connection.");
                                }
                                else
                                {
                                    command.Processed = true;
                                    dbResult r = null;
                                    dbPacket hold = new dbPacket();
                                    hold.set_Value("Id", null, existingAction.GalnotecConnId);
                                    hold.set_Value("ConsultId", null, otherConnId);
                                    Engine.Log(TraceEventType.Information, 3, String.Format("Session.dbCommand({0}, {1}, {2})...", "CONNECTION", "TRANSFERCOMPLETE", hold.DebugOutput()));
                                    r = this.ucSession.dbCommand("CONNECTION", "TRANSFERCOMPLETE", hold);
                                    logResult("Complete Transfer", r);
                                    checkResult(r, existingAction);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception while processing CTI Data Connector user complete transfer: " + ex.ToString());
                command.Processed = true;
            }
        }

        /// <summary>
        /// Only CONNECTED or HELD actions are transferred blind to the command's number. Any other
        /// state returns at once without marking the command, so it may be retried on a later poll.
        /// </summary>
        private void processOneStepTransfer(CdcCommand command)
        {
            try
            {
                foreach (Action action in CtiObject.Actions)
                {
                    if (action.Call.CallId.Equals(command.CallId, StringComparison.OrdinalIgnoreCase))
                    {
                        string state = action.GalnotecState.ToUpperInvariant();
                        if (state == "CONNECTED" || state == "HELD")
                        {
                            command.Processed = true;
                        }
                        else
                        {
                            Engine.Log(TraceEventType.Error, (int)Engine.LogLevel.Calls, "Cannot Transfer without a Connected/Held connection");
                            return;
                        }
                        dbResult r = null;
                        dbPacket hold = new dbPacket();
                        hold.set_Value("Id", null, action.GalnotecConnId);
                        hold.set_Value("Destination", null, command.Number);
                        Engine.Log(TraceEventType.Information, 3, String.Format("Session.dbCommand({0}, {1}, {2})...", "CONNECTION", "TRANSFERBLIND", hold.DebugOutput()));
                        r = this.ucSession.dbCommand("CONNECTION", "TRANSFERBLIND", hold);
                        logResult("Complete Transfer", r);
                        checkResult(r, action);
                    }
                }
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception while processing CTI Data Connector user one step transfer: " + ex.ToString());
                command.Processed = true;
            }
        }

        /// <summary>
        /// Each poll first checks how late it is, then fetches and runs commands, then schedules
        /// the next poll. Rescheduling happens even when the fetch fails, as long as a URL is set.
        /// </summary>
        private void readCommands()
        {
            try
            {
                long ticks = Stopwatch.GetTimestamp();

                // The time since the last poll is compared with 1.5 times the interval. Example:
                // with a 1500 ms interval, a 2400 ms gap is over the 2250 ms limit and is logged
                // as 160.00%.
                if (this.lastReadCommandsTicks > 0 && ticks - this.lastReadCommandsTicks > this.maxReadCommandsTicksDelta)
                {
                    double deltaPercent = (ticks - lastReadCommandsTicks) / (readCommandsInterval * stopWatchTicksPerMs) * 100.0;
                    Engine.Log(TraceEventType.Error, 1000 + this.UserNumber, string.Format("ReadCommands timer is running slow: {0:F2} ms ({1:F2}%)", (ticks - lastReadCommandsTicks)/ stopWatchTicksPerMs, deltaPercent));
                }
                lastReadCommandsTicks = ticks;

                var result = doWebRequest("ReadCommands");
                string commandsResponse = result.Item1;
                var error = result.Item2;
                if (!string.IsNullOrEmpty(commandsResponse))
                {
                    if (string.IsNullOrEmpty(error))
                    {
                        List<CdcCommand> commands = JsonConvert.DeserializeObject<List<CdcCommand>>(commandsResponse);
                        // An empty command list means the server holds nothing pending, so the
                        // memory of processed ids is cleared. A null list is not cleared.
                        if (commands?.Count == 0)
                        {
                            Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "Clearing processed commands");
                            this.ProcessedCommands.Clear();
                        }

                        foreach (CdcCommand subcommand in commands)
                        {
                            try
                            {
                                // Created is read as UTC and shifted by serverDeltaSeconds into
                                // local time. Commands more than 8 seconds old are skipped.
                                // Example: with a delta of 2, a command created at 10:00:05 server
                                // time seen at 10:00:16 local is 9 seconds old and is ignored.
                                subcommand.LocalCreated = DateTimeOffset.Parse(subcommand.Created, null, System.Globalization.DateTimeStyles.AssumeUniversal).AddSeconds(this.serverDeltaSeconds);
                                double ageSec = DateTimeOffset.UtcNow.Subtract(subcommand.LocalCreated).TotalSeconds;
                                if (ageSec > 8)
                                {
                                    Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, string.Format("Ignoring {0}s old command", ageSec));
                                }
                                else if (this.ProcessedCommands.Contains(subcommand.CommandId))
                                {
                                    Engine.Log(TraceEventType.Information, 1000 + this.UserNumber, string.Format("Ignoring command {0} because it has already been processed", subcommand.CommandId));
                                }
                                else
                                {
                                    switch (subcommand.Perform)
                                    {
                                        case CdcEnums.Command.COMMAND_REFRESHSETTINGS:
                                            Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "Refresh settings commanded");
                                            subcommand.Processed = true;
                                            if (!IsQueued(UserActionName.ReadSettings))
                                            {
                                                this.EnqueueAction(DateTimeOffset.UtcNow, UserActionName.ReadSettings);
                                            }
                                            break;
                                        case CdcEnums.Command.COMMAND_DIAL:
                                            Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "Dial commanded");
                                            processDial(subcommand);
                                            break;
                                        case CdcEnums.Command.COMMAND_ANSWER:
                                            Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "Answer commanded");
                                            processAnswer(subcommand);
                                            break;
                                        case CdcEnums.Command.COMMAND_HANGUP:
                                            Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "Hangup commanded");
                                            processHangup(subcommand);
                                            // If no action matched the hangup, a local hangup
                                            // action is made for that call id, with HangupTime 50
                                            // seconds before now. The command is marked processed.
                                            if (!subcommand.Processed)
                                            {
                                                subcommand.Processed = true;
                                                logError(string.Format("Hangup commanded for unknown action {0}. Forcing new hangup action.", subcommand.CallId));
                                                Action exist = new Action();
                                                exist.Call.CallId = subcommand.CallId;
                                                exist.Perform = CdcEnums.Action.ACTION_HANGUPCALL;
                                                exist.Call.HangupTime = DateTimeOffset.UtcNow.AddSeconds(-50).ToString();
                                                Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, string.Format("Creating a new action for this unknown call {0}/null", subcommand.CallId));
                                                this.CtiObject.AddAction(exist);
                                            }
                                            break;
                                        case CdcEnums.Command.COMMAND_TERMINATE:
                                            Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "Terminate commanded");
                                            processTerminate(subcommand);
                                            break;
                                        case CdcEnums.Command.COMMAND_HOLD:
                                            Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "Hold commanded");
                                            processHold(subcommand);
                                            break;
                                        case CdcEnums.Command.COMMAND_SETUPTRANSFER:
                                            Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "Setup transfer commanded");
                                            processSetupTransfer(subcommand);
                                            break;
                                        case CdcEnums.Command.COMMAND_COMPLETETRANSFER:
                                            Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "Complete transfer commanded");
                                            processCompleteTransfer(subcommand);
                                            break;
                                        case CdcEnums.Command.COMMAND_ONESTEPTRANSFER:
                                            Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "One step transfer commanded");
                                            processOneStepTransfer(subcommand);
                                            break;
                                        default:
                                            break;
                                    }
                                    // Only processed ids are remembered. Unprocessed commands are
                                    // looked at again if a later poll returns them within the
                                    // 8-second window.
                                    if (subcommand.Processed)
                                    {
                                        this.ProcessedCommands.Add(subcommand.CommandId);
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception processing web command: " + ex.ToString());
                            }
                        }
                    }
                    else
                    {
                        Engine.Log(TraceEventType.Error, 1000 + this.UserNumber, "Could not read commands: " + error);
                    }
                }
                else
                {
                    logError("No response to ReadCommands");
                }

                // Pending ReadCommands entries are removed first, so exactly one future poll is
                // left. If the URL is empty, no poll is scheduled, and polling stops until the URL
                // setter queues ReadSettings again.
                if (!string.IsNullOrEmpty(CdcWebServiceUrl) )
                {
                    this.RemoveQueuedActions(UserActionName.ReadCommands);
                    this.EnqueueAction(DateTimeOffset.UtcNow.AddMilliseconds(this.readCommandsInterval), UserActionName.ReadCommands);
                }
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception while reading CTI Data Connector user commands: " + ex.ToString());
            }
        }

        /// <summary>
        /// The State value is read only for the log line. A packet without Values\State throws
        /// before UpdateAction and is only logged.
        /// </summary>
        private void processUpdateFromUC(dbPacket packet)
        {
            try
            {
                string connectionId = packet.Id;
                string newState = packet.get_Value("Values\\State", null).ToString();
                Engine.Log(TraceEventType.Information, 1000 + this.UserNumber, String.Format("Connection '{0}' updated. State is '{1}'", connectionId, newState));
                CtiObject.UpdateAction(packet);
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Error, 1000 + this.UserNumber, "Exception handling CTI Data Connector user update from UC: " + ex.ToString());
            }
        }

        /// <summary>
        /// Settings are replaced as a whole only when the request succeeds with a non-empty body.
        /// Otherwise the old dictionary stays. If filling throws, for example on a duplicate key,
        /// the entries added so far are kept and ReadSettings retries in 10 seconds.
        /// </summary>
        private void readSettings()
        {
            try
            {
                if (!string.IsNullOrEmpty(CdcWebServiceUrl))
                {
                    Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "Reading settings");
                    var result = doWebRequest("ReadSettings");
                    if (string.IsNullOrEmpty(result.Item2))
                    {
                        string settingsResponse = result.Item1;
                        if (!string.IsNullOrEmpty(settingsResponse))
                        {
                            this.settings = new Dictionary<string, string>();

                            List<CdcSetting> settingsSettings = JsonConvert.DeserializeObject<List<CdcSetting>>(settingsResponse);
                            foreach (CdcSetting setting in settingsSettings)
                            {
                                this.settings.Add(setting.Key, setting.Value);
                            }
                        }
                        else
                        {
                            Engine.Log(TraceEventType.Information, 1000 + this.UserNumber, "Failed to read any settings. Continuing to use old settings.");
                        }
                    }
                    else
                    {
                        Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, "Failed to read settings. Continuing to use old settings. Error: " + result.Item2);
                    }

                    // The delta is measured from the servertimestamp setting, which is read as
                    // UTC. It is also copied to the CTI object, which keeps its own
                    // ServerDeltaSeconds.
                    if (settings?.ContainsKey("servertimestamp") ?? false)
                    {
                        this.serverDeltaSeconds = DateTimeOffset.UtcNow.Subtract(DateTimeOffset.Parse(this.settings["servertimestamp"], null, System.Globalization.DateTimeStyles.AssumeUniversal)).TotalSeconds;
                        CtiObject.ServerDeltaSeconds = serverDeltaSeconds;
                        Engine.Log(TraceEventType.Information, 1000 + this.UserNumber, string.Format("Server delta is about {0:F1} ms", serverDeltaSeconds * 1000.0));
                    }

                    RemoveQueuedActions(UserActionName.ReadCommands);
                    if (this.settings?.ContainsKey("/reqExpertSettings/reqTAPILINKWSPollInterval") ?? false)
                    {
                        // The poll interval comes from this setting as milliseconds, or defaults
                        // to 1500. A value that cannot be parsed throws into the catch, which
                        // schedules another ReadSettings.
                        this.readCommandsInterval = double.Parse(this.settings["/reqExpertSettings/reqTAPILINKWSPollInterval"]);
                    }
                    else
                    {
                        this.readCommandsInterval = 1500;
                    }
                    maxReadCommandsTicksDelta = (long) (readCommandsInterval * 1.5 * stopWatchTicksPerMs);

                    Engine.Log(TraceEventType.Information, 1000 + this.UserNumber, string.Format("Command polling interval is {0}ms, max is {1:F2}ms", readCommandsInterval, readCommandsInterval * 1.5));

                    // The first poll is due one interval from now. If no UpdateStatus is waiting,
                    // OnActionsChanged is called to force an initial status report.
                    if (!string.IsNullOrEmpty(CdcWebServiceUrl))
                    {
                        RemoveQueuedActions(UserActionName.ReadCommands);
                        this.EnqueueAction(DateTimeOffset.UtcNow.AddMilliseconds(readCommandsInterval), UserActionName.ReadCommands);
                        if (!IsQueued(UserActionName.UpdateStatus))
                        {
                            Engine.Log(TraceEventType.Information, 1000 + this.UserNumber, "Forcing initial status...");
                            this.CtiObject.OnActionsChanged();
                        }
                    }
                }
                else
                {
                    // Without a URL, pending ReadCommands entries are removed, so no polling
                    // happens.
                    RemoveQueuedActions(UserActionName.ReadCommands);
                }
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Error, 1000 + this.UserNumber, "Exception reading CTI Data Connector user settings: " + ex.ToString());
                if (!IsQueued(UserActionName.ReadSettings))
                {
                    EnqueueAction(DateTimeOffset.UtcNow.AddMilliseconds(10000), UserActionName.ReadSettings);
                }
            }
        }

        /// <summary>
        /// The URL is asked from the switch web service, and the response body is a JSON string
        /// that is deserialized. Success returns without a retry. An empty reply blanks the URL and
        /// retries in 10 seconds. An exception falls back to lastKnownGoodUrl and also retries in
        /// 10 seconds.
        /// </summary>
        private void getWebServiceUrl()
        {
            try
            {
                Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, "Getting web service url");
                var result = doWebRequest("GtAdU", false, null, null, false);
                string cdcWebServiceUrlThis = result.Item1;
                if (string.IsNullOrEmpty(cdcWebServiceUrlThis))
                {
                    logError("Did not retrieve a url from the switch. Will retry in 10 seconds...");
                    CdcWebServiceUrl = string.Empty;
                }
                else
                {
                    CdcWebServiceUrl = JsonConvert.DeserializeObject<string>(cdcWebServiceUrlThis);
                    return;
                }
                if (!IsQueued(UserActionName.GetWebServiceUrl))
                {
                    this.EnqueueAction(DateTimeOffset.UtcNow.AddMilliseconds(10000), UserActionName.GetWebServiceUrl);
                }
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000 + this.UserNumber, "Exception getting CTI Data Connector user web service url. Using last known good. Exception: " + ex.ToString());
                CdcWebServiceUrl = lastKnownGoodUrl;
                if (!IsQueued(UserActionName.GetWebServiceUrl))
                {
                    this.EnqueueAction(DateTimeOffset.UtcNow.AddMilliseconds(10000), UserActionName.GetWebServiceUrl);
                }
            }
        }

        /// <summary>
        /// This removes a leading case-insensitive "temp(" wrapper, then a trailing ";", then a
        /// trailing ")". A body of null becomes empty. Example: temp({"a":1}); becomes {"a":1}, and
        /// temp(null); becomes "". A response without the prefix is returned unchanged.
        /// </summary>
        public static string RemoveCallback(string responseString)
        {
            if (responseString == null)
            {
                Engine.Log(TraceEventType.Warning, 1000, "Cannot remove callback from null response");
                return string.Empty;
            }
            Engine.Log(TraceEventType.Verbose, 1000, "Removing callback from response: " + responseString);
            if (responseString.StartsWith("temp(", StringComparison.OrdinalIgnoreCase))
            {
                responseString = responseString.Substring("temp".Length + 1);

                if (responseString.EndsWith(";"))
                {
                    responseString = responseString.Substring(0, responseString.Length - 1);
                }
                if (responseString.EndsWith(")"))
                {
                    responseString = responseString.Substring(0, responseString.Length - 1);
                }
                if (responseString.Equals("null", StringComparison.OrdinalIgnoreCase))
                {
                    responseString = "";
                }
            }
            return responseString;
        }

        /// <summary>
        /// Item2 carries the message. An empty or "null" response is an error only when a response
        /// was expected. For a JSON object, the error property is copied when result is false and
        /// left empty when result is true. Arrays and other JSON values count as no error. A parse
        /// failure is logged and returns false with no message.
        /// </summary>
        public static Tuple<bool, string> IsThisAnError(string responseString, bool responseExpected)
        {
            bool isError = false;
            string error = string.Empty;

            try
            {
                Engine.Log(TraceEventType.Verbose, 1000, "Checking for error in response: " + responseString);
                if (string.IsNullOrEmpty(responseString) || responseString.Equals("null", StringComparison.OrdinalIgnoreCase))
                {
                    if (responseExpected)
                    {
                        isError = true;
                        error = "There was no response";
                    }
                }
                else
                {
                    JToken jtkn = JToken.Parse(responseString);
                    if (jtkn is JObject)
                    {
                        isError = jtkn.Value<bool>("result");
                        if (!isError)
                        {
                            isError = true;
                            error = jtkn.Value<string>("error");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000, "Could not check if there was an error. Exception: " + ex.ToString());
            }

            return new Tuple<bool, string>(isError, error);
        }

        /// <summary>
        /// The call returns the unwrapped body and the error text. With no URL to call, it returns
        /// empty with an explanation. When the call throws, it returns empty with the exception
        /// message. Every path except a thrown exception passes the error through logError.
        /// </summary>
        private Tuple<string, string> doWebRequest(string command, bool useWebService = true, string parameterName = null, object parameterValue = null, bool responseExpected = true)
        {
            try
            {
                string error = "";
                string response = "";
                Engine.Log(TraceEventType.Verbose, 1000 + this.UserNumber, string.Format("{0} {1}={2} (web service = {3})", command, parameterName, parameterValue, useWebService));

                string url;
                if (useWebService)
                {
                    if (string.IsNullOrEmpty(CdcWebServiceUrl))
                    {
                        error = string.Format("Will not perform {0} as the web service URL is not set.", command);
                        url = string.Empty;
                    }
                    else
                    {
                        // Web service calls add the password and callback=temp, and RemoveCallback
                        // later removes that wrapper. Switch calls carry only the participant and
                        // version.
                        url = string.Format("{0}/{1}?{2}={3}&{4}={5}&{6}={7}&{8}={9}", new object[]
                        {
                            CdcWebServiceUrl,
                            command,
                            "participantId",
                            HttpUtility.UrlEncode(this.User),
                            "version",
                            SoftphoneVersion,
                            "password",
                            HttpUtility.UrlEncode(this.Password),
                            "callback",
                            "temp"
                        });
                    }
                }
                else
                {
                    url = string.Format("{0}/{1}?{2}={3}&{4}={5}", new object[]
                    {
                        Engine.SwitchWebServiceUrl,
                        command,
                        "participantId",
                        HttpUtility.UrlEncode(User),
                        "version",
                        SoftphoneVersion
                    });
                }

                if (!string.IsNullOrEmpty(url))
                {

                    // The parameter is serialized to JSON with Microsoft-style dates and
                    // URL-encoded into the query. UpdateStatus alone adds ActionListConverter.
                    if (!string.IsNullOrEmpty(parameterName))
                    {
                        JsonSerializerSettings settings = new JsonSerializerSettings();
                        settings.DateFormatHandling = DateFormatHandling.MicrosoftDateFormat;
                        if ("UpdateStatus".Equals(command, StringComparison.OrdinalIgnoreCase))
                        {
                            settings.Converters.Add(new ActionListConverter());
                        }
                        url += string.Format("&{0}={1}", parameterName, HttpUtility.UrlEncode(JsonConvert.SerializeObject(parameterValue, settings)));
                    }

                    long timestamp = Stopwatch.GetTimestamp();
                    string encodedPassword = HttpUtility.UrlEncode(this.Password);
                    // The logged copy of the URL replaces the encoded password with ***, unless
                    // the password is empty.
                    string loggedUrl = string.IsNullOrEmpty(encodedPassword) ? url : url.Replace("&password=" + encodedPassword, "&password=***");
                    Engine.Log(TraceEventType.Verbose, 4, String.Format("{0} GET {1}", timestamp, loggedUrl));

                    WebRequest request = WebRequest.Create(url);
                    using (HttpWebResponse httpResponse = request.GetResponse() as HttpWebResponse)
                    {
                        using (StreamReader readStream = new StreamReader(httpResponse.GetResponseStream()))
                        {
                            response = readStream.ReadToEnd();
                            Engine.Log(TraceEventType.Verbose, 4, string.Format("{0} {1} {2}. GOT {3}", timestamp, httpResponse.StatusCode, httpResponse.StatusDescription, response));
                        }
                    }

                    response = CdcUser.RemoveCallback(response);
                    var parseResult = CdcUser.IsThisAnError(response, responseExpected);
                    error = parseResult.Item2;

                    // The service reports this user as unknown. The URL is blanked, which clears
                    // the actions and stops settings and command polling through the setter. A new
                    // URL lookup is queued for 10 seconds later.
                    if (parseResult.Item1 && error.Equals(string.Format("participantId {0} does not exist", this.User)))
                    {
                        Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, "User has left the CDC server. Blanking web service url. Service actions will be disabled.");
                        CdcWebServiceUrl = "";
                        if (!IsQueued(UserActionName.GetWebServiceUrl))
                        {
                            EnqueueAction(DateTimeOffset.UtcNow.AddMilliseconds(10000), UserActionName.GetWebServiceUrl);
                        }
                    }
                }

                // This is also called with an empty error after a successful request. That ends
                // any run of repeated errors and writes its summary.
                logError(error);
                return new Tuple<string, string>(response, error);
            }
            catch (Exception ex)
            {
                Engine.Log(TraceEventType.Critical, 1000, "Exception doing web request for CTI Data Connector user: " + ex.ToString());
                return new Tuple<string, string>(string.Empty, ex.Message);
            }
        }

        /// <summary>
        /// Messages that repeat back to back are counted rather than logged again. Example: "A",
        /// "A", "A", then "B" logs A once, then "occurred 3 times" for A, then B. An empty message
        /// is counted but never logged itself.
        /// </summary>
        private void logError(string message)
        {
            if (this.sameError.Equals(message))
            {
                this.sameErrorCount++;
            }
            else
            {
                if (this.sameErrorCount > 1 && !string.IsNullOrEmpty(this.sameError))
                {
                    Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, string.Format("This error has occurred {0} times since {1}: {2}", this.sameErrorCount, this.sameErrorStart, this.sameError));
                }
                this.sameError = message;
                this.sameErrorCount = 1;
                this.sameErrorStart = DateTimeOffset.UtcNow;
                if (!string.IsNullOrEmpty(message))
                {
                    Engine.Log(TraceEventType.Warning, 1000 + this.UserNumber, this.sameError);
                }
            }
        }
        /// <summary>
        /// This is the UC session, used for every DEVICE and CONNECTION dbSet and dbCommand call
        /// this user makes.
        /// </summary>
        Session ucSession;
    }
}
