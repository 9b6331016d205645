/*
 * Connects to a telephony server through the IVRLLA library, tracks each live call in a dictionary
 * keyed by call id, and turns the library's callbacks into ConnectionUpdate, DevicesOnline and
 * DevicesOffline events. Start registers the callbacks and retries the connection until it
 * succeeds. Alerting adds a call, channel info, DTMF and connect update it, and disconnect removes
 * it. PauseRecording and ContinueRecording find a call by box and channel and ask the server to
 * stop or resume recording. SaveCTIData writes call-matching data into a SQL Server database
 * through a lazily opened connection that later calls share.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Threading;
using IvrLla;
using Microsoft.Win32;
using UCClient;

namespace UCRecorder{
    public class RetellDriver : IDriver {
        public event ConnectionUpdateEventHandler ConnectionUpdate;
        public event DevicesOfflineEventHandler DevicesOffline;
        public event DevicesOnlineEventHandler DevicesOnline;
        /// <summary>
        /// Subscriptions are accepted and dropped: the accessors store nothing, so this class never
        /// raises this event.
        /// </summary>
        public event UpdateUCServerEventHandler UpdateUCServer {
            add { }
            remove {}
        }

        /// <summary>
        /// Maps a call id to the connection Guid put on outgoing updates; read here to tag events,
        /// and cleared when a card comes online.
        /// </summary>
        public Dictionary<string, Guid> ConnectionIds {get; private set;}
        /// <summary>
        /// Maps a box/channel pair to a device Guid; IVRchannelInfo reads it to attach a device to
        /// an update.
        /// </summary>
        public Dictionary<Channel, Guid> DeviceIds {get; private set;}
        public RecorderSettings ProgramSettings {get; set;}

        /// <summary>
        /// Party code passed to the record stop and start requests, and cast to CallParty in the
        /// trace line.
        /// </summary>
        private const int PartyCalled = 2;

        private string server;
        private string port;
        private string user;
        private string password;

        private string connstr;
        /// <summary>
        /// When set, each pause, mute or resume attempt is appended to mutes.log in the current
        /// directory.
        /// </summary>
        private bool logMuteAttempts;
        /// <summary>
        /// When set, SaveContact returns without touching the phonebook table.
        /// </summary>
        private bool disablePhonebook;
        /// <summary>
        /// Created on the first SaveCTIData call and kept for later calls; reopened there whenever
        /// its state is not Open.
        /// </summary>
        private SqlConnection sqlconn;

        /// <summary>
        /// Live calls keyed by the server's call id: added by IVRalertingEx, removed by
        /// IVRdisconnected, and cleared when a card comes online.
        /// </summary>
        private Dictionary<string, SenseCall> calls = new Dictionary<string, SenseCall>();

        private enum RecordingState {
            RECORD_NORMAL = 0x00,    /* recording enabled */
            RECORD_NOTHING = 0x01,   /* recording disabled */
            RECORD_SILENCE = 0x02,   /* muting */
            RECORD_STOP_SEGMENT = 0x03 /* truncate recording, continue with new segment */
        }

        public RetellDriver() {
            server = "127.0.0.1";
            port = "9803";
            user = password = connstr = string.Empty;
            this.logMuteAttempts = false;
            this.sqlconn = null;
            this.ProgramSettings = new RecorderSettings();
            this.DeviceIds = new Dictionary<Channel, Guid>();
            this.ConnectionIds = new Dictionary<string, Guid>();
            // Assigning an empty packet runs the setter below, so connstr is assembled from the
            // default server, the SENSE instance, the sense catalog and the sa user.
            this.DriverSettings = new dbPacket();
            this.calls = new Dictionary<string, SenseCall>();
        }

        /// <summary>
        /// Builds a fresh packet from the current fields on every read; the two flags are written
        /// as "1" or "0".
        /// </summary>
        public dbPacket DriverSettings {
            get {
                dbPacket ret = new dbPacket("DriverSettings");
                ret.set_Value("SenseIP", null, server);
                ret.set_Value("SensePort", null, port);
                ret.set_Value("SenseUser", null, user);
                ret.set_Value("SensePassword", null, password);
                ret.set_Value("ConnStr", null, connstr);
                ret.set_Value("LogMutes", null, logMuteAttempts ? "1" : "0");
                ret.set_Value("DisablePhonebook", null, disablePhonebook ? "1" : "0");

                return ret;
            }

            set {
                // Each field reads its key with its current value as the fallback, so a key the
                // packet does not set leaves that setting as it was. A flag is true only for the
                // text "1".
                server = value.get_Value("SenseIP", server).ToString();
                port = value.get_Value("SensePort", port).ToString();
                user = value.get_Value("SenseUser", user).ToString();
                password = value.get_Value("SensePassword", password).ToString();
                logMuteAttempts = value.get_Value("LogMutes", logMuteAttempts).ToString() == "1";
                disablePhonebook = value.get_Value("DisablePhonebook", disablePhonebook).ToString() == "1";

                // An explicit connection string is used as given; otherwise one is assembled from
                // the separate database keys below.
                connstr = value.get_Value("SenseConnectionString", string.Empty).ToString();
                if (string.IsNullOrEmpty(connstr)) {
                    string pwd;
                    try {
                        // The default database password comes from a registry value under HKLM. If
                        // the key is missing, OpenSubKey returns null and the call on it throws,
                        // so the catch falls back to the same fixed default.
                        RegistryKey rk = Registry.LocalMachine.OpenSubKey("software\\Retell\\Sense");
                        pwd = Convert.ToString(rk.GetValue("Sense2", "<sense-db-password>"));
                        rk.Close();
                    }
                    catch (Exception) {
                        pwd = "<sense-db-password>";
                    }

                    // A full data source overrides server and instance; otherwise they are joined
                    // as server\instance, e.g. host "db1" with the default instance gives
                    // "db1\SENSE".
                    string ds = value.get_Value("SenseDataSource", string.Empty).ToString();
                    if (string.IsNullOrEmpty(ds)) {
                        ds = string.Format("{0}\\{1}", value.get_Value("SenseDatabaseServer", server).ToString(),
                                           value.get_Value("SenseDatabaseInstance", "SENSE").ToString());
                    }

                    // SenseDatabasePassword overrides the registry password; the catalog and user
                    // fall back to sense and sa.
                    connstr = string.Format("Data Source={0};Initial Catalog={1};User Id={2};Password={3}",
                                            ds,
                                            value.get_Value("SenseDatabase", "sense").ToString(),
                                            value.get_Value("SenseDatabaseUser", "sa").ToString(),
                                                            value.get_Value("SenseDatabasePassword", pwd).ToString()
                    );
                }
            }
        }

        public void SetData(Channel channel, string data) {
        }

        public void DeviceEnterConnection(Channel channel, string ext) {
        }

        public void DeviceLeaveConnection(Channel channel, string ext) {
        }

        /// <summary>
        /// Finds the first tracked call whose Box, as text, equals the channel group and whose
        /// Channel equals the index. It asks the server to stop recording with the silence or
        /// nothing state and raises one ConnectionUpdate. If no call matches, CallId stays empty
        /// and no event is raised.
        /// </summary>
        public void PauseRecording(Channel ch, bool silence) {
            ConnectionUpdateEventArgs cuea = new ConnectionUpdateEventArgs();
            foreach (SenseCall sc in calls.Values) {
                if (sc.Box.ToString() == ch.Group && sc.Channel == ch.Index) {
                    Trace.WriteLine(string.Format("Pausing {0}.{1} call {3} - ({2})", ch.Group, ch.Index, silence ? "silencing" : "pausing", sc.Id), "driver");

                    cuea.CallId = sc.Id;
                    var result = IVRLLA.IvrReqStopRecord(sc.Box, sc.Id, PartyCalled, (int)(silence ? RecordingState.RECORD_SILENCE : RecordingState.RECORD_NOTHING));
                    Trace.WriteLine(string.Format("{0} = IvrReqStopRecord({1}, {2}, {3}, {4})", result, sc.Box, sc.Id, (CallParty)PartyCalled, silence ? RecordingState.RECORD_SILENCE : RecordingState.RECORD_NOTHING), "driver");

                    // A zero result means the request succeeded, so the connection is reported
                    // muted ("1"); any other result reports "0".
                    cuea.Connection.Muted = result == 0 ? "1" : "0";
                    // The matched call id must already be in ConnectionIds; otherwise the indexer
                    // throws and the exception leaves this method.
                    cuea.Connection.Id = this.ConnectionIds[cuea.CallId];

                    // A failure to write the log is traced and does not stop the update.
                    if (this.logMuteAttempts) {
                        try {
                            File.AppendAllText(Path.Combine(Directory.GetCurrentDirectory(), "mutes.log")
                                , string.Format("{0}\tChannel {1}.{2}\t{5}\tCall {3}\tResult {4}\r\n",
                                                DateTime.Now, ch.Group, ch.Index, sc.Id, result, silence ? "Mute" : "Pause")
                            );
                        } catch (Exception ex) {
                            Trace.WriteLine("Could not log the pause/mute attempt: " + ex.ToString(), "driver");
                        }
                    }

                    // Only the first matching call is handled.
                    break;
                }
            }

            if (!string.IsNullOrEmpty(cuea.CallId)) this.ConnectionUpdate(this, cuea);
        }

        /// <summary>
        /// Mirrors PauseRecording with a resume request in the normal recording state.
        /// </summary>
        public void ContinueRecording(Channel ch) {
            ConnectionUpdateEventArgs cuea = new ConnectionUpdateEventArgs();
            foreach (SenseCall sc in calls.Values) {
                if (sc.Box.ToString() == ch.Group && sc.Channel == ch.Index) {
                    Trace.WriteLine(string.Format("Resuming {0}.{1} - call {2}", ch.Group, ch.Index, sc.Id), "driver");

                    cuea.CallId = sc.Id;
                    var result = IVRLLA.IvrReqRecord(sc.Box, sc.Id, PartyCalled, (int)RecordingState.RECORD_NORMAL);

                    // Here a zero result reports "0", and a failed resume keeps the connection
                    // reported as muted.
                    cuea.Connection.Muted = result == 0 ? "0" : "1";
                    cuea.Connection.Id = this.ConnectionIds[cuea.CallId];

                    if (this.logMuteAttempts) {
                        try {
                            File.AppendAllText(Path.Combine(Directory.GetCurrentDirectory(), "mutes.log")
                                , string.Format("{0}\tChannel {1}.{2}\tContinue\tCall {3}\tResult {4}\r\n",
                                                DateTime.Now, ch.Group, ch.Index, sc.Id, result)
                            );
                        } catch (Exception ex) {
                            Trace.WriteLine("Could not log the continue attempt: " + ex.ToString(), "driver");
                        }
                    }

                    break;
                }
            }

            if (!string.IsNullOrEmpty(cuea.CallId)) this.ConnectionUpdate(this, cuea);
        }

        /// <summary>
        /// The callbacks are set before connecting, so they are in place once the server starts
        /// delivering events.
        /// </summary>
        public void Start() {
            try {
                Trace.WriteLine("RetellDriver.Start", "driver");
                IVRLLA.csDescriptorCb = IVRcsDescriptor;
                IVRLLA.alertingExCb = IVRalertingEx;
                IVRLLA.channelInfoCb = IVRchannelInfo;
                IVRLLA.dtmfCb = IVRdtmf;
                IVRLLA.connectedCb = IVRconnected;
                IVRLLA.disconnectedCb = IVRdisconnected;

                // Retries until connectToServer returns 0, with no limit on attempts. The wait
                // doubles before each sleep while it is under 30000 ms: 938, 1876, 3752, 7504,
                // 15008, then 30016 ms, which then stays fixed. The sleep also runs once after a
                // successful connect, before the loop exits.
                int ret = -1;
                int waitTime = 469;
                while (ret != 0) {
                    ret = IVRLLA.connectToServer(server, port, user, password);
                    Trace.WriteLine(string.Format("connectToServer({0}, {1}, {2}, {3}) returned " + ret.ToString("x"), server, port, user, "***"), "driver");

                    if (waitTime < 30000) // add to wait time exponentially until 30 seconds
                        waitTime *= 2;
                    Thread.Sleep(waitTime);
                }
            } catch (Exception ex) {
                Trace.WriteLine("Exception in RetellDriver.Start: " + ex.Message, "exception");
            }
        }

        public void Stop() {
            Trace.WriteLine("RetellDriver.Stop", "driver");
            IVRLLA.destroy();
        }

	    /// <summary>
	    /// Handles only the MatchCall command. It opens the shared SQL connection if needed, saves
	    /// the caller and called contacts, and records each connection that has a contact number
	    /// but no file name. Finally it links the recorded call to the CTI call id. The result is
	    /// Successful only when that final UPDATE runs without throwing; any earlier missing piece
	    /// returns Failed.
	    /// </summary>
	    public SaveCTIDataResult SaveCTIData(dbPacket p) {
	        try {
                if (!p.get_Value("Command", string.Empty).ToString().Equals("MatchCall", StringComparison.OrdinalIgnoreCase)) {
                    Trace.WriteLine("Sense driver does not support live call matching", "driver");
                    return SaveCTIDataResult.Failed;
                }

	            if (this.sqlconn == null) {
                    Trace.WriteLine("Initializing connection to Sense database", "driver");
                    this.sqlconn = new SqlConnection(this.connstr);
	            }

                if (this.sqlconn.State != System.Data.ConnectionState.Open) {
                    Trace.WriteLine("Opening connection to Sense database", "driver");

                    try {
                        this.sqlconn.Open();
                    }
                    catch (Exception ex) {
                        Trace.WriteLine("Exception opening connection to Sense database: " + ex.Message, "exception");
                        return SaveCTIDataResult.Failed;
                    }
                }

                // find sense call-id
	            string sensecallid = string.Empty;
                dbPacket callPacket = p.get_SubPacket("CALL", false);
                if (callPacket == null) {
                    Trace.WriteLine("Cannot save cti data because don't know which call the data is for.", "driver");
                    return SaveCTIDataResult.Failed;
                } else {
                    // Contact errors are traced and do not stop the match. A contact is saved only
                    // when it has both a display name and a number.
                    try {
                        // save caller & called name/tel
                        dbPacket contactPacket = callPacket.get_SubPacket("CallerContact", false);
                        if (contactPacket != null && !string.IsNullOrEmpty(contactPacket.get_Value("DisplayName", string.Empty).ToString())
                            && !string.IsNullOrEmpty(contactPacket.get_Value("Tel", string.Empty).ToString())) {
                            this.SaveContact(contactPacket.get_Value("Tel", string.Empty).ToString(), contactPacket.get_Value("DisplayName", string.Empty).ToString());
                        }
                        contactPacket = callPacket.get_SubPacket("CalledContact", false);
                        if (contactPacket != null && !string.IsNullOrEmpty(contactPacket.get_Value("DisplayName", string.Empty).ToString())
                            && !string.IsNullOrEmpty(contactPacket.get_Value("Tel", string.Empty).ToString())) {
                            this.SaveContact(contactPacket.get_Value("Tel", string.Empty).ToString(), contactPacket.get_Value("DisplayName", string.Empty).ToString());
                        }

                    }
                    catch (Exception ex) {
                        Trace.WriteLine("Exception processing caller/called names from CTI data: " + ex.Message, "exception");
                    }

                    // The CTI call id must be non-empty. It is later parsed as a Guid for each
                    // connection, where a bad format fails only that connection.
                    string cticallid = callPacket.get_Value("Id", string.Empty).ToString();

                    if (cticallid == string.Empty) {
                        Trace.WriteLine("Cannot save cti data because don't know call id.", "driver");
                        return SaveCTIDataResult.Failed;
                    }

                    dbPacket connectionsPacket = callPacket.get_SubPacket("Connections", false);
                    if (connectionsPacket != null) {
                        try {
                            // The first connection with a FILENAME supplies the recorded call id.
                            // If none has one, sensecallid stays empty and the SQL below uses the
                            // empty string.
                            foreach (dbPacket p1 in connectionsPacket.SubPackets) {
                                if (!string.IsNullOrEmpty(p1.get_Value("FILENAME", string.Empty).ToString())) {
                                    sensecallid = p1.get_Value("FILENAME", string.Empty).ToString();
                                    break;
                                }
                            }

                            // Second pass: connections with no file name but with a contact number
                            // are saved as CTI_Connections rows. Each is wrapped in its own try,
                            // so one bad entry does not stop the rest.
                            foreach (dbPacket p1 in connectionsPacket.SubPackets) {
                                try {
                                    if (string.IsNullOrEmpty(p1.get_Value("FILENAME", string.Empty).ToString()) &&
                                        !string.IsNullOrEmpty(p1.get_Value("CONTACTTEL", string.Empty).ToString())) {
                                        // A zero offset is appended before parsing and the result
                                        // is converted to UTC. A missing START falls back to the
                                        // epoch itself.
                                        DateTime connstart = DateTime.Parse(p1.get_Value("START", "1970-01-01 00:00:00").ToString() + "+0").ToUniversalTime();
                                        DateTime time1970 = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
                                        int connDur = Convert.ToInt32(p1.get_Value("DURATIONTOTAL", 0));

                                        // Times are milliseconds since the Unix epoch, and the end
                                        // is the start plus DURATIONTOTAL seconds, e.g. 90 seconds
                                        // gives end − start = 90000.
                                        long connstarttime = Convert.ToInt64(connstart.Subtract(time1970).TotalMilliseconds);
                                        long connendtime = Convert.ToInt64(connstart.AddSeconds(connDur).Subtract(time1970).TotalMilliseconds);

                                        byte connectionState = 0;
                                        byte deviceType = 0;
                                        if (p1.get_Value("ClassType", string.Empty).ToString() == "XC") {
                                            connectionState = 1; // connected
                                        }
                                        if (p1.get_Value("DeviceType", string.Empty).ToString() == "DA") {
                                            deviceType = 1; // analogue
                                        }

                                        // A missing ID becomes Guid.Empty; new Guid(cticallid)
                                        // throws on a non-Guid id, and the catch below limits that
                                        // to this connection.
                                        SaveConnection(new Guid(p1.get_Value("ID", Guid.Empty.ToString()).ToString()),
                                                       sensecallid,
                                                       new Guid(cticallid),
                                                       connstarttime,
                                                       connendtime,
                                                       p1.get_Value("CONTACTTEL", string.Empty).ToString(),
                                                       connectionState,
                                                       deviceType
                                                      );
                                    }
                                }
                                catch (Exception ex) {
                                    Trace.WriteLine("Exception processing CTI connection: " + ex.Message, "exception");
                                }
                            }
                        }
                        catch (Exception ex) {
                            Trace.WriteLine("Exception processing CTI connections: " + ex.Message, "exception");
                        }

                        // Runs whether or not any connection was saved, and counts as success even
                        // if no row matches.
                        try {
                            Trace.WriteLine("UPDATEing sense_calls_table row", "driver");
                            SqlCommand cmd = this.sqlconn.CreateCommand();
                            cmd.CommandText = "UPDATE sense_calls_table SET CTI_CallID=@cticallid WHERE CallID=@sensecallid";
                            cmd.Parameters.AddWithValue("@cticallid", cticallid);
                            cmd.Parameters.AddWithValue("@sensecallid", sensecallid);
                            cmd.ExecuteNonQuery();
                            return SaveCTIDataResult.Successful;
                        }
                        catch (Exception ex) {
                            Trace.WriteLine("Exception updating sense_calls_table: " + ex.Message, "exception");
                            return SaveCTIDataResult.Failed;
                        }
                    }

                    // Reached only when the CALL packet has no Connections subpacket.
                    Trace.WriteLine("Cannot save cti data because there are no connections in the call.", "driver");
                    return SaveCTIDataResult.Failed;
                }
	        }
	        catch (Exception ex) {
                Trace.WriteLine("Exception saving CTI data: " + ex.Message, "exception");
	            return SaveCTIDataResult.Failed;
	        }
	    }

	    /// <summary>
	    /// Insert-then-update on one command: the INSERT creates the row if it is missing, and the
	    /// UPDATE fills its fields either way. Both failures are only traced, so the caller never
	    /// sees an error from here.
	    /// </summary>
	    private void SaveConnection(Guid connid, string sensecallid, Guid cticallid, long start, long end, string extn, byte connstate, byte devtype){
	        try {
                Trace.WriteLine(string.Format("CTI_Connection {0} extension {1} on call {2}", connid, extn, sensecallid), "driver");

                SqlCommand cmd = this.sqlconn.CreateCommand();
                // ensure a CTI_Connections row exists for this connection
                cmd.CommandText = "INSERT CTI_Connections (CTI_ConnectionID, CTI_CallID) VALUES (@cticonnid, @cticallid)";
                cmd.Parameters.AddWithValue("@cticonnid", connid);
                cmd.Parameters.AddWithValue("@cticallid", cticallid);
                try { cmd.ExecuteNonQuery(); } catch (Exception ex) { // ignore if already there, used in an effort to avoid using a transaction
                    Trace.WriteLine("Exception executing INSERT CTI_Connections query: " + ex.ToString(), "exception");
                }

                // Parameters accumulate on the same command, so the UPDATE reuses the @cticonnid
                // added for the INSERT, which is why that parameter is not added again here.
                cmd.CommandText = "UPDATE CTI_Connections SET CallID=@callid, Time_Started=@start, Time_Ended=@end, num_extension=@extn, ConnectionState=@connstate, DeviceType=@devtype WHERE CTI_ConnectionID=@cticonnid";
                cmd.Parameters.AddWithValue("@callid", sensecallid);
                cmd.Parameters.AddWithValue("@start", start);
                cmd.Parameters.AddWithValue("@end", end);
                cmd.Parameters.AddWithValue("@extn", extn);
                cmd.Parameters.AddWithValue("@connstate", connstate);
                cmd.Parameters.AddWithValue("@devtype", devtype);
                try { cmd.ExecuteNonQuery(); } catch (Exception ex) {
                    Trace.WriteLine("Exception executing UPDATE CTI_Connections query: " + ex.ToString(), "exception");
                }
            }
            catch (Exception ex) {
                Trace.WriteLine("Exception saving connection: " + ex.Message, "exception");
            }
	    }

        /// <summary>
        /// Keeps one phonebook entry per number. A new number is inserted with edited = 0, and an
        /// entry is renamed only when its name differs and edited is false, so manually edited
        /// entries keep their name. Errors are traced and swallowed.
        /// </summary>
        private void SaveContact(string tel, string name) {
            try {
                if (this.disablePhonebook) {
                    Trace.WriteLine(string.Format("Will not save contact '{0}=>{1}' as phonebook is disabled", tel, name), "driver");
                    return;
                }

                SqlCommand cmd = this.sqlconn.CreateCommand();
                // find existing phonebook entry
                cmd.CommandText = "SELECT name, edited FROM phonebook WHERE number=@tel";
                cmd.Parameters.AddWithValue("@tel", tel);
                // The reader is closed before each follow-up command because by default a
                // SqlConnection allows only one open reader, and the next ExecuteNonQuery runs on
                // the same connection.
                using (SqlDataReader r = cmd.ExecuteReader()) {
                if (!r.HasRows) {
                    r.Close();
                    r.Dispose();

                    Trace.WriteLine(string.Format("INSERTing phonebook row: {0} ({1})", name, tel), "driver");
                    cmd.CommandText = "INSERT phonebook (number, name, edited) VALUES (@tel, @name, 0)";
                    // @tel is still attached from the SELECT, so only @name is added.
                    cmd.Parameters.AddWithValue("@name", name);
                    cmd.ExecuteNonQuery();
                } else {
                    // Only the first row for the number is compared.
                    r.Read();
                    if ((string) r["name"] != name && !(bool) r["edited"]) {
                        r.Close();
                        r.Dispose();

                        Trace.WriteLine(string.Format("UPDATEing phonebook row: {0} ({1})", name, tel), "driver");
                        cmd.CommandText = "UPDATE phonebook SET name=@name WHERE number=@tel";
                        cmd.Parameters.AddWithValue("@name", name);
                        cmd.ExecuteNonQuery();
                    } else {
                        r.Close();
                        r.Dispose();
                    }
                }
                }
            } catch (Exception ex) {
                Trace.WriteLine("Exception saving contact: " + ex.Message, "exception");
            }
        }

        /// <summary>
        /// Per-call state filled in from the callbacks; -1 and empty values mean the server has not
        /// reported that value yet.
        /// </summary>
        private class SenseCall {
            internal string Id { get; set; }
            internal int Box { get; set; }
            internal int Channel { get; set; }
            internal ConnectionDirection Direction { get; set; }
            internal string Caller { get; set; }
            internal string Called { get; set; }
            internal string Connected { get; set; }
            internal int DisconnectReason { get; set; }
            internal bool DTMFComplete { get; set; }
            internal ConnectionState State { get; set; }

            internal SenseCall() {
                this.Id = this.Caller = this.Called = this.Connected = string.Empty;
                this.Channel = this.Box = this.DisconnectReason = -1;
                this.Direction = ConnectionDirection.Empty;
                this.DTMFComplete = false;
                this.State = ConnectionState.Empty;
            }
        }

        /// <summary>
        /// Marks a known call connected and raises an update with state Connected, also for an
        /// unknown call. The connection Guid is Guid.Empty when the call id has none.
        /// </summary>
        private void IVRconnected(string callid, int party, string connectedtel) {
            try {
                if (this.calls.ContainsKey(callid)) {
                    this.calls[callid].Connected = connectedtel;
                    this.calls[callid].State = ConnectionState.Connected;
                    Trace.WriteLine("connected for existing call", "driver");
                } else
                    Trace.WriteLine(string.Format("connected({0}, {1}, {2}) for unknown call", callid, party, connectedtel), "driver");

                Connection conn = new Connection();
                conn.Id = this.ConnectionIds.ContainsKey(callid) ? this.ConnectionIds[callid] : Guid.Empty;
                conn.State = ConnectionState.Connected;

                this.ConnectionUpdate(this, new ConnectionUpdateEventArgs(conn, callid));
            } catch (Exception ex) {
                Trace.WriteLine("Exception handling connected callback: " + ex.Message, "exception");
            }
        }

        /// <summary>
        /// Removes the call from calls but leaves its ConnectionIds entry. An Idle update is raised
        /// whether or not the call was known.
        /// </summary>
        private void IVRdisconnected(string callid, int party, int reason) {
            try {
                if (this.calls.ContainsKey(callid)) {
                    this.calls[callid].DisconnectReason = reason;
                    this.calls[callid].State = ConnectionState.Idle;
                    this.calls.Remove(callid);
                    Trace.WriteLine("disconnected causes call removal. There are now " + this.calls.Count, "calls");
                } else
                    Trace.WriteLine(string.Format("disconnected({0}, {1}, {2}) for unknown call", callid, party, reason), "driver");

                Connection conn = new Connection();
                conn.Id = this.ConnectionIds.ContainsKey(callid) ? this.ConnectionIds[callid] : Guid.Empty;
                conn.State = ConnectionState.Idle;

                this.ConnectionUpdate(this, new ConnectionUpdateEventArgs(conn, callid));
            } catch (Exception ex) {
                Trace.WriteLine("Exception handling disconnected callback: " + ex.Message, "exception");
            }
        }

        /// <summary>
        /// Digits extend the dialled number while an outbound call is in Ringback, and the caller
        /// number while an inbound call is Ringing, e.g. Called "12" plus digits "34" gives "1234".
        /// The update carries only that number. In other states the digits are only traced.
        /// </summary>
        private void IVRdtmf(string callid, int party, string digits, bool completed) {
            try {
                if (this.calls.ContainsKey(callid)) {
                    if (this.calls[callid].State == ConnectionState.Ringback) {
                        Trace.WriteLine("dtmf for ringback call", "driver");
                        this.calls[callid].Called += digits;

                        Connection conn = new Connection();
                        conn.Id = this.ConnectionIds.ContainsKey(callid) ? this.ConnectionIds[callid] : Guid.Empty;
                        conn.CalledTel = this.calls[callid].Called;

                        this.ConnectionUpdate(this, new ConnectionUpdateEventArgs(conn, callid));
                    }
                    else if (this.calls[callid].State == ConnectionState.Ringing) {
                        Trace.WriteLine("dtmf for ringing call", "driver");
                        this.calls[callid].Caller += digits;

                        Connection conn = new Connection();
                        conn.Id = this.ConnectionIds.ContainsKey(callid) ? this.ConnectionIds[callid] : Guid.Empty;
                        conn.CallerTel = this.calls[callid].Caller;

                        this.ConnectionUpdate(this, new ConnectionUpdateEventArgs(conn, callid));
                    }
                    else Trace.WriteLine("dtmf for existing call", "driver");
                } else
                    Trace.WriteLine("dtmf for unknown call", "driver");
            } catch (Exception ex) {
                Trace.WriteLine("Exception handling dtmf callback: " + ex.Message, "exception");
            }
        }

        /// <summary>
        /// Only the internal channel is stored on the call, but the device lookup falls back to the
        /// external channel when the internal one is -1. For an unknown call id, calls[callid]
        /// throws during the lookup, the catch traces it and no update is raised.
        /// </summary>
        private void IVRchannelInfo(string callid, int chanInt, int chanExt, int portInt, int portExt) {
            try {
                if (this.calls.ContainsKey(callid)) {
                    this.calls[callid].Channel = chanInt;
                    Trace.WriteLine("channelInfo for existing call", "driver");
                }
                else Trace.WriteLine("channelInfo for unknown call", "driver");

                int ch = chanInt;
                if (ch == -1) ch = chanExt;

                Connection conn = new Connection();
                conn.Id = this.ConnectionIds.ContainsKey(callid) ? this.ConnectionIds[callid] : Guid.Empty;
                if (this.DeviceIds.ContainsKey(new Channel(this.calls[callid].Box.ToString(), ch)))
                    conn.DeviceId = this.DeviceIds[new Channel(this.calls[callid].Box.ToString(), ch)];

                this.ConnectionUpdate(this, new ConnectionUpdateEventArgs(conn, callid));
            } catch (Exception ex) {
                Trace.WriteLine("Exception handling channelInfo callback: " + ex.Message, "exception");
            }
        }

        /// <summary>
        /// State 1 means the card is online. It reports a channel count (8 for the two INT types,
        /// 30 for any other type) together with the connection Guids known so far. It then clears
        /// ConnectionIds and calls, so no call survives the reset. Any other state raises
        /// DevicesOffline for that card id.
        /// </summary>
        private void IVRcsDescriptor(int csid, int state, int serial, int deviceType, int i4, int i5, int i6, int i7, int i8, int i9, string s0, string s1, string s2, string s3, string s4, string s5) {
            try {
                Trace.WriteLine(string.Format("csDescriptor(id:{0}, state:{1}, serial:{2}, type:{3})",
                    csid, state, serial, deviceType), "driver");
                if (state == 1) {
                    int chs = 0;
                    switch (deviceType) {
                    case (int) CS_TYPE.CS_TYPE_INT_4BN:
                    case (int) CS_TYPE.CS_TYPE_INT_4RED:
                        chs = 8;
                        break;
                    case (int) CS_TYPE.CS_TYPE_ISDN_2BN:
                    case (int) CS_TYPE.CS_TYPE_ISDN_4BN:
                    default:
                        chs = 30;
                        break;
                    }
                    // The Guids are copied to an array before the Clear below, so the event still
                    // receives them.
                    Guid[] ids = new Guid[ConnectionIds.Count];
                    ConnectionIds.Values.CopyTo(ids, 0);
                    this.DevicesOnline(this, new DevicesOnlineEventArgs(csid.ToString(), chs, ids));
                    this.ConnectionIds.Clear();
                    this.calls.Clear();
                }
                else this.DevicesOffline(this, new DevicesOfflineEventArgs(csid.ToString()));

            } catch (Exception ex) {
                Trace.WriteLine("Exception handling csDescriptor callback: " + ex.Message, "exception");
            }

        }

        /// <summary>
        /// Creates or refreshes the call entry, then raises a full update with both numbers, the
        /// direction and the state.
        /// </summary>
        private void IVRalertingEx(int direction, int sendcomplete, int party, int csid, int i4, int i5, int i6, int i7, int i8,
            int i9, string callid, string calledtel, string callingtel, string s3, string s4, string s5) {
            try {
                if (!this.calls.ContainsKey(callid)) {
                    this.calls.Add(callid, new SenseCall());
                    this.calls[callid].Id = callid;
                    Trace.WriteLine("alertingEx causes call addition. There are now " + this.calls.Count, "calls");
                } else
                    Trace.WriteLine("alertingEx for existing call", "driver");

                // Other direction codes leave Direction as it was, Empty for a new call, which
                // then takes the Ringing branch below.
                if (direction == 1) // incoming call
                    this.calls[callid].Direction = ConnectionDirection.Inbound;
                else if (direction == 2) // outgoing call
                    this.calls[callid].Direction = ConnectionDirection.Outbound;

                this.calls[callid].DTMFComplete = sendcomplete != 0;
                this.calls[callid].Box = csid;

                this.calls[callid].Called = calledtel;
                this.calls[callid].Caller = callingtel;

                if (this.calls[callid].Direction == ConnectionDirection.Outbound)
                    this.calls[callid].State = ConnectionState.Ringback;
                else {
                    this.calls[callid].State = ConnectionState.Ringing;

                    // With IncomingCallerTelPrependZero on, a caller number not starting with 0
                    // gets one, e.g. 123 becomes 0123. An empty number is left empty.
                    if (!string.IsNullOrEmpty(this.calls[callid].Caller) && this.calls[callid].Caller[0] != '0'
                        && this.ProgramSettings.IncomingCallerTelPrependZero) {
                        this.calls[callid].Caller = this.calls[callid].Caller.Insert(0, "0");
                    }
                }

                Connection conn = new Connection();
                conn.Id = this.ConnectionIds.ContainsKey(callid) ? this.ConnectionIds[callid] : Guid.Empty;

                conn.CalledTel = this.calls[callid].Called;
                conn.CallerTel = this.calls[callid].Caller;
                conn.Direction = this.calls[callid].Direction;
                conn.State = this.calls[callid].State;

                this.ConnectionUpdate(this, new ConnectionUpdateEventArgs(conn, callid));
            } catch (Exception ex) {
                Trace.WriteLine("Exception handling alertingEx callback: " + ex.Message, "exception");
            }
        }
    }
}
