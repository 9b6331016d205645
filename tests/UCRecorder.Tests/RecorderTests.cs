/*
 * Tests the recorder service's handling of the recording engine. It covers parsing of engine event
 * lines, a driver talking to a HyperEngine.Recorder on a local port, the Engine's handling of
 * equipment fetched twice, assembly resolution, combining of connection changes before they go to
 * the server, and a full run against a real UCServer process. Private types and members are
 * reached by reflection: HyperEvent, Engine, Program, the Settings class and Session's stream.
 * Driver threads add to shared lists, so those lists are read under lock. Timing-based tests wait
 * with SpinWait.SpinUntil or fixed sleeps.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using UCClient;
using Xunit;

namespace UCRecorder.Tests
{
    public class RecorderTests
    {
        /// <summary>
        /// Builds the internal HyperEvent from one event line and a unit offset, through its
        /// non-public constructor.
        /// </summary>
        private static object HyperEvent(string line, int unitOffset)
        {
            Type type = typeof(IDriver).Assembly.GetType("UCRecorder.HyperEvent");
            return Activator.CreateInstance(type, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance, null, new object[] { line, unitOffset }, null);
        }

        /// <summary>
        /// Reads a public property by name and casts it to T.
        /// </summary>
        private static T Get<T>(object o, string property)
        {
            return (T)o.GetType().GetProperty(property).GetValue(o);
        }

        [Fact]
        public void HyperEventFieldsAndEventCodes()
        {
            // Traced from the line: 1.2 gives API version 1 and engine version 2. The date and
            // time give Started, and 1500 ms later gives EventTime 10:11:13.500. The code -2 is
            // Alerted. Unit field 1 plus offset 4 gives Unit 5, followed by port 3 and direction 1
            // as Outbound. Then come the two numbers, MsgA and the trailing info.
            object ev = HyperEvent("1.2;2024-03-05;10:11:12;f1.wav;1500;-2;SIG;1;3;1;0201;301;a;b;c;info", 4);
            Assert.Equal(1, Get<int>(ev, "APIVersion"));
            Assert.Equal(2, Get<int>(ev, "EngineVersion"));
            Assert.Equal(new DateTime(2024, 3, 5, 10, 11, 12), Get<DateTime>(ev, "Started"));
            Assert.Equal(new DateTime(2024, 3, 5, 10, 11, 13, 500), Get<DateTime>(ev, "EventTime"));
            Assert.Equal(HyperEventType.Alerted, Get<HyperEventType>(ev, "EventType"));
            Assert.Equal(5, Get<int>(ev, "Unit"));
            Assert.Equal(3, Get<int>(ev, "Port"));
            Assert.Equal(ConnectionDirection.Outbound, Get<ConnectionDirection>(ev, "Direction"));
            Assert.Equal("0201", Get<string>(ev, "CLI"));
            Assert.Equal("301", Get<string>(ev, "DDI"));
            Assert.Equal("a", Get<string>(ev, "MsgA"));
            Assert.Equal("info", Get<string>(ev, "Info"));

            // The other negative codes: -1 is Started and -3 is Connected.
            Assert.Equal(HyperEventType.Started, Get<HyperEventType>(HyperEvent("1.0;2024-03-05;10:11:12;f;0;-1;S;0;0;0;;;;;;", 0), "EventType"));
            Assert.Equal(HyperEventType.Connected, Get<HyperEventType>(HyperEvent("1.0;2024-03-05;10:11:12;f;0;-3;S;0;0;0;;;;;;", 0), "EventType"));
            // Fields that do not parse: a.b is expected to give API version 0 and u to give Unit
            // -1, while d reads as Inbound; the 7 in the fifth field comes back as Conn.
            object gone = HyperEvent("a.b;2024-03-05;10:11:12;f;7;-4;S;u;p;d;;;;;;", 0);
            Assert.Equal(HyperEventType.Disconnected, Get<HyperEventType>(gone, "EventType"));
            Assert.Equal("7", Get<string>(gone, "Conn"));
            Assert.Equal(0, Get<int>(gone, "APIVersion"));
            Assert.Equal(-1, Get<int>(gone, "Unit"));
            Assert.Equal(ConnectionDirection.Inbound, Get<ConnectionDirection>(gone, "Direction"));
        }

        [Fact]
        public void DriverReportsChannelsCallsAndMutesAndInjectsData()
        {
            // A recorder with group 0 and two channels, matching the Group and ChannelCount
            // checked below.
            var recorder = new HyperEngine.Recorder(0, 2);
            recorder.Start();
            var driver = new SumihiroDriver();
            var online = new List<DevicesOnlineEventArgs>();
            var updates = new List<ConnectionUpdateEventArgs>();
            driver.DevicesOnline += (s, e) => { lock (online) online.Add(e); };
            // The driver adds from its own threads, so the lists are looked at under the same locks.
            driver.ConnectionUpdate += (s, e) => { lock (updates) updates.Add(e); };
            var settings = new dbPacket("DriverSettings");
            // The driver reaches the recorder through HyperPort; DisableDataInjection 0 leaves
            // injection on for SetData below.
            settings["HyperPort"] = recorder.Port;
            settings["DisableDataInjection"] = "0";
            driver.DriverSettings = settings;
            driver.Start();
            try
            {
                Assert.True(SpinWait.SpinUntil(() => { lock (online) return online.Count == 1; }, 10000));
                Assert.Equal("0", online[0].Group);
                Assert.Equal(2, online[0].ChannelCount);

                // Mapping channel 0/1 to a device id makes the started connection carry that
                // DeviceId; the call id 0.1 joins the group and the channel.
                var channel = new Channel("0", 1);
                Guid device = Guid.NewGuid();
                driver.DeviceIds.Add(channel, device);
                recorder.StartCall(0, 1, false, "0201", "301");
                Assert.True(SpinWait.SpinUntil(() => { lock (updates) return updates.Count == 1; }, 5000));
                Connection started = updates[0].Connection;
                Assert.Equal(ConnectionState.Ringing, started.State);
                Assert.Equal(ConnectionDirection.Inbound, started.Direction);
                Assert.Equal("0201", started.CallerTel);
                Assert.Equal(device, started.DeviceId);
                Assert.Equal("0.1", updates[0].CallId);

                // Answering on the recorder side produces the second update, Connected.
                recorder.Command("answer 0 1");
                Assert.True(SpinWait.SpinUntil(() => { lock (updates) return updates.Count == 2; }, 5000));
                Assert.Equal(ConnectionState.Connected, updates[1].Connection.State);

                // Muting needs the call's UC connection; the recorder answers and the connection reports it muted.
                driver.ConnectionIds.Add("0.1", Guid.NewGuid());
                // Pausing puts the recorder's call to Silence and reports Muted 1; continuing
                // returns it to Normal with Muted 0. Each step adds exactly one update.
                driver.PauseRecording(channel, true);
                Assert.True(SpinWait.SpinUntil(() => { lock (updates) return updates.Count == 3; }, 5000));
                Assert.Equal("1", updates[2].Connection.Muted);
                Assert.Equal("Silence", recorder.Call(0, 1).Recording);
                driver.ContinueRecording(channel);
                Assert.True(SpinWait.SpinUntil(() => { lock (updates) return updates.Count == 4; }, 5000));
                Assert.Equal("0", updates[3].Connection.Muted);
                Assert.Equal("Normal", recorder.Call(0, 1).Recording);

                // Entering a connection and setting data inject values into the call under keys 3
                // and 2, among three injected entries in all.
                driver.DeviceEnterConnection(channel, "302");
                driver.SetData(channel, "order-42");
                Assert.True(SpinWait.SpinUntil(() => recorder.Call(0, 1).Injected.Count == 3, 5000));
                Assert.Equal("302", recorder.Call(0, 1).Injected["3"]);
                Assert.Equal("order-42", recorder.Call(0, 1).Injected["2"]);

                // It is enough that some update reports Idle after the hang-up.
                recorder.Command("hangup 0 1");
                Assert.True(SpinWait.SpinUntil(() => { lock (updates) return updates.Any(u => u.Connection.State == ConnectionState.Idle); }, 5000));
            }
            finally
            {
                // Both sides are stopped even when an assertion fails.
                driver.Stop();
                recorder.Stop();
            }
        }

        [Fact]
        public void TheEquipmentFetchedAgainStopsTheDriversOfTheFirstFetch()
        {
            // A one-channel recorder; the driver made by the first fetch is started by hand below.
            var recorder = new HyperEngine.Recorder(0, 1);
            recorder.Start();
            Type engine = typeof(IDriver).Assembly.GetType("UCRecorder.Engine");
            // OnGotERs runs with a new Session, never connected, placed in the engine's sessUC.
            engine.GetField("sessUC", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, new Session());
            MethodInfo gotERs = engine.GetMethod("OnGotERs", BindingFlags.NonPublic | BindingFlags.Static);
            FieldInfo recorders = engine.GetField("recorders", BindingFlags.NonPublic | BindingFlags.Static);
            // One ER entity whose DriverSettings point at the recorder's port.
            var er = new dbPacket("Entity", "Id=" + Guid.NewGuid() + ",Recorder=HYPER");
            er.get_SubPacket("DriverSettings", true).set_Value("HyperPort", null, recorder.Port);
            var ers = new dbPacket("Entities");
            ers.Append(er);
            gotERs.Invoke(null, new object[] { ers.SubPackets });
            // The first entry of the private recorders list is the driver made for this equipment.
            IDriver first = ((List<IDriver>)recorders.GetValue(null))[0];
            int online = 0, updates = 0;
            first.DevicesOnline += (s, e) => Interlocked.Increment(ref online);
            first.ConnectionUpdate += (s, e) => Interlocked.Increment(ref updates);
            first.Start();
            try
            {
                Assert.True(SpinWait.SpinUntil(() => online == 1, 10000));
                // The server reconnected and is ready again: the equipment comes a second time.
                gotERs.Invoke(null, new object[] { ers.SubPackets });
                recorder.StartCall(0, 0, false, "0201", "301");
                Thread.Sleep(1000);
                Assert.Equal(0, updates);
            }
            finally
            {
                first.Stop();
                recorder.Stop();
            }
        }

        [Fact]
        public void AnAssemblyTheProgramDoesNotShipIsLeftToTheRuntime()
        {
            // The German satellite of the program's resources, which the forms look for under a German culture.
            Type program = typeof(IDriver).Assembly.GetType("UCRecorder.Program");
            // A resources assembly for culture de that the program does not ship; both resolve
            // handlers must return null, leaving the lookup to the runtime.
            var satellite = new ResolveEventArgs("UCRecorder.resources, Version=1.0.0.0, Culture=de, PublicKeyToken=null");
            foreach (string handler in new[] { "CurrentDomain_AssemblyResolve", "CurrentDomain_ReflectionOnlyAssemblyResolve" })
                Assert.Null(program.GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { null, satellite }));
        }

        [Fact]
        public void ChangesWithinTheCombiningTimeoutGoToTheServerAsOneEvent()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var client = new TcpClient();
            client.Connect(IPAddress.Loopback, ((IPEndPoint)listener.LocalEndpoint).Port);
            // A connected loopback socket pair: the client end becomes the session's stream, and
            // the accepted end reads what the engine sends.
            TcpClient server = listener.AcceptTcpClient();
            listener.Stop();
            var session = new Session();
            // Setting Session's private m_Stream makes the session write to this socket without
            // connecting to any server.
            typeof(Session).GetField("m_Stream", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(session, client.GetStream());
            Type engine = typeof(IDriver).Assembly.GetType("UCRecorder.Engine");
            engine.GetField("sessUC", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, session);
            MethodInfo update = engine.GetMethod("OnRecorder_ConnectionUpdate", BindingFlags.NonPublic | BindingFlags.Static);

            var driver = new SumihiroDriver();
            // With a 400 ms combining timeout, the asserts below expect nearby changes to a
            // connection to go out as one event.
            driver.ProgramSettings.EventCombiningTimeout = 400;
            Guid device = Guid.NewGuid();
            Action<Connection> send = c => update.Invoke(null, new object[] { driver, new ConnectionUpdateEventArgs(c, "0.0") });
            // The first update for call 0.0 carries no connection id; the engine records one in
            // driver.ConnectionIds, and the later updates reuse it.
            send(new Connection { DeviceId = device, State = ConnectionState.Ringing, CallerTel = "0201" });
            Guid id = driver.ConnectionIds["0.0"];
            send(new Connection(id) { CalledTel = "301" });
            // Timeline: Ringing goes out at once. CalledTel at about 0 ms and Filename at about
            // 200 ms fall within the 400 ms window and go together. The 700 ms pause ends that
            // window before Idle, which goes at once and is followed by a Remove event.
            Thread.Sleep(200);
            send(new Connection(id) { Filename = "f.wav" });
            Thread.Sleep(700);
            send(new Connection(id) { State = ConnectionState.Idle });

            // Reads until no data arrives for 3 s, then counts events by splitting on the <Packet
            // start tag.
            string sent = Read(server, 3, 3000);
            string[] events = sent.Split(new[] { "<Packet" }, StringSplitOptions.RemoveEmptyEntries);
            // A state change goes at once; the number and the file name, 200 ms apart, go together after the timeout.
            Assert.Equal(4, events.Length);
            Assert.Contains("<State>Ringing</State>", events[0]);
            Assert.Contains("<Called><Tel>301</Tel></Called>", events[1]);
            Assert.Contains("<Filename>f.wav</Filename>", events[1]);
            Assert.Contains("<State>Idle</State>", events[2]);
            Assert.Contains("<Event>Remove</Event>", events[3]);
            client.Close();
            server.Close();
        }

        [Fact]
        public void EngineHostsTheRecorderItsChannelsAndItsCallsOnTheServer()
        {
            const int port = 24490;
            using (var drop = new SqlServerOnMariaDb.SqlCommand("Drop Database uc_aud5_recorder", new SqlServerOnMariaDb.SqlConnection("Server=(local)\\UCSERVER;Database=Master")))
            {
                try { drop.ExecuteNonQuery(); } catch (Exception) { }
            }
            var start = new System.Diagnostics.ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UCServer.exe") + "\" -exe -port=" + port + " -dbname=uc_aud5_recorder") { UseShellExecute = false };
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            var server = System.Diagnostics.Process.Start(start);
            var recorder = new HyperEngine.Recorder(0, 2);
            recorder.Start();
            var admin = new Session();
            Type engine = typeof(IDriver).Assembly.GetType("UCRecorder.Engine");
            try
            {
                Assert.True(SpinWait.SpinUntil(() => { Thread.Sleep(500); return admin.AutoConnect("127.0.0.1:" + port, "Tests", "system", "SYSTEM_PASSWORD_PLACEHOLDER", "").Success; }, 60000));
                // The recorder equipment, its driver pointed at the stand-in; the service logs in as the program starts it.
                var er = new dbValues("Name=Rec,ClassType=ER,Recorder=HYPER");
                er.get_SubPacket("DriverSettings", true).set_Value("HyperPort", null, recorder.Port);
                er.get_SubPacket("DriverSettings", true).set_Value("DisableDataInjection", null, "0");
                string id = admin.dbCreate("EQUIPMENT", er).Packet.Id;
                // The program's settings object is reached by reflection, and its UCServer entry
                // is set before Engine.Start so the engine uses this server.
                var settings = (System.Configuration.ApplicationSettingsBase)typeof(IDriver).Assembly.GetType("UCRecorder.Properties.Settings").GetProperty("Default").GetValue(null);
                settings["UCServer"] = "127.0.0.1:" + port;
                engine.GetMethod("Start", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null);

                Func<string, dbFilter, string> get = (entity, filter) => admin.dbGet(entity, filter).Packet.OuterXml;
                // The equipment's State reads CONNECTED once the engine is up; the recorder's two
                // channels then come online as two ONLINE devices.
                Assert.True(SpinWait.SpinUntil(() => get("EQUIPMENT", new dbFilter("Id", id)).Contains("<State>CONNECTED</State>"), 30000));
                Assert.True(SpinWait.SpinUntil(() => admin.dbGet("DEVICE", new dbFilter("State", "ONLINE")).Entities.Count == 2, 30000));
                // C001 is the device under which the call on channel 1 below shows up.
                string channel = admin.dbGet("DEVICE", new dbFilter("ShortName", "C001")).FirstEntity.Id;

                recorder.StartCall(0, 1, false, "0201", "301");
                Assert.True(SpinWait.SpinUntil(() => get("CONNECTION", new dbFilter("DeviceId", channel)).Contains("<Caller><Tel>0201</Tel></Caller>"), 10000));
                // Mute and SetData go as equipment commands naming the channel's device, and are
                // checked on the recorder's side of the call.
                admin.dbCommand("EQUIPMENT", "Mute", new dbValues("Id=" + id + ",DeviceId=" + channel), "IGNORE");
                Assert.True(SpinWait.SpinUntil(() => recorder.Call(0, 1).Recording == "Silence", 10000));
                admin.dbCommand("EQUIPMENT", "SetData", new dbValues("Id=" + id + ",DeviceId=" + channel + ",Data=order-42"), "IGNORE");
                Assert.True(SpinWait.SpinUntil(() => recorder.Call(0, 1).Injected.ContainsValue("order-42"), 10000));
                recorder.Command("hangup 0 1");
                // After the hang-up, the call is looked up in CONNECTIONHISTORY by its caller
                // number.
                Assert.True(SpinWait.SpinUntil(() => get("CONNECTIONHISTORY", new dbFilter("DeviceId", channel)).Contains("0201"), 10000));
            }
            finally
            {
                // The engine, the session, the recorder and finally the server process are ended
                // even when an assertion fails.
                engine.GetMethod("Stop", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null);
                admin.Close();
                recorder.Stop();
                server.Kill();
            }
        }

        /// <summary>
        /// Appends whatever arrives until the peer closes the connection or a read waits longer
        /// than wait milliseconds. The timeout surfaces as an IOException and ends the loop, and
        /// the text read so far is returned either way.
        /// </summary>
        private static string Read(TcpClient server, int idleSeconds, int wait)
        {
            var text = new StringBuilder();
            var buffer = new byte[4096];
            server.ReceiveTimeout = wait;
            try
            {
                int n;
                while ((n = server.GetStream().Read(buffer, 0, buffer.Length)) > 0)
                    text.Append(Encoding.UTF8.GetString(buffer, 0, n));
            }
            catch (IOException)
            {
            }
            return text.ToString();
        }
    }
}
