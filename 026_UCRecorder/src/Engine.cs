/*
 * Runs one UC session against the configured UC server, collects the session's asynchronous
 * events, responses and monitor notifications into a single queue, and handles them one at a time
 * on a worker thread. Start launches Run on its own thread. Run creates the session, starts the
 * queue-draining thread and connects, then blocks until Stop sets the shared stop event, after
 * which it stops every driver. When the server reports READY, the engine requests ER equipment
 * records and creates one if none exist. It then builds a driver per record, requests the records'
 * DC devices, and starts the drivers once the combined DC reply arrives. Each request carries a
 * tag string such as "GetERs" or "CreateDC:<equipment>:<group>.<index>", which ProcessResponse
 * uses to route the reply. Driver events go the other way and become dbSet/dbCreate calls on the
 * session and entries in the shared connsCalls table.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Data;
using System.IO;

using UCClient;

namespace UCRecorder
{
    /// <summary>
    /// All members and state are static, so there is one engine per process. The fields at the end
    /// are shared by the engine thread, the queue-draining thread, the session callbacks and the
    /// driver event handlers. Only queueUCEvents is guarded by a lock in this class.
    /// </summary>
    static class Engine
    {
        /// <summary>
        /// Returns as soon as the engine thread is launched; the real startup happens in Run. The
        /// thread is created without IsBackground, so as a foreground thread it keeps the process
        /// alive until Run returns. Failures are only traced.
        /// </summary>
        internal static void Start()
        {
            try
            {
                Trace.WriteLine("Engine.Start", "info");
                engine = new Thread(Run);
                engine.Name = "UCRecorder.Engine.Main";
                engine.Start();
            }
            catch (Exception x)
            {
                Trace.WriteLine("Exception in Engine.Start: " + x.Message, "exception");
            }
        }
        /// <summary>
        /// Only signals; it does not wait for Run to finish. Run wakes from stop.WaitOne and stops
        /// the drivers. ServiceUCEvents sees the same event on its next loop check, because a
        /// ManualResetEvent stays set.
        /// </summary>
        internal static void Stop()
        {
            try
            {
                Trace.WriteLine("Engine.Stop", "info");
                stop.Set();
            }
            catch (Exception x)
            {
                Trace.WriteLine("Exception in Engine.Stop: " + x.Message, "exception");
            }
        }
        /// <summary>
        /// Dispatches on the wrapper packet built by one of the session callbacks. The wrapper is
        /// named "AsyncEvent" (carrying Category and Name) or "AsyncResponse" (carrying Id).
        /// ToUpperInvariant makes the name and category comparisons case-insensitive. Any exception
        /// is traced, and that event is dropped so the queue loop keeps running.
        /// </summary>
        static void ProcessUCEvent(dbPacket evt)
        {
            try
            {
                Trace.WriteLine(string.Format("Processing event '{0}': {1}", evt.Name, evt.OuterXml), "ucevent");
                switch (evt.Name.ToUpperInvariant())
                {
                    case "ASYNCEVENT":
                        {
                            // Events in the SYSTEM category describe the session itself. Every
                            // other category is treated as a command packet and handed to
                            // ProcessNonSystemEvent.
                            switch (evt.get_Value("Category", null).ToString().ToUpperInvariant())
                            {
                                case "SYSTEM":
                                    switch (evt.get_Value("Name", null).ToString().ToUpperInvariant())
                                    {
                                        // The session is only closed here; nothing in this handler
                                        // reconnects it.
                                        case "DISCONNECTED":
                                            Trace.WriteLine("UCServer disconnected. Will attempt auto-reconnect", "warning");
                                            sessUC.Close();
                                            break;
                                        case "CONNECTED":
                                            Trace.WriteLine("Connected to UC server.", "ucevent");
                                            break;
                                        // READY starts the setup chain: the GetERs request leads
                                        // to OnGotERs, which issues per-driver GetDCs requests and
                                        // then one GetAllDCs request, whose reply starts the
                                        // drivers. The file write only records the current local
                                        // time in the temp folder, and any error from it is
                                        // swallowed so setup continues.
                                        case "READY":
                                            try { File.WriteAllText(Path.Combine(Path.GetTempPath(), "HEDeviceInfo.log"), DateTime.Now.ToString()); }
                                            catch { }
                                            Trace.WriteLine("UC server is ready. Getting ERs...", "ucevent");
                                            // Get ERs
                                            dbFilter flt = new dbFilter("ClassType=ER");
                                            dbFields flds = new dbFields("All");
                                            // The last argument is the request tag.
                                            // ProcessResponse matches "GetERs" to route the reply
                                            // to OnGotERs.
                                            sessUC.dbGet("EQUIPMENT", flt, flds, null, null, "GetERs");
                                            break;
                                        default:
                                            Trace.WriteLine("Ignoring unknown system event", "ucevent");
                                            break;
                                    }
                                    break;
                                default:
                                    ProcessNonSystemEvent(evt);
                                    break;
                            }
                            break;
                        }
                    case "ASYNCRESPONSE":
                        ProcessResponse(evt);
                        break;
                }
            }
            catch (Exception x)
            {
                Trace.WriteLine("Exception processing UC event: " + x.ToString(), "ucevent");
            }
        }
        /// <summary>
        /// Routes a server reply by the request tag stored as Id in OnSessUC_AsyncResponse. The
        /// reply body is read as the wrapper's Packet sub-packet. Fixed tags are matched first.
        /// Tags containing a colon carry parameters and are parsed in the default branch. Tags that
        /// match nothing, such as "HostER" and "SetState", are silently ignored.
        /// </summary>
        static void ProcessResponse(dbPacket evt)
        {
            try
            {
                string requestId = evt.get_Value("Id", null).ToString();
                dbPacket packet = evt.get_SubPacket("Packet", false);

                switch (requestId)
                {
                    case "GetERs":
                        // The Entities sub-packets of the reply are the equipment records
                        // themselves.
                        OnGotERs(packet.get_SubPacket("Entities", false).SubPackets);
                        break;
                    // After the server creates the ER, the list is fetched again so OnGotERs
                    // finally sees a record and builds drivers. If the list still came back empty,
                    // OnGotERs would create another ER.
                    case "CreateER":
                        Trace.WriteLine("Received response for Create ER. Trying to get ERs again...", "ucevent");
                        // Get ERs
                        dbFilter flt = new dbFilter("ClassType=ER");
                        dbFields flds = new dbFields("All");
                        sessUC.dbGet("EQUIPMENT", flt, flds, null, null, "GetERs");
                        break;
                    // This reply is the only place drivers are started, so no driver runs before
                    // the combined device list exists. devsChannels is replaced here with every DC
                    // of every hosted ER. ProcessNonSystemEvent later looks devices up in it by id
                    // text.
                    case "GetAllDCs":
                        devsChannels = packet.get_SubPacket("Entities", false).SubPackets;
                        Trace.WriteLine(string.Format("Retrieved all {0} DCs: {1}. Starting drivers...", devsChannels.Count, devsChannels.GetIDs), "ucevent");
                        foreach (IDriver recorder in recorders)
                            recorder.Start();
                        break;
                    // The UpdateUC, Offline and Online replies are only traced; a failed result
                    // changes no local state.
                    case "UpdateUC":
                        Trace.WriteLine("Received result of UC Update: " + packet.get_Value("Result", "none").ToString(), "ucevent");
                        break;
                    case "Offline":
                    case "Online":
                        Trace.WriteLine("Result of taking devices offline/online: " + packet.get_Value("Result", "none").ToString(), "ucevent");
                        break;
                    default:
                        // Create Dcs need to be recognized by format
                        if (requestId.Contains(":"))
                        {
                            // Example: for the tag "CreateDC:<guid>:A.5", req becomes "CreateDC"
                            // and convid becomes "<guid>:A.5". Guid.ToString() uses hyphens, not
                            // colons, so splitting at the first colon always separates the verb
                            // from the equipment GUID.
                            string req = requestId.Substring(0, requestId.IndexOf(':'));
                            string convid = requestId.Substring(requestId.IndexOf(':') + 1);
                            Guid equid = Guid.Empty;

                            switch (req)
                            {
                                case "GetDCs":
                                    // A convid that is not a GUID makes the constructor throw; the
                                    // outer catch traces it and the reply is dropped. Only the
                                    // first driver with a matching EquipmentId receives the
                                    // channels.
                                    equid = new Guid(convid);
                                    foreach (IDriver recorder in recorders)
                                        if (recorder.ProgramSettings.EquipmentId.Equals(equid))
                                        {
                                            OnGotDCs(packet.get_SubPacket("Entities", false).SubPackets, recorder);
                                            break;
                                        }
                                    break;
                                case "CreateDC":
                                    // Continuing the example, "<guid>:A.5" gives the equipment
                                    // GUID from the text before the second colon; chgrp then
                                    // becomes "A.5".
                                    equid = new Guid(convid.Substring(0, convid.IndexOf(':')));
                                    foreach (IDriver recorder in recorders)
                                        if (recorder.ProgramSettings.EquipmentId.Equals(equid))
                                        {
                                            // The Id in the create reply is the new device's GUID
                                            // on the server.
                                            Guid id = new Guid(packet.get_Value("Id", null).ToString());
                                            string chgrp = convid.Substring(convid.IndexOf(':') + 1);
                                            Trace.WriteLine(string.Format("Created channel {0} for equipment {1}", chgrp, equid), "ucevent");
                                            // The text is split at the first dot: "A.5" gives
                                            // group "A" and index 5. An index that is not numeric
                                            // makes Convert.ToInt32 throw, and the reply is
                                            // dropped by the catch.
                                            Channel chan = new Channel(chgrp.Substring(0, chgrp.IndexOf('.')), Convert.ToInt32(chgrp.Substring(chgrp.IndexOf('.') + 1)));
                                            recorder.DeviceIds.Add(chan, id);
                                            // A synthetic Entity packet
                                            // ("Group=A,Channel=5,Id=<id>") is appended to
                                            // devsChannels. This lets MUTE, ENTER and similar
                                            // commands resolve the new device without fetching all
                                            // DCs again.
                                            chgrp = string.Format("Group={0},Channel={1},Id={2}", chan.Group, chan.Index, id);
                                            devsChannels.Add(new dbPacket("Entity", chgrp));
                                        }
                                    break;
                            }
                        }
                        break;
                }
            }
            catch (Exception x)
            {
                Trace.WriteLine("Exception processing response: " + x.ToString(), "ucevent");
            }
        }
        /// <summary>
        /// Handles a command from the server. The command is read from the Packet sub-packet by its
        /// Command value, falling back to Event when Command is empty. Device-targeted cases find
        /// the driver whose DeviceIds values contain the device GUID, then rebuild the Channel from
        /// that device's Group and Channel values in devsChannels. Any parse or lookup failure
        /// aborts the whole command through the outer catch.
        /// </summary>
        static void ProcessNonSystemEvent(dbPacket evt)
        {
            try
            {
                dbPacket device = null;
                Channel chan = null;
                dbPacket command = evt.get_SubPacket("Packet", false);
                string devid = string.Empty;
                Guid equid = Guid.Empty;

                Trace.WriteLine("Processing non-system Event packet: " + command.OuterXml);

                string cmd = command.get_Value("Command", null).ToString().ToUpperInvariant();
                if (string.IsNullOrEmpty(cmd))
                    cmd = command.get_Value("Event", null).ToString().ToUpperInvariant();
                switch (cmd)
                {
                    // These commands target a whole driver through Call\_MatchedEquipmentId (the
                    // doubled backslash is only the C# escape). The inner break leaves the
                    // foreach, so at most one driver is considered, even when it has CTI saving
                    // disabled. A missing or non-GUID value throws inside the loop and the command
                    // is dropped.
                    case "MATCHCALL":
                    case "JOINCALL":
                        foreach (IDriver recorder in recorders)
                        {
                            equid = recorder.ProgramSettings.EquipmentId;
                            if (equid.Equals(new Guid(command.get_Value("Call\\_MatchedEquipmentId", string.Empty).ToString())))
                            {
                                if (recorder.ProgramSettings.DisableSaveCTIData)
                                {
                                    Trace.WriteLine(string.Format("Saving of CTI data is disabled on recorder {0}, ignoring command.", recorder.ProgramSettings.EquipmentId), "ucevent");
                                    break;
                                }
                                Trace.WriteLine("Saving CTI data", "ucevent");
                                SaveCTIDataResult res = recorder.SaveCTIData(command);
                                Trace.WriteLine("Save CTI data " + res.ToString(), "ucevent");
                                break;
                            }
                        }
                        break;
                    // The device's Channel is rebuilt as a new instance and used as a DeviceIds
                    // key. This relies on Channel comparing by group and index. A missing Channel
                    // value defaults to "0". The break stops at the first driver that owns the
                    // device.
                    case "MUTE":
                        foreach (IDriver recorder in recorders)
                            if (recorder.DeviceIds.ContainsValue(new Guid(command.get_Value("DeviceId", string.Empty).ToString())))
                            {
                                // Here the lookup key is the raw DeviceId text from the command.
                                // ENTER, LEAVE and SETDATA use equid.ToString() instead.
                                device = devsChannels[command.get_Value("DeviceId", string.Empty).ToString()];
                                chan = new Channel(device.get_Value("Group", string.Empty).ToString(), int.Parse(device.get_Value("Channel", "0").ToString()));
                                Trace.WriteLine("Muting device " + recorder.DeviceIds[chan].ToString(), "ucevent");
                                recorder.PauseRecording(chan, true);
                                break;
                            }
                        break;
                    // Mirrors MUTE, resuming recording on the same channel with ContinueRecording.
                    case "UNMUTE":
                        foreach (IDriver recorder in recorders)
                            if (recorder.DeviceIds.ContainsValue(new Guid(command.get_Value("DeviceId", string.Empty).ToString())))
                            {
                                device = devsChannels[command.get_Value("DeviceId", string.Empty).ToString()];
                                chan = new Channel(device.get_Value("Group", string.Empty).ToString(), int.Parse(device.get_Value("Channel", "0").ToString()));
                                Trace.WriteLine("Unmuting device " + recorder.DeviceIds[chan].ToString(), "ucevent");
                                recorder.ContinueRecording(chan);
                                break;
                            }
                        break;
                    // An empty DeviceId leaves equid as Guid.Empty and is reported. Non-empty text
                    // that is not a GUID throws and is caught. EnterDone is set before the
                    // settings check, so a driver with CTI saving disabled still counts as found
                    // and suppresses the "not found" warning.
                    case "ENTER":
                        devid = command.get_Value("DeviceId", string.Empty).ToString();
                        equid = Guid.Empty;
                        if (!string.IsNullOrEmpty(devid))
                            equid = new Guid(devid);
                        if (equid.Equals(Guid.Empty))
                        {
                            Trace.WriteLine("Cannot process Enter command, no DeviceId present", "warning");
                            break;
                        }
                        Trace.WriteLine("Searching for device id " + devid, "ucevent");
                        bool EnterDone = false;
                        foreach (IDriver recorder in recorders)
                            if (recorder.DeviceIds.ContainsValue(equid))
                            {
                                EnterDone = true;
                                if (recorder.ProgramSettings.DisableSaveCTIData)
                                {
                                    Trace.WriteLine(string.Format("Saving of CTI data is disabled on recorder {0}, ignoring Enter command.", recorder.ProgramSettings.EquipmentId), "ucevent");
                                    break;
                                }
                                // equid.ToString() is the lowercase hyphenated form, so
                                // devsChannels must be keyed in that form for this lookup to
                                // succeed.
                                device = devsChannels[equid.ToString()];
                                chan = new Channel(device.get_Value("Group", string.Empty).ToString(), int.Parse(device.get_Value("Channel", "0").ToString()));
                                Trace.WriteLine(string.Format("Adding tel to call currently on device {0}", recorder.DeviceIds[chan].ToString()), "ucevent");
                                recorder.DeviceEnterConnection(chan, command.get_Value("ConnectedTel", string.Empty).ToString());
                                break;
                            }
                        if (!EnterDone)
                            Trace.WriteLine("Could not process Enter command, DeviceId was not found in any recorder", "warning");
                        break;
                    // Same search and checks as ENTER, but removes the ConnectedTel from the call
                    // with DeviceLeaveConnection.
                    case "LEAVE":
                        devid = command.get_Value("DeviceId", string.Empty).ToString();
                        equid = Guid.Empty;
                        if (!string.IsNullOrEmpty(devid))
                            equid = new Guid(devid);
                        if (equid.Equals(Guid.Empty))
                        {
                            Trace.WriteLine("Cannot process Leave command, no DeviceId present", "warning");
                            break;
                        }
                        Trace.WriteLine("Searching for device id " + devid, "ucevent");
                        bool LeaveDone = false;
                        foreach (IDriver recorder in recorders)
                            if (recorder.DeviceIds.ContainsValue(equid))
                            {
                                LeaveDone = true;
                                if (recorder.ProgramSettings.DisableSaveCTIData)
                                {
                                    Trace.WriteLine(string.Format("Saving of CTI data is disabled on recorder {0}, ignoring Leave command.", recorder.ProgramSettings.EquipmentId), "ucevent");
                                    break;
                                }
                                device = devsChannels[equid.ToString()];
                                chan = new Channel(device.get_Value("Group", string.Empty).ToString(), int.Parse(device.get_Value("Channel", "0").ToString()));
                                Trace.WriteLine(string.Format("Removing tel from call currently on device {0}", recorder.DeviceIds[chan].ToString()), "ucevent");
                                recorder.DeviceLeaveConnection(chan, command.get_Value("ConnectedTel", string.Empty).ToString());
                                break;
                            }
                        if (!LeaveDone)
                            Trace.WriteLine("Could not process Leave command, DeviceId was not found in any recorder", "warning");
                        break;
                    // Same search as ENTER. However, a successful SetData does not leave the loop,
                    // so every driver whose DeviceIds holds the GUID receives the data. A driver
                    // with CTI saving disabled still ends the search where it is found.
                    case "SETDATA":
                        devid = command.get_Value("DeviceId", string.Empty).ToString();
                        equid = Guid.Empty;
                        if (!string.IsNullOrEmpty(devid))
                            equid = new Guid(devid);
                        if (equid.Equals(Guid.Empty))
                        {
                            Trace.WriteLine("Cannot process SetData command, no DeviceId present", "warning");
                            break;
                        }
                        Trace.WriteLine("Searching for device id " + devid, "ucevent");
                        bool SetDataDone = false;
                        foreach (IDriver recorder in recorders)
                            if (recorder.DeviceIds.ContainsValue(equid))
                            {
                                SetDataDone = true;
                                if (recorder.ProgramSettings.DisableSaveCTIData)
                                {
                                    Trace.WriteLine(string.Format("Saving of CTI data is disabled on recorder {0}, ignoring SetData command.", recorder.ProgramSettings.EquipmentId), "ucevent");
                                    break;
                                }
                                device = devsChannels[equid.ToString()];
                                chan = new Channel(device.get_Value("Group", string.Empty).ToString(), int.Parse(device.get_Value("Channel", "0").ToString()));
                                Trace.WriteLine(string.Format("Setting data on call currently on device {0}", recorder.DeviceIds[chan].ToString()), "ucevent");
                                recorder.SetData(chan, command.get_Value("Data", string.Empty).ToString());
                            }
                        if (!SetDataDone)
                            Trace.WriteLine("Could not process SetData command, DeviceId was not found in any recorder", "warning");
                        break;
                    // PING and SET need no action beyond the trace.
                    case "PING":
                        Trace.WriteLine("Received ping from server", "ucevent");
                        break;
                    case "SET":
                        Trace.WriteLine("Received changes from UC server", "ucevent");
                        break;
                    default:
                        Trace.WriteLine(string.Format("Ignoring unknown command '{0}'", cmd), "ucevent");
                        break;
                }
                Trace.WriteLine("Finished processing non-system event command: " + cmd);
            }
            catch (Exception x)
            {
                Trace.WriteLine("Exception processing non-system event: " + x.ToString(), "ucevent");
            }
        }
        /// <summary>
        /// Single consumer of queueUCEvents. It checks the stop event without blocking on every
        /// pass and sleeps on the queue's monitor while the queue is empty; the three session
        /// callbacks PulseAll after each enqueue. Events are dequeued under the lock but processed
        /// outside it, so callbacks can keep enqueuing during a long handler. Handlers run strictly
        /// one at a time, in arrival order.
        /// </summary>
        static void ServiceUCEvents()
        {
            try
            {
                Trace.WriteLine("Starting UC Event processing...", "ucevent");
                while (!stop.WaitOne(0, false))
                {
                    dbPacket evt = null;
                    lock (queueUCEvents)
                    {
                        // Monitor.Wait releases the lock while sleeping and takes it back before
                        // returning.
                        if (queueUCEvents.Count == 0)
                            Monitor.Wait(queueUCEvents);
                        // Check again - we may have been waiting for a stopping event
                        if (stop.WaitOne(0, false))
                            return;
                        // The count is checked again because a wakeup does not guarantee an item
                        // is waiting.
                        if (queueUCEvents.Count > 0)
                            evt = queueUCEvents.Dequeue();
                        // Wakes any other thread waiting on the queue monitor once this dequeue is
                        // done.
                        Monitor.PulseAll(queueUCEvents);
                    }
                    if (evt != null)
                    {
                        // Process event
                        ProcessUCEvent(evt);
                        evt = null;
                    }
                }
            }
            catch (Exception x)
            {
                Trace.WriteLine("Exception servicing events: " + x.ToString(), "ucevent");
            }
        }
        /// <summary>
        /// Body of the engine thread. The queue and its consumer thread exist before
        /// AutoConnectService is called, because every session callback enqueues into
        /// queueUCEvents. If the queue already exists, it is cleared under its lock so events left
        /// from an earlier run are discarded.
        /// </summary>
        private static void Run()
        {
            try
            {
                Trace.WriteLine("Engine running", "info");

                // Create a UC session
                sessUC = new Session();
                sessUC.AsyncEvents = true;
                sessUC.AsyncEvent += new Session.AsyncEventEventHandler(OnSessUC_AsyncEvent);
                sessUC.AsyncResponse += new Session.AsyncResponseEventHandler(OnSessUC_AsyncResponse);
                sessUC.AsyncMonitor += new Session.AsyncMonitorEventHandler(OnSessUC_AsyncMonitor);
                // Create the event queue and server thread
                if (queueUCEvents == (System.Collections.Generic.Queue<dbPacket>)null)
                    queueUCEvents = new Queue<dbPacket>();
                else
                    lock (queueUCEvents)
                        queueUCEvents.Clear();
                Thread svcEvents = new Thread(ServiceUCEvents);
                svcEvents.Name = "UCEvents";
                // As a background thread, the event consumer does not keep the process alive on
                // its own.
                svcEvents.IsBackground = true;
                svcEvents.Start();

                // Connect to server
                ucserver = Properties.Settings.Default.UCServer;
                Trace.WriteLine("Connecting to UC server " + ucserver + "...", "engine");
                sessUC.AutoConnectService(ucserver, "Recording", "SVC", string.Empty, "Connect");

                /* At this time, we are at the mercy of the UC session thread.
                 * It will be continuously attempting to connect to the UC Server and maintain the connection.
                 * However, as we are an external driver, we are doing so with no active login, meaning
                 * we have no access to anything.
                 * Therefore, we must wait until we get the AsyncEvents.Session.Ready event. */

                // Wait to stop...
                stop.WaitOne();

                // Stop recorders
                Trace.WriteLine("Engine stopping", "info");

                // recorders starts as an empty list, so if READY never arrived there is nothing to
                // stop here.
                foreach (IDriver recorder in recorders)
                    recorder.Stop();
            }
            catch (Exception x)
            {
                Trace.WriteLine("Exception in Engine.Run: " + x.Message, "exception");
            }
        }
        #region -- Async Event Handlers --
        /// <summary>
        /// Like the other session callbacks, this does no processing itself. It wraps the data in a
        /// named packet, enqueues it under the lock and pulses the consumer. ProcessUCEvent has no
        /// case for the resulting AsyncMonitor packet, so it is only traced there.
        /// </summary>
        static void OnSessUC_AsyncMonitor(string monitorId, string eventName, dbPacket packet)
        {
            try
            {
                Trace.WriteLine(string.Format("Monitor '{0}' received event '{1}': {2}", monitorId, eventName, packet.OuterXml), "ucevent");
                dbPacket final = new dbPacket("AsyncMonitor");
                final.set_Value("Id", null, monitorId);
                final.set_Value("Name", null, eventName);
                final.Append(packet);
                // Queue event
                lock (queueUCEvents)
                {
                    queueUCEvents.Enqueue(final);
                    Monitor.PulseAll(queueUCEvents);
                    Trace.WriteLine(string.Format("Event queue is {0} long", queueUCEvents.Count), "ucevent");
                }
            }
            catch (Exception x)
            {
                Trace.WriteLine("Exception handling AsyncMonitor: " + x.ToString(), "ucevent");
            }
        }
        /// <summary>
        /// The request tag becomes the wrapper's Id, which ProcessResponse switches on. The server
        /// result's packet is appended so ProcessResponse can read it back as a sub-packet.
        /// </summary>
        static void OnSessUC_AsyncResponse(string requestId, dbResult result)
        {
            try
            {
                Trace.WriteLine(string.Format("Response to '{0}' received: {1}", requestId, result.Packet.OuterXml), "ucevent");
                dbPacket final = new dbPacket("AsyncResponse");
                final.set_Value("Id", null, requestId);
                final.Append(result.Packet);
                // Queue event
                lock (queueUCEvents)
                {
                    queueUCEvents.Enqueue(final);
                    Monitor.PulseAll(queueUCEvents);
                    Trace.WriteLine(string.Format("Event queue is {0} long", queueUCEvents.Count), "ucevent");
                }
            }
            catch (Exception x)
            {
                Trace.WriteLine("Exception handling AsyncResponse: " + x.ToString(), "ucevent");
            }
        }
        /// <summary>
        /// Forwards a driver's own update to the server with dbSet. The "UpdateUC" tag makes the
        /// reply show up only as a trace line in ProcessResponse.
        /// </summary>
        static void OnRecorder_UpdateUCServer(object sender, UpdateUCServerEventArgs e)
        {
            try
            {
                Trace.WriteLine("Updating UC Server: " + ((dbPacket)e.Filter).DebugOutput("") + " = " + ((dbPacket)e.Values).DebugOutput(""), "engine");
                sessUC.dbSet(e.Entity, e.Filter, e.Values, null, "UpdateUC");
            }
            catch (Exception x)
            {
                Trace.WriteLine("Exception handling UpdateUCServer: " + x.Message, "exception");
            }
        }
        /// <summary>
        /// A null or empty list creates one ER from application settings; its CreateER reply
        /// triggers GetERs again. Otherwise the old drivers are stopped and a new list is built. A
        /// repeated READY therefore rebuilds every driver from scratch.
        /// </summary>
        private static void OnGotERs(dbPacketList equipments)
        {
            try
            {
                if (equipments == null || equipments.Count == 0)
                {
                    Trace.WriteLine("No ERs returned. Creating...", "ucevent");

                    // Create packet with values
                    dbValues values = new dbValues();
                    values.set_Value("Name", null, "UCRecorder");
                    values.set_Value("Recorder", null, Properties.Settings.Default.DriverType);
                    values.set_Value("ClassType", null, "ER");
                    values.set_Value("PbxEquipmentId", null, Properties.Settings.Default.EquipmentPBXId);
                    values.set_Value("EventCombiningTimeout", null, Properties.Settings.Default.EventCombiningTimeout);
                    // Booleans are stored as "1" or "0", the same encoding GetSettings reads back.
                    values.set_Value("IncomingCallerTelPrependZero", null, Properties.Settings.Default.IncomingCallerTelPrependZero ? "1" : "0");

                    sessUC.dbCreate("EQUIPMENT", values, null, "CreateER");
                }
                else
                {
                    Trace.WriteLine(string.Format("Initializing {0} ERs...", equipments.Count), "ucevent");

                    foreach (IDriver oldRecorder in recorders)
                        oldRecorder.Stop();
                    recorders = new List<IDriver>(equipments.Count);
                    dbFilter chFilter = new dbFilter();
                    foreach (dbPacket equipment in equipments)
                    {
                        IDriver recorder;
                        // The Recorder value picks the driver class: SENSE maps to RetellDriver
                        // and HYPER to SumihiroDriver. Any other value hits continue, so that
                        // record gets no driver, no hosting and no DC request.
                        switch (equipment.get_Value("Recorder", string.Empty).ToString().ToUpperInvariant())
                        {
                            case "SENSE":
                                recorder = new RetellDriver();
                                break;
                            case "HYPER":
                                recorder = new SumihiroDriver();
                                break;
                            default:
                                Trace.WriteLine("Unrecognized driver type", "info");
                                continue;
                        }
                        // GetSettings throws on a non-GUID Id or PbxEquipmentId. That aborts the
                        // whole loop through the catch, leaving recorders holding only the drivers
                        // built so far, and GetAllDCs is never sent.
                        recorder.ProgramSettings = GetSettings(equipment);
                        recorder.DriverSettings = equipment.get_SubPacket("DriverSettings", false);
                        Trace.WriteLine(string.Format("DriverSettings = {0}", recorder.DriverSettings.DebugOutput("")));
                        recorders.Add(recorder);
                        Trace.WriteLine("Hosting ER " + recorder.ProgramSettings.EquipmentId, "ucevent");
                        // The "HostER" and "SetState" tags match no case in ProcessResponse, so
                        // their replies are ignored.
                        sessUC.dbHost("EQUIPMENT", string.Empty, new dbHosts(recorder.ProgramSettings.EquipmentId.ToString()), null, "HostER");

                        Trace.WriteLine("Setting state to CONNECTED", "ucevent");
                        sessUC.dbSet("EQUIPMENT", new dbFilter("Id", recorder.ProgramSettings.EquipmentId), new dbValues("State=CONNECTED"), null, "SetState");

                        Trace.WriteLine("Finding DCs...", "ucevent");
                        dbFilter flt = new dbFilter("EquipmentId=" + recorder.ProgramSettings.EquipmentId.ToString());
                        // Handlers are attached before any device request is sent, and well before
                        // the GetAllDCs reply starts the driver.
                        recorder.DevicesOnline += new DevicesOnlineEventHandler(OnRecorder_DevicesOnline);
                        recorder.DevicesOffline += new DevicesOfflineEventHandler(OnRecorder_DevicesOffline);
                        recorder.UpdateUCServer += new UpdateUCServerEventHandler(OnRecorder_UpdateUCServer);
                        // The tag "GetDCs:<guid>" lets ProcessResponse hand this reply to OnGotDCs
                        // for the driver with that EquipmentId.
                        sessUC.dbGet("DEVICE", flt, null, null, null, "GetDCs:" + recorder.ProgramSettings.EquipmentId.ToString());
                        // chFilter collects one EquipmentId entry per hosted driver so that a
                        // single GetAllDCs request covers them all.
                        chFilter.AppendValues("EquipmentId=" + recorder.ProgramSettings.EquipmentId.ToString());
                        recorder.ConnectionUpdate += new ConnectionUpdateEventHandler(OnRecorder_ConnectionUpdate);
                    }
                    Trace.WriteLine("Getting DCs for all ERs: " + chFilter.OuterXml + "...", "ucevent");
                    sessUC.dbGet("DEVICE", chFilter, null, null, null, "GetAllDCs");
                }
            }
            catch (Exception x)
            {
                Trace.WriteLine("Exception processing ERs: " + x.ToString(), "ucevent");
            }
        }
        /// <summary>
        /// Builds a driver's settings from an equipment record. Each missing value falls back to
        /// the application setting. Booleans count as true only for the text "1". For example, a
        /// record without DisableSaveCTIData while the setting is true gets the default "1", which
        /// gives true. EventCombiningTimeout is later used as the Timer delay in milliseconds in
        /// OnRecorder_ConnectionUpdate.
        /// </summary>
        static RecorderSettings GetSettings(dbPacket p)
        {
            RecorderSettings settings = new RecorderSettings();
            settings.DriverType = p.get_Value("Recorder", string.Empty).ToString();
            settings.EquipmentPBXId = new Guid(p.get_Value("PbxEquipmentId", Properties.Settings.Default.EquipmentPBXId).ToString());
            // EquipmentId comes from the packet's own Id, not from a named value, and must parse
            // as a GUID.
            settings.EquipmentId = new Guid(p.Id);
            settings.EventCombiningTimeout = Convert.ToInt32(p.get_Value("EventCombiningTimeout", Properties.Settings.Default.EventCombiningTimeout.ToString()).ToString());
            settings.IncomingCallerTelPrependZero = p.get_Value("IncomingCallerTelPrependZero", Properties.Settings.Default.IncomingCallerTelPrependZero ? "1" : "0").ToString()== "1";
            settings.DisableSaveCTIData= p.get_Value("DisableSaveCTIData", Properties.Settings.Default.DisableSaveCTIData ? "1" : "0").ToString() == "1";
            Trace.WriteLine(string.Format("Settings = Driver:{0}, EPID:{1}, EventCombiningTimeout:{2}, IncomingCallerTelPrependZero:{3}, DisableSaveCTIData:{4}", settings.DriverType, settings.EquipmentPBXId, settings.EventCombiningTimeout, settings.IncomingCallerTelPrependZero, settings.DisableSaveCTIData),"engine");
            return settings;
        }
        /// <summary>
        /// Fills a driver's DeviceIds from its DC records. A null list is ignored. A channel that
        /// is already mapped keeps its first GUID, for example one added earlier by a CreateDC
        /// reply. A record missing Channel maps to index 0. A bad value throws and stops loading
        /// the remaining records.
        /// </summary>
        private static void OnGotDCs(dbPacketList channels, IDriver recorder)
        {
            try
            {
                if (channels != null)
                {
                    Trace.WriteLine(string.Format("Found {0} DCs for equipment {1}", channels.Count, recorder.ProgramSettings.EquipmentId), "ucevent");
                    foreach (dbPacket channel in channels)
                    {
                        Channel chan = new Channel(
                            channel.get_Value("Group", string.Empty).ToString(),
                            Convert.ToInt32(channel.get_Value("Channel", 0)));
                        if (recorder.DeviceIds.ContainsKey(chan))
                            Trace.WriteLine(string.Format("Channel {0} ({1}.{2}) is already loaded. Ignoring", chan.ToString(), chan.Group, chan.Index), "ucevent");
                        else
                        {
                            recorder.DeviceIds.Add(chan, new Guid(channel.Id));
                            Trace.WriteLine(string.Format("Loaded channel {0} ({1}.{2}): {3}", chan.ToString(), chan.Group, chan.Index, channel.Id), "ucevent");
                        }
                    }
                }
            }
            catch (Exception x)
            {
                Trace.WriteLine("Exception loading channels: " + x.ToString(), "ucevent");
            }
        }
        #endregion
        #region -- UC Server Event Handlers --
        /// <summary>
        /// packet may be null; the event is still queued with only Category and Name, which is all
        /// the SYSTEM handling in ProcessUCEvent reads.
        /// </summary>
        static void OnSessUC_AsyncEvent(string eventCategory, string eventName, dbPacket packet)
        {
            try
            {
                string pout = string.Empty;
                if (packet != null)
                    pout = packet.OuterXml;
                Trace.WriteLine(string.Format("Event '{0}'.'{1}' received: {2}", eventCategory, eventName, pout), "ucevent");

                dbPacket final = new dbPacket("AsyncEvent");
                final.set_Value("Category", null, eventCategory);
                final.set_Value("Name", null, eventName);
                if (packet != null)
                    final.Append(packet);

                // Queue event
                lock (queueUCEvents)
                {
                    queueUCEvents.Enqueue(final);
                    Monitor.PulseAll(queueUCEvents);
                    Trace.WriteLine(string.Format("Event queue is {0} long", queueUCEvents.Count), "ucevent");
                }
            }
            catch (Exception x)
            {
                Trace.WriteLine("Exception handling AsyncEvent: " + x.Message, "exception");
            }
        }
        /// <summary>
        /// One dbSet marks every DEVICE record of this equipment and group OFFLINE; local DeviceIds
        /// and connections are left unchanged.
        /// </summary>
        static void OnRecorder_DevicesOffline(object sender, DevicesOfflineEventArgs e)
        {
            try
            {
                IDriver recorder = (IDriver)sender;

                Trace.WriteLine("Group " + e.Group + " offline", "event");
                sessUC.dbSet("DEVICE", new dbFilter("EquipmentId=" + recorder.ProgramSettings.EquipmentId + ",Group=" + e.Group), new dbValues("State=OFFLINE"), null, "Offline");
            }
            catch (Exception x)
            {
                Trace.WriteLine("Exception handling DevicesOffline: " + x.Message, "exception");
            }
        }
        /// <summary>
        /// Three steps in order. First, request a DC for each channel 0..ChannelCount-1 that is
        /// missing from DeviceIds. Next, idle and drop each listed existing connection. Finally,
        /// mark the group ONLINE. activity names the current step so the exception trace shows
        /// where it failed.
        /// </summary>
        static void OnRecorder_DevicesOnline(object sender, DevicesOnlineEventArgs e)
        {
            string activity = "handling event";
            try
            {
                IDriver recorder = (IDriver)sender;

                Trace.WriteLine("Group " + e.Group + " online (with " + e.ChannelCount + " channels). Group's existing connections (if any) will be removed...", "event");
                // Add new devices (if not already there)
                for (int i = 0; i < e.ChannelCount; i++)
                    if (!recorder.DeviceIds.ContainsKey(new Channel(e.Group, i)))
                    {
                        Trace.WriteLine(string.Format("Creating C{0}{1:0#}...", e.Group, i));
                        // For group "A" and i = 5, the format "{1:0#}" gives "05", so ShortName is
                        // "CA05" and Name is "Channel A05". The tag becomes "CreateDC:<guid>:A.5",
                        // which ProcessResponse parses back into the channel. The request is sent
                        // asynchronously, and DeviceIds only gains the channel when that reply is
                        // processed.
                        dbValues values = new dbValues(string.Format("Group={0},Channel={1},ShortName=C{0}{1:0#},Name=Channel {0}{1:0#},ClassType=DC,EquipmentId={2}", e.Group, i, recorder.ProgramSettings.EquipmentId));
                        sessUC.dbCreate("DEVICE", values, null, string.Format("CreateDC:{0}:{1}.{2}", recorder.ProgramSettings.EquipmentId, e.Group, i));
                    }

                // Remove pre-existing device connections
                activity = "enumerating removal list";
                foreach (Guid connId in e.ExistingConnections)
                {
                    activity = "checking connection exists";
                    // Only connections that OnRecorder_ConnectionUpdate added to connsCalls can be
                    // closed; other ids are traced and skipped.
                    if (connsCalls.ContainsKey(connId) && connsCalls[connId] != null)
                    {
                        Connection conn = connsCalls[connId];
                        activity = "getting filename";
                        string fn = conn.Filename;
                        activity = "setting state";
                        // The state is set to Idle before Send so the server receives the closing
                        // state. The entry is removed only afterwards, so a failing Send leaves it
                        // in connsCalls.
                        conn.State = ConnectionState.Idle;

                        // Send to server.
                        activity = "updating server";
                        conn.Send(sessUC);

                        // Remove shadow list
                        activity = "removing connection";
                        connsCalls.Remove(connId);
                    }
                    else
                    {
                        activity = "logging no connection warning";
                        Trace.WriteLine("Can't remove non-existant connection " + connId, "warning");
                    }
                }
                activity = "logging new connection count";
                Trace.WriteLine(string.Format("Group online caused existing connections removal. There are now {0} total connections", connsCalls.Count), "conns");

                activity = "setting server state to online";
                sessUC.dbSet("DEVICE", new dbFilter("EquipmentId=" + recorder.ProgramSettings.EquipmentId + ",Group=" + e.Group), new dbValues("State=ONLINE"), null, "Online");

                activity = "exiting handler";
            }
            catch (Exception x)
            {
                Trace.WriteLine(string.Format("Exception handling DevicesOnline while {0}: {1}", activity, x.Message), "exception");
            }
        }
        /// <summary>
        /// Merges a driver's connection report into connsCalls. An empty Id means a new call: a
        /// fresh GUID is created unless the report is Idle, and the call id is mapped to it in the
        /// driver's ConnectionIds. A known Id gets only the fields that carry a value, so null or
        /// empty strings, Empty enums and zero SecsToConnect mean "unchanged". An unknown non-empty
        /// Id leaves c null, and the report is dropped.
        /// </summary>
        static void OnRecorder_ConnectionUpdate(object sender, ConnectionUpdateEventArgs e)
        {
            try
            {
                IDriver recorder = (IDriver)sender;

                Trace.WriteLine(e.Connection.ToString(0), "event");
                Connection c = null;
                if (e.Connection.Id.Equals(Guid.Empty))
                {
                    if (e.Connection.State != ConnectionState.Idle)
                    {
                        c = new Connection(Guid.NewGuid());
                        c.CalledTel = e.Connection.CalledTel;
                        c.CallerTel = e.Connection.CallerTel;
                        c.DeviceId = e.Connection.DeviceId;
                        c.Direction = e.Connection.Direction;
                        c.State = e.Connection.State;
                        // For a new connection the driver's CallId becomes the Filename.
                        c.Filename = e.CallId;
                        c.SecsToConnect = e.Connection.SecsToConnect;
                        connsCalls.Add(c.Id, c);
                        Trace.WriteLine("Event causes connection addition. There are now " + connsCalls.Count, "conns");
                        recorder.ConnectionIds.Add(e.CallId, c.Id);
                    }
                    else
                        Trace.WriteLine(string.Format("Don't care about {0} connection with unknown id. Ignoring", e.Connection.State), "conns");
                }
                else if (connsCalls.ContainsKey(e.Connection.Id))
                {
                    c = connsCalls[e.Connection.Id];
                    if (!string.IsNullOrEmpty(e.Connection.CalledTel))
                        c.CalledTel = e.Connection.CalledTel;
                    if (!string.IsNullOrEmpty(e.Connection.CallerTel))
                        c.CallerTel = e.Connection.CallerTel;
                    if (!e.Connection.DeviceId.Equals(Guid.Empty))
                        c.DeviceId = e.Connection.DeviceId;
                    if (e.Connection.Direction != ConnectionDirection.Empty)
                        c.Direction = e.Connection.Direction;
                    if (e.Connection.State != ConnectionState.Empty)
                        c.State = e.Connection.State;
                    if (!string.IsNullOrEmpty(e.Connection.Filename))
                        c.Filename = e.Connection.Filename;
                    if (!string.IsNullOrEmpty(e.Connection.Muted))
                        c.Muted = e.Connection.Muted;
                    if (e.Connection.SecsToConnect != 0)
                        c.SecsToConnect = e.Connection.SecsToConnect;
                }
                if (c != null)
                {
                    // If no device, then this is a shadow connection to route calls to the correct ER. Ignore!
                    if (!c.DeviceId.Equals(Guid.Empty))
                    {
                        // Remove idle connections
                        if (c.State == ConnectionState.Idle || c.Changes.Count > 0)
                        {
                            if (c.State == ConnectionState.Idle)
                            {
                                // The local c still holds the connection after removal, so the
                                // final Idle state is still sent below.
                                connsCalls.Remove(c.Id);
                                recorder.ConnectionIds.Remove(e.CallId);
                                Trace.WriteLine("Event causes connection removal. There are now " + connsCalls.Count, "conns");
                            }
                            // Stop sending: state->Idle
                            // Stop sending: muted->Yes
                            if (!string.IsNullOrEmpty(c.Changes.get_Value("State", string.Empty).ToString()) || !string.IsNullOrEmpty(c.Changes.get_Value("Muted", string.Empty).ToString()))
                                c.Send(sessUC);
                            else if (c.SendTimer != null)
                            {
                                Trace.WriteLine("Re-queuing changes " + c.Changes.OuterXml, "engine");
                                c.SendTimer.Change(recorder.ProgramSettings.EventCombiningTimeout, -1);
                            }
                            else
                            {
                                Trace.WriteLine("Queuing changes " + c.Changes.OuterXml, "engine");
                                c.SendTimer = new Timer(new TimerCallback(c.Send), sessUC, recorder.ProgramSettings.EventCombiningTimeout, -1);
                            }
                        }
                    }
                }
            }
            catch (Exception x)
            {
                Trace.WriteLine("Exception handling ConnectionUpdate: " + x.Message, "exception");
            }
        }
        #endregion
        /// <summary>
        /// Default address, replaced in Run by the UCServer setting before connecting.
        /// </summary>
        static string ucserver = "127.0.0.1";
        /// <summary>
        /// Live connections keyed by the GUID the engine assigns in OnRecorder_ConnectionUpdate;
        /// DevicesOnline also removes entries from it.
        /// </summary>
        private static Dictionary<Guid, Connection> connsCalls = new Dictionary<Guid, Connection>();
        /// <summary>
        /// Starts empty so the loops in Run, ProcessResponse and ProcessNonSystemEvent are harmless
        /// before any ER arrives. OnGotERs replaces it with a new list on each rebuild.
        /// </summary>
        static List<IDriver> recorders = new List<IDriver>(0);
        /// <summary>
        /// Created in Run; it is null until then, so no handler here can run before Start.
        /// </summary>
        static Session sessUC;
        private static Thread engine;                 // Primary engine thread
        /// <summary>
        /// A manual-reset event stays signalled once set, so both Run and ServiceUCEvents observe
        /// the stop.
        /// </summary>
        private static ManualResetEvent stop = new ManualResetEvent(false); // Thread stopping signal
        /// <summary>
        /// Set by the GetAllDCs reply and extended by CreateDC replies; it is indexed by device id
        /// text when handling commands.
        /// </summary>
        private static dbPacketList devsChannels;
        /// <summary>
        /// The queue object is also the monitor used for Wait and PulseAll between the three
        /// callbacks and ServiceUCEvents.
        /// </summary>
        private static Queue<dbPacket> queueUCEvents;       // Queue of buffered events to be sent to Server thread
    }
}
