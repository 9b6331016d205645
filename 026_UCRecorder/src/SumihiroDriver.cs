/*
 * Connects over TCP to a recorder engine and turns its text protocol into driver events. Start
 * runs HyperMain on a background thread. HyperMain connects, starts a HyperWriter thread for a new
 * command queue, reads lines and passes each one to ProcessHyperText. It reconnects after
 * failures. ProcessHyperText tracks calls per channel in the calls map and raises DevicesOnline
 * and ConnectionUpdate. Public methods such as PauseRecording and SetData only enqueue command
 * strings, and the writer thread sends them. Unit numbers are global on the driver side and local
 * on the engine side, converted by unitOffset.
 */
namespace UCRecorder
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.IO;
    using System.Net.Sockets;
    using System.Threading;

    using UCClient;

    public class SumihiroDriver : IDriver
    {
        #region Connection Settings

        /// <summary>
        /// Read by the HyperMain, reader and writer loops on other threads; Start sets it and Stop
        /// clears it.
        /// </summary>
        private bool hyperRunning = false;
        private string server = "127.0.0.1";
        private string port = "8778";
        /// <summary>
        /// Added to unit numbers that arrive from the engine and subtracted again in commands sent
        /// to it.
        /// </summary>
        private int unitOffset = 0;
        /// <summary>
        /// While true, every data-injection path logs and returns without sending anything; the
        /// settings key "DisableDataInjection" equal to "1" keeps it true.
        /// </summary>
        private bool disableDataInjection = true;

        #endregion

        #region Fields

        /// <summary>
        /// Maps each channel to its current call. An entry is added on the first non-disconnect
        /// event for the channel and removed on Disconnected. Every access is made under
        /// lock(calls), because public callers and the reader thread both use it.
        /// </summary>
        private Dictionary<Channel, HyperCall> calls = new Dictionary<Channel, HyperCall>();

        /// <summary>
        /// Replaced by a new synchronized queue on each successful connection. A writer thread
        /// serves only the queue that was current when it started, and it also uses the queue as
        /// its wait and pulse monitor.
        /// </summary>
        private Queue apiQueue;

        #endregion

        #region Constructors and Destructors

        public SumihiroDriver()
        {
            this.ConnectionIds = new Dictionary<string, Guid>();
            this.DeviceIds = new Dictionary<Channel, Guid>();
            this.ProgramSettings = new RecorderSettings();
        }

        #endregion

        #region Public Events

        public event ConnectionUpdateEventHandler ConnectionUpdate;

        /// <summary>
        /// The empty accessors discard handlers, so subscribers to this event are never called.
        /// </summary>
        public event DevicesOfflineEventHandler DevicesOffline {
            add { }
            remove { }
        }

        public event DevicesOnlineEventHandler DevicesOnline;

        /// <summary>
        /// Handlers added here are discarded in the same way.
        /// </summary>
        public event UpdateUCServerEventHandler UpdateUCServer {
            add { }
            remove {}
        }
#endregion

        #region Public Properties

        public Dictionary<string, Guid> ConnectionIds { get; private set; }

        public Dictionary<Channel, Guid> DeviceIds { get; private set; }

        public RecorderSettings ProgramSettings { get; set; }

        /// <summary>
        /// Packs the connection settings into a packet, with the injection flag as "1" or "0".
        /// </summary>
        public dbPacket DriverSettings
        {
            get
            {
                var settings = new dbPacket("DriverSettings");
                settings["HyperIP"] = server;
                settings["HyperPort"] = port;
                settings["HyperUnitOffset"] = unitOffset;
                settings["DisableDataInjection"] = disableDataInjection ? "1" : "0";

                return settings;
            }
            set
            {
                // Each lookup passes the current field value as the indexer's second argument;
                // Convert.ToInt32 throws FormatException if the offset text is not an integer.
                server = value["HyperIP", server].ToString();
                port = value["HyperPort", port].ToString();
                unitOffset = Convert.ToInt32(value["HyperUnitOffset", unitOffset].ToString());
                disableDataInjection = value["DisableDataInjection", disableDataInjection ? "1" : "0"].ToString() == "1";
                this.LogDeviceInfo(string.Format("\r\nHyperEngine #{2} = {0}:{1}. Data injection is: {3}", server, port,  unitOffset, disableDataInjection?"DISABLED":"ENABLED"));
            }
        }
#endregion

        #region Public Methods and Operators

        /// <summary>
        /// The flag is set before the thread starts, so HyperMain enters its loop. The thread is a
        /// background thread and does not keep the process alive.
        /// </summary>
        public void Start()
        {
            try
            {
                Trace.WriteLine("SumihiroDriver.Start", "driver");
                this.hyperRunning = true;

                var t = new Thread(this.HyperMain)
                {
                    IsBackground = true, 
                    Name = "SumihiroDriver"
                };
                t.Start();
            }
            catch (Exception ex)
            {
                Trace.WriteLine("Exception in SumihiroDriver.Start: " + ex.Message, "exception");
            }
        }

        /// <summary>
        /// Clearing the flag stops the HyperMain and reader loops once they next check it. The
        /// pulse wakes a writer blocked in Monitor.Wait so it can see the flag and return.
        /// </summary>
        public void Stop()
        {
            Trace.WriteLine("SumihiroDriver.Stop", "driver");
            this.hyperRunning = false;
            if (apiQueue != null)
            {
                lock (apiQueue)
                {
                    Monitor.PulseAll(apiQueue);
                }
            }
        }

        /// <summary>
        /// Converts a global unit number to the engine's local one; with offset 4, "6" becomes "2".
        /// Text that is not an integer is returned unchanged.
        /// </summary>
        private string GlobalBoxNumToLocal(string globalBox)
        {
            try
            {
                int box = 0;
                string unit = "0";
                if (int.TryParse(globalBox, out box))
                    unit = (box - this.unitOffset).ToString(); // better be zero!
                else
                    unit = globalBox;
                return unit;
            }
            catch (Exception ex)
            {
                Trace.WriteLine("Exception calculating local box number. Returning global box number instead: " + ex.Message, "exception");
                return globalBox;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Per-call record: the channel, the recording filename, and an ordered list of participant
        /// numbers, with the most recent one last.
        /// </summary>
        private class HyperCall
        {
            public Channel HyperChannel { get; set; }

            public string Filename { get; set; }

            private List<string> connectedTels;

            public string ConnectedTels
            {
                get { return string.Join(",", connectedTels.ToArray()); }
            }

            /// <summary>
            /// A new number is appended. A known number is moved to the end by shifting the later
            /// entries left: [A,B,C] plus A becomes [B,C,A], and "B,C,A" is returned.
            /// </summary>
            public string AddTel(string tel)
            {
                if (connectedTels==null)
                {
                    connectedTels = new List<string>(1);
                    connectedTels.Add(tel);
                }
                else
                {
                    if (!connectedTels.Contains(tel))
                        connectedTels.Add(tel);
                    else
                    {
                        // user is already in call. move to end of list
                        for (int i = connectedTels.IndexOf(tel); i < connectedTels.Count-1; i++)
                        {
                            connectedTels[i] = connectedTels[i + 1];
                        }
                        connectedTels[connectedTels.Count - 1] = tel;
                    }
                }
                return this.ConnectedTels;
            }
        }

        /// <summary>
        /// Sends field 4 with the entering number and then field 3 with the full participant list.
        /// When injection is disabled it returns before AddTel runs, so the stored list stays
        /// unchanged.
        /// </summary>
        public void DeviceEnterConnection(Channel channel, string tel)
        {
            HyperCall call;
            lock (calls)
            {
                if (!calls.ContainsKey(channel))
                {
                    Trace.WriteLine(string.Format("Ignoring Enter because no call on channel {0}", channel.ToString()), "driver");
                    return;
                }
                call = calls[channel];
            }
            Trace.WriteLine(string.Format("Number {0} enters call on channel {1}", tel, channel.ToString()), "driver");

            if (disableDataInjection)
            {
                Trace.WriteLine("Data injection is disabled. Not injecting new participant.", "driver");
                return;
            }
            
            // remove old participant
            this.HyperEnqueue(string.Format("HyperEngine.InjectData=[{0};{1};4;{2}]", GlobalBoxNumToLocal( channel.Group) , channel.Index, tel));

            // set new participant
            this.HyperEnqueue(string.Format("HyperEngine.InjectData=[{0};{1};3;{2}]", GlobalBoxNumToLocal(channel.Group), channel.Index, call.AddTel(tel)));
            Trace.WriteLine(string.Format("Data injected. Call {0} now has participants {1}", call.Filename, call.ConnectedTels), "driver");
        }

        /// <summary>
        /// Sends the data as field 2, which the log messages call MSGA, for the call's channel.
        /// </summary>
        public void SetData(Channel channel, string data)
        {
            HyperCall call;
            lock (calls)
            {
                if (!calls.ContainsKey(channel))
                {
                    Trace.WriteLine(string.Format("Ignoring SetData because no call on channel {0}", channel.ToString()), "driver");
                    return;
                }
                call = calls[channel];
            }
            Trace.WriteLine(string.Format("Data {0} to be saved to call on channel {1}", data, channel.ToString()), "driver");

            if (disableDataInjection)
            {
                Trace.WriteLine("Data injection is disabled. Not injecting data into MSGA.", "driver");
                return;
            }
            // set data
            this.HyperEnqueue(string.Format("HyperEngine.InjectData=[{0};{1};2;{2}]", GlobalBoxNumToLocal(channel.Group), channel.Index, data));
            Trace.WriteLine(string.Format("Data injected. Call {0} now has a MSGA value of {1}", call.Filename, data), "driver");
        }

        /// <summary>
        /// Sends an empty field 4; the number is not removed from the call's participant list.
        /// </summary>
        public void DeviceLeaveConnection(Channel channel, string tel)
        {
            HyperCall call;
            lock (calls)
            {
                if (!calls.ContainsKey(channel))
                {
                    Trace.WriteLine(string.Format("Ignoring Leave because no call on channel {0}", channel.ToString()), "driver");
                    return;
                }
                call = calls[channel];
            }
            Trace.WriteLine(string.Format("Number {0} leaves call on channel {1}", tel, channel.ToString()), "driver");

            if (disableDataInjection)
            {
                Trace.WriteLine("Data injection is disabled. Not un-injecting old participant.", "driver");
                return;
            }

            // remove old participant
            this.HyperEnqueue(string.Format("HyperEngine.InjectData=[{0};{1};4;]", GlobalBoxNumToLocal(channel.Group), channel.Index));
            Trace.WriteLine(string.Format("Data injected. Call {0} now has no active participant", call.Filename), "driver");
        }

        /// <summary>
        /// With offset 4, channel group "6", index 3 and silence true, the command is
        /// "HyperEngine.RecordSilence=[2;3]".
        /// </summary>
        public void PauseRecording(Channel ch, bool silence)
        {
            Trace.WriteLine(string.Format("Pausing {0}.{1} ({2})", ch.Group, ch.Index, silence?"silencing":"pausing"), "driver");
            this.HyperEnqueue(string.Format("HyperEngine.Record{0}=[{1};{2}]", 
                silence?"Silence":"Pause",
                GlobalBoxNumToLocal(ch.Group), 
                ch.Index
                ));
        }

        /// <summary>
        /// ProcessHyperText also sends this command for every real Disconnected event.
        /// </summary>
        public void ContinueRecording(Channel ch)
        {
            Trace.WriteLine(string.Format("Resuming {0}.{1}", ch.Group, ch.Index), "driver");
            this.HyperEnqueue(string.Format("HyperEngine.RecordResume=[{0};{1}]",
                GlobalBoxNumToLocal(ch.Group),
                ch.Index
                ));
        }

        /// <summary>
        /// Joins the contact numbers of the "XC" connection sub-packets and writes them as field 2
        /// into the live call that has the packet's FILENAME. For numbers 201 and 202 the text is
        /// "201,202," with a trailing comma. The result is Failed for MatchCall commands, a missing
        /// CALL packet, no numbers, no filename, disabled injection, no matching call, or any
        /// exception.
        /// </summary>
        public SaveCTIDataResult SaveCTIData(dbPacket p)
        {
            try
            {
                if (p["Command", string.Empty].ToString().Equals("MatchCall", StringComparison.OrdinalIgnoreCase))
                {
                    Trace.WriteLine("Warning: Hyper driver does not support dead call matching", "driver");
                    return SaveCTIDataResult.Failed;
                }
                // combine all data seen
                string extns = string.Empty;
                string procStartFilename = string.Empty;

                var call = p.get_SubPacket("CALL", false);
                if (call == null) return SaveCTIDataResult.Failed;
                // A missing Connections packet makes the loop throw, and the outer catch turns
                // that into Failed.
                var connections = call.get_SubPacket("Connections", false);
                foreach (dbPacket conn in connections.SubPackets)
                {
                    if (!string.IsNullOrEmpty(conn["FILENAME", string.Empty].ToString()))
                    {
                        // this is the RRrecord table
                        procStartFilename = conn["FILENAME", string.Empty].ToString();
                    }
                    else
                    {
                        // ignore the XC, extension data packet IS SpeechData
                        if (conn["ClassType", string.Empty].ToString() != "XC") continue;
                        if (!string.IsNullOrEmpty(conn["CONTACTTEL", string.Empty].ToString()))
                        {
                           extns += conn["CONTACTTEL", string.Empty].ToString() + ",";
                        }
                    }
                }
                if (string.IsNullOrEmpty(extns))
                {
                    Trace.WriteLine("Ignoring extn info message, no extensions to save.", "driver");
                    return SaveCTIDataResult.Failed;
                }
                if (string.IsNullOrEmpty(procStartFilename))
                {
                    Trace.WriteLine("Ignoring extn info message, don't know which call to save to.", "driver");
                    return SaveCTIDataResult.Failed;
                }
                Channel channel = null;
                lock (calls)
                {
                    // The loop does not stop at the first match, so the last matching call wins.
                    foreach (HyperCall hypercall in calls.Values)
                    {
                        if (hypercall.Filename.Equals(procStartFilename, StringComparison.OrdinalIgnoreCase))
                            channel = hypercall.HyperChannel;
                    }
                }
                if (channel != null)
                {
                    // set data
                    if (disableDataInjection)
                    {
                        Trace.WriteLine(string.Format("Data injection is disabled. Not injecting extns {0} into call on {1}.{2}", extns, channel.Group, channel.Index), "driver");
                        return SaveCTIDataResult.Failed;
                    }
                    this.HyperEnqueue(string.Format("HyperEngine.InjectData=[{0};{1};2;{2}]"
                        , this.GlobalBoxNumToLocal(channel.Group)
                        , channel.Index, extns));
                    Trace.WriteLine(string.Format("Data injected. Call on {1}.{2} now has extensions {0}", extns, channel.Group, channel.Index), "driver");
                    return SaveCTIDataResult.Successful;
                }
                else
                {
                    Trace.WriteLine("Ignoring extn info message, too late, call has finished.", "driver");
                    return SaveCTIDataResult.Failed;
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine("Exception in SumihiroDriver.SaveCTIData: " + ex.Message, "exception");
                return SaveCTIDataResult.Failed;
            }
        }

        /// <summary>
        /// Sends queued commands down one connection's stream. It waits only when the queue is
        /// empty. After each wake it checks that the driver is still running and the queue is still
        /// current, because Stop and reconnects signal exit through the same pulse. It sends
        /// everything queued before waiting again, and a write failure ends the thread.
        /// </summary>
        void HyperWriter(object streamWriter)
        {
            StreamWriter writer = (StreamWriter)streamWriter;
            Queue queue = this.apiQueue;

            // Comparing the queue with this.apiQueue makes the writer retire as soon as HyperMain
            // installs a new queue.
            while (hyperRunning && queue == this.apiQueue)
            {
                string nextCommand = string.Empty;
                lock (queue)
                {
                    Trace.WriteLine("Waiting for commands", "driver");
                    if (queue.Count == 0)
                    {
                        Monitor.Wait(queue);
                    }

                    if (!hyperRunning || queue != this.apiQueue)
                    {
                        // must be exiting
                        return;
                    }
                    try
                    {
                        while (queue.Count > 0)
                        {
                            nextCommand = queue.Dequeue().ToString();
                            Trace.WriteLine("Write: " + nextCommand, "driver");
                            writer.WriteLine(nextCommand);
                            writer.Flush();
                        }
                    }
                    catch (Exception ex)
                    {
                        Trace.WriteLine("Exception in SumihiroDriver.HyperWriter: " + ex.Message, "exception");
                        return;
                    }

                    Monitor.PulseAll(queue);
                }
            }
            Trace.WriteLine("Command writer thread exiting", "driver");
        }

        /// <summary>
        /// Adds a command under the queue's lock and pulses the queue so a waiting writer sends it
        /// at once.
        /// </summary>
        void HyperEnqueue(string cmd)
        {
            lock (this.apiQueue)
            {
                Trace.WriteLine("Command enqueue: " + cmd, "driver");
                this.apiQueue.Enqueue(cmd);
                Trace.WriteLine("Command queue is now " + apiQueue.Count, "driver");
                Monitor.PulseAll(this.apiQueue);
            }
        }

        /// <summary>
        /// Appends a timestamped line to HEDeviceInfo.log in the temp folder; any I/O error is
        /// swallowed.
        /// </summary>
        void LogDeviceInfo(string msg)
        {
            try
            {
                File.AppendAllText(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "HEDeviceInfo.log"), DateTime.Now + "\t" + msg + "\r\n");
            }
            catch
            {
                // no big deal
            }
        }

        /// <summary>
        /// Connection loop: it connects, serves the connection until it ends, cleans up, and then
        /// tries again.
        /// </summary>
        private void HyperMain()
        {
            DateTime NextRetry = DateTime.Now;
            TcpClient mTCPClient = null;

            while (hyperRunning)
            {
                // Polls every 100 ms until the retry time arrives.
                if (NextRetry > DateTime.Now)
                {
                    Thread.Sleep(100);
                    continue;
                }

                if (!hyperRunning)
                {
                    continue;
                }

                // The retry time is set before each attempt, so attempts start at least 10 s apart
                // whether they fail or succeed.
                NextRetry = DateTime.Now.AddSeconds(10);
                Trace.WriteLine(string.Format("Initialize connection to {0}:{1}...", server, port), "driver");
                try
                {
                    this.LogDeviceInfo(string.Format("Connecting to {0}:{1}", server, port));
                    mTCPClient = new TcpClient(server,Convert.ToInt32(port));
                    Queue oldQueue = this.apiQueue;
                    // The new queue is installed before the old one is pulsed, so the previous
                    // writer wakes, sees that the queue has changed, and exits.
                    this.apiQueue = Queue.Synchronized(new Queue());
                    if (oldQueue != null)
                    {
                        lock (oldQueue)
                        {
                            Monitor.PulseAll(oldQueue);
                        }
                    }

                    // Thread to queue write() contents
                    NetworkStream tcpStream = mTCPClient.GetStream();
                    StreamReader sr = new StreamReader(tcpStream);
                    StreamWriter sw = new StreamWriter(tcpStream);
                    new Thread(HyperWriter) { Name = "hyperWriter", IsBackground = true }.Start(sw);

                    // Get device info
                    this.HyperEnqueue("HyperEngine.DeviceInfo=[0]");

                    // Continue loop till client not connected
                    while (hyperRunning && mTCPClient.Connected && !sr.EndOfStream)
                    {
                        string inData = sr.ReadLine();
                        if (hyperRunning && !string.IsNullOrEmpty(inData))
                        {
                            Trace.WriteLine(string.Format("Read: {0}", inData), "driver");
                            this.ProcessHyperText(inData);
                        }
                    }
                    Trace.WriteLine(string.Format("Reset. Running: {0}. Connected: {1}. End of stream: {2}", hyperRunning, mTCPClient.Connected, sr.EndOfStream), "driver");
                    sr.Close();
                    // Unsent commands are dropped. The writer stays waiting on this queue until a
                    // new connection replaces it or Stop pulses it.
                    this.apiQueue.Clear();
                    mTCPClient.Client.Close(1000);
                    mTCPClient.Close();
                }
                catch (Exception e)
                {
                    Trace.WriteLine("HyperEngine exception: " + e.Message, "driver");
                    if (mTCPClient != null)
                    {
                        if (mTCPClient.Client != null) mTCPClient.Client.Close();
                        mTCPClient.Close();
                    }
                    if (this.apiQueue != null) this.apiQueue.Clear();
                }
            }

            Trace.WriteLine("Driver is exiting.", "driver");
        }

        /// <summary>
        /// Sorts each received line into one of three kinds: lines starting with "[" are logged
        /// only, "HyperEngine." lines are command replies, and any other line is a call event
        /// parsed by HyperEvent.
        /// </summary>
        private void ProcessHyperText(string text)
        {
            if (text.StartsWith("["))
                Trace.WriteLine("Info from recorder: " + text, "driver");
            else if (text.StartsWith("HyperEngine."))
            {
                if (text.StartsWith("HyperEngine.DeviceInfo=["))
                {
                    this.LogDeviceInfo(string.Format("{0}:{1} >> {2}", server, port, text));
                    if (text.EndsWith("].ACK"))
                    {
                        // 24 is the length of "HyperEngine.DeviceInfo=[", and 29 is that plus the
                        // 5 characters of "].ACK". For
                        // "HyperEngine.DeviceInfo=[0;T;a;8;b;c;2].ACK" the fields are 0, T, a, 8,
                        // b, c, 2, so the reply needs at least seven fields.
                        string[] info = text.Substring(
                            24,
                            text.Length - 29).Split(new[] { ';' });

                        Trace.WriteLine(string.Format(
                            "Device {0}: Type={1}v{2}. Channels={3}", 
                            info[0],info[1],info[6],info[3]),"driver");

                        this.HyperEnqueue(string.Format("HyperEngine.DeviceInfo=[{0}]", int.Parse(info[0]) + 1));

                        // Reports the device under its global unit number (local unit plus
                        // unitOffset) with its channel count from field 3.
                        this.DevicesOnline(this, 
                            new DevicesOnlineEventArgs(
                                (Convert.ToInt32(info[0])+unitOffset).ToString(),int.Parse(info[3])));
                    }
                }
                else
                {
                    // HyperEngine.* responses
                    ConnectionUpdateEventArgs ev = new ConnectionUpdateEventArgs();
                    // InjectData replies are ignored.
                    if (!text.StartsWith("HyperEngine.InjectData=["))
                    {
                        // For "HyperEngine.RecordPause=[1;4].ACK" the text between "=[" and "]."
                        // is "1;4", which gives a channel with group "1" and index 4.
                        string channelStr = text.Substring(text.IndexOf("=[") + 2, text.IndexOf("].") - text.IndexOf("=[") - 2);
                        Channel channel = new Channel(channelStr.Substring(0, channelStr.IndexOf(';')), int.Parse(channelStr.Substring(channelStr.IndexOf(';') + 1)));
                        Trace.WriteLine("Processing HyperEngine event for channel " + channel.ToString(), "driver");
                        lock (calls)
                        {
                            foreach (HyperCall call in calls.Values)
                            {
                                if (call.HyperChannel.Equals(channel))
                                {
                                    ev.CallId = call.Filename;
                                    break;
                                }
                            }
                        }
                        if (ev.CallId != null)
                        {
                            Trace.WriteLine("HyperEngine event is for call " + ev.CallId, "driver");
                            // ConnectionIds is keyed by the channel's string form; without an
                            // entry the reply is only logged.
                            if (this.ConnectionIds.ContainsKey(channel.ToString()))
                            {
                                ev.Connection = new Connection(this.ConnectionIds[channel.ToString()]);
                                Trace.WriteLine("Connection is " + ev.Connection.Id, "driver");
                                // initialize with empty connection (fill with fields we know from the event, if any) & send update
                                if (text.StartsWith("HyperEngine.RecordSilence=[") || text.StartsWith("HyperEngine.RecordPause=["))
                                {
                                    // An acknowledged pause or silence marks the connection muted
                                    // ("1"); any other reply marks it unmuted.
                                    ev.Connection.Muted = text.EndsWith("].ACK") ? "1" : "0";
                                }
                                if (text.StartsWith("HyperEngine.RecordResume=["))
                                {
                                    // The reverse applies to resume: an acknowledged resume clears
                                    // the mute and any other reply keeps it muted.
                                    ev.Connection.Muted = text.EndsWith("].ACK") ? "0" : "1";
                                }
                                this.ConnectionUpdate.Invoke(this, ev);
                            }
                            else
                            {
                                Trace.WriteLine("Connection is unknown. Ignoring event", "driver");
                            }
                        }
                        else
                        {
                            Trace.WriteLine("Ignoring mute response (unknown call)", "driver");
                        }
                    }
                }
            }
            else
            {
                // otherwise, this should be a valid hyper event
                HyperEvent ev = new HyperEvent(text, unitOffset);
                Trace.WriteLine(string.Format(
                    "Event on {0}.{1}: {2} from {3} to {4}",
                    ev.Unit,
                    ev.Port,
                    ev.EventType,
                    ev.CLI,
                    ev.DDI), "driver");

                // determine type of event
                Channel channel = new Channel(ev.Unit.ToString(), ev.Port);


                switch (ev.EventType)
                {
                    case HyperEventType.Disconnected:
                        // Conn is field 4 of the line; a leading '-' marks a data-injection echo,
                        // which is dropped before any state changes.
                        if (ev.Conn.StartsWith("-"))
                        {
                            // this is actually a data injection event
                            Trace.WriteLine(string.Format("Disconnected event is actually a data injection event for field {0}. Ignoring.", ev.Conn), "driver");
                            return;
                        }
                        Trace.WriteLine("Disconnected, forcing record resume just in case this channel is paused", "driver");
                        // A resume is sent before the call is forgotten, so the channel does not
                        // stay paused for the next call.
                        this.ContinueRecording(channel);
                        // remove call from memory
                        lock (calls)
                        {
                            if (calls.ContainsKey(channel))
                            {
                                calls.Remove(channel);
                                Trace.WriteLine("Disconnected causes call removal. There are now " + calls.Count, "calls");
                            }
                            else
                            {
                                Trace.WriteLine(string.Format("Disconnected unknown call {0}. Ignoring", ev.Filename), "calls");
                            }
                        }
                        break;
                    default:
                        lock (calls)
                        {
                            // Only the first event on a channel creates the call, so its filename
                            // comes from that event.
                            if (!calls.ContainsKey(channel))
                            {
                                calls.Add(channel, new HyperCall());
                                calls[channel].Filename = ev.Filename;
                                calls[channel].HyperChannel = channel;
                                Trace.WriteLine(string.Format("Event {0} causes call addition. There are now {1} calls", ev.EventType, calls.Count), "calls");
                            }
                            else
                            {
                                Trace.WriteLine(string.Format("Event {0} for known call", ev.EventType), "calls");
                            }
                        }
                        break;
                }
                var conn = new Connection();
                var key = channel.ToString();
                // A channel without a known connection id gets Guid.Empty.
                conn.Id = this.ConnectionIds.ContainsKey(key) ? this.ConnectionIds[key] : Guid.Empty;
                conn.CalledTel = ev.DDI;
                conn.CallerTel = ev.CLI;

                Trace.WriteLine("Searching for " + key + " in " + DeviceIds.Count + " devices...","driver");

                if (this.DeviceIds.ContainsKey(channel))
                {
                    conn.DeviceId = this.DeviceIds[channel];
                    Trace.WriteLine("Found device " + conn.DeviceId,"driver");
                }
                else
                    Trace.WriteLine("WARNING: Could not find device!", "driver");
                conn.Direction = ev.Direction;
                conn.Filename = ev.Filename;
                // Started gives Ringback for outbound calls and Ringing for inbound calls. The
                // other types map one-to-one, and any unlisted type gives Empty.
                switch (ev.EventType)
                {
                    case HyperEventType.Started:
                        if (conn.Direction == ConnectionDirection.Outbound)
                            conn.State = ConnectionState.Ringback;
                        else
                            conn.State = ConnectionState.Ringing;
                        break;
                    case HyperEventType.Alerted:
                        conn.State = ConnectionState.Ringback;
                        break;
                    case HyperEventType.Connected:
                        conn.State = ConnectionState.Connected;
                        break;
                    case HyperEventType.Disconnected:
                        conn.State = ConnectionState.Idle;
                        break;
                    default:
                        conn.State = ConnectionState.Empty;
                        break;
                }
                // The update is raised with the channel key for every parsed event, including
                // disconnects after the call has been removed.
                var args = new ConnectionUpdateEventArgs(conn,key);
                ConnectionUpdate.Invoke(this, args);
            }
        }
        #endregion
    }
}
