/*
 * Exercises the partner gateway, which turns UC connection events into CRM call actions and CRM
 * commands into UC calls. The first test drives CdcObject directly with hand-built connection
 * packets. The queue tests watch a CdcUser's private bumpQueue field to time removals and enqueues
 * against its worker thread. The remaining tests start a local CRM web service, and once a real
 * UCServer process, on free ports. They point Engine's private static switchWebServiceUrl at that
 * service before creating their user, then poll the CRM's Status endpoint until the user has
 * reported.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using Newtonsoft.Json.Linq;
using PartnerGateway.CdcEnums;
using UCClient;
using Xunit;
using CdcObject = PartnerGateway.CdcObjects.Object;
using Action = PartnerGateway.CdcEnums.Action;

namespace PartnerGateway.Tests
{
    public class PartnerGatewayTests
    {
        /// <summary>
        /// The internal Engine type, found through CdcUser's assembly; the tests set its private
        /// static fields by reflection.
        /// </summary>
        private static readonly Type engine = typeof(CdcUser).Assembly.GetType("PartnerGateway.Engine");

        /// <summary>
        /// Runs once, before any test in the class first uses it, and gives Engine's private static
        /// CdcUsers an empty list to start from.
        /// </summary>
        static PartnerGatewayTests()
        {
            engine.GetField("CdcUsers", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, new List<CdcUser>());
        }

        private static dbPacket Connection(string id, string state, string direction = "I", string external = "1")
        {
            var packet = new dbPacket("Packet");
            packet.set_Value("Id", null, id);
            dbPacket values = packet.get_SubPacket("Values", true);
            values.set_Value("State", null, state);
            values.set_Value("Direction", null, direction);
            values.set_Value("External", null, external);
            values.set_Value("CallerTel", null, "0201");
            values.set_Value("CalledTel", null, "301");
            values.set_Value("CallId", null, "call-" + id);
            return packet;
        }

        [Fact]
        public void ConnectionStatesMapToCrmActions()
        {
            // All four updates for c1 change one action in place: Single() takes it after RINGING,
            // and the same object is checked after each later state.
            var cti = new CdcObject("DEMO");
            int changes = 0;
            cti.ActionsChanged += (s, e) => changes++;

            cti.UpdateAction(Connection("c1", "RINGING"));
            var action = cti.Actions.Single();
            Assert.Equal(Action.ACTION_DIALINGCALL, action.Perform);
            Assert.Equal(CallType.CALLTYPE_INCOMING, action.Call.CallDirection);
            Assert.Equal("0201", action.Call.CallerNumber.Number);
            Assert.Equal("1", action.Call.CallId);

            cti.UpdateAction(Connection("c1", "CONNECTED"));
            Assert.Equal(Action.ACTION_ANSWERCALL, action.Perform);
            cti.UpdateAction(Connection("c1", "HELD"));
            Assert.Equal(Action.ACTION_HOLDCALL, action.Perform);
            cti.UpdateAction(Connection("c1", "DISCONNECTED"));
            Assert.Equal(Action.ACTION_HANGUPCALL, action.Perform);
            // Hanging up stamps a HangupTime, so it is no longer empty.
            Assert.NotEqual("", action.Call.HangupTime);
            // ActionsChanged fired once for each update of c1: RINGING, CONNECTED, HELD and
            // DISCONNECTED.
            Assert.Equal(4, changes);

            // A state the CRM takes no action on creates nothing, and an unknown disconnected call is ignored.
            cti.UpdateAction(Connection("c2", "DIALTONE", "?", "0"));
            Assert.Equal(Action.ACTION_IGNORE, cti.Actions.Last().Perform);
            cti.UpdateAction(Connection("c3", "DISCONNECTED"));
            cti.UpdateAction(Connection("c4", "COMPLETED"));
            // Only c1 and c2 have actions; the disconnected c3 and the completed c4 were never
            // seen before and add none.
            Assert.Equal(2, cti.Actions.Count);

            // An outgoing internal call.
            cti.UpdateAction(Connection("c5", "RINGBACK", "O", "0"));
            // Direction O with External 0 is reported as an internal call.
            Assert.Equal(CallType.CALLTYPE_INTERNAL, cti.Actions.Last().Call.CallDirection);
        }

        [Fact]
        public void RemovingQueuedActionsRemovesEveryOneOfThoseNames()
        {
            // The finally block disposes the user even when an assertion fails.
            var user = new CdcUser("u", "p", "", "dev-1", "1.0", "DEMO", 0, new Session());
            // Each removal bumps the queue, whose worker drops its wait and makes a new one; the user is touched again only
            // once the worker waits (the bump and the worker's renewal are not guarded against each other).
            FieldInfo wait = typeof(CdcUser).GetField("bumpQueue", BindingFlags.NonPublic | BindingFlags.Instance);
            object waiting = null;
            // Waits for bumpQueue to hold a non-null source other than the one remembered last
            // time, remembers it, then removes. On the first call waiting is null, so it only
            // waits for the worker's first source.
            Func<CdcUser.UserActionName[], int> removed = names =>
            {
                Assert.True(SpinWait.SpinUntil(() => (wait.GetValue(user) ?? waiting) != waiting, 5000));
                waiting = wait.GetValue(user);
                return user.RemoveQueuedActions(names);
            };
            try
            {
                // All three actions are due an hour or more ahead, so none comes due and runs
                // while the test removes them.
                DateTimeOffset later = DateTimeOffset.UtcNow.AddHours(1);
                user.EnqueueAction(later, CdcUser.UserActionName.ReadCommands);
                user.EnqueueAction(later.AddSeconds(1), CdcUser.UserActionName.UpdateStatus);
                user.EnqueueAction(later.AddSeconds(2), CdcUser.UserActionName.ReadCommands);
                // Both ReadCommands entries go at once and UpdateStatus goes next. The queue is
                // then empty, so the last call removes nothing and returns 0.
                Assert.Equal(2, removed(new[] { CdcUser.UserActionName.ReadCommands }));
                Assert.Equal(1, removed(new[] { CdcUser.UserActionName.UpdateStatus }));
                Assert.Equal(0, removed(new[] { CdcUser.UserActionName.ReadCommands, CdcUser.UserActionName.UpdateStatus }));
                // Confirms that the worker renewed its wait after the last removal's bump, before
                // the user is disposed.
                Assert.True(SpinWait.SpinUntil(() => (wait.GetValue(user) ?? waiting) != waiting, 5000));
            }
            finally
            {
                user.Dispose();
            }
        }

        [Fact]
        public void EnqueueingWhileTheWorkerDropsItsWaitDoesNotThrow()
        {
            var user = new CdcUser("u", "p", "", "dev-3", "1.0", "DEMO", 0, new Session());
            FieldInfo wait = typeof(CdcUser).GetField("bumpQueue", BindingFlags.NonPublic | BindingFlags.Instance);
            try
            {
                // Waits for the worker's first wait source, which is kept so it can be put back
                // afterwards.
                Assert.True(SpinWait.SpinUntil(() => wait.GetValue(user) != null, 5000));
                object waiting = wait.GetValue(user);
                // The source as the worker leaves it between disposing it and renewing it.
                var dropped = new CancellationTokenSource();
                dropped.Dispose();
                wait.SetValue(user, dropped);
                // The test passes if enqueuing against the disposed source does not throw; nothing
                // else is asserted.
                user.EnqueueAction(DateTimeOffset.UtcNow, CdcUser.UserActionName.Nothing);
                // Puts back the source the worker set, so the user is as the worker left it when
                // Dispose runs.
                wait.SetValue(user, waiting);
            }
            finally
            {
                user.Dispose();
            }
        }

        [Fact]
        public void CrmCommandIsReadAndItsResultReportedToTheCrm()
        {
            // Port 0 makes the system pick a free port, which is read and released so the CRM
            // service can listen on it.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            var crm = new CdcWebService.Service(port);
            crm.Start();
            // Engine is pointed at the same local service, so the user's lookup of its web service
            // goes there too.
            engine.GetField("switchWebServiceUrl", BindingFlags.NonPublic | BindingFlags.Static)
                .SetValue(null, $"http://127.0.0.1:{port}/Switch/Switch.asmx");
            var user = new CdcUser("alice@acme", "pw", "", "dev-2", "1.0", "DEMO", 0, new Session());
            try
            {
                // The user finds its web service, reads its settings and reports its (empty) status.
                Assert.True(SpinWait.SpinUntil(() => Status(port, "alice@acme") != null, 15000));
                Assert.Empty(Status(port, "alice@acme")["Actions"]);

                // The CRM hangs up a call that UC doesn't know: the user reports it hung up.
                new WebClient().DownloadString($"http://127.0.0.1:{port}/Crm/Command?participantId=alice%40acme&Perform={(int)Command.COMMAND_HANGUP}&CallId=77");
                Assert.True(SpinWait.SpinUntil(() => Status(port, "alice@acme")["Actions"].Any(), 15000));
                // The CRM status holds what the user reported: one hang-up action for call 77, the
                // call the command named.
                JToken action = Status(port, "alice@acme")["Actions"].Single();
                Assert.Equal((int)Action.ACTION_HANGUPCALL, (int)action["Perform"]);
                Assert.Equal("77", (string)action["Call"]["CallId"]);
                Assert.Contains(1, user.ProcessedCommands);
            }
            finally
            {
                user.Dispose();
                crm.Stop();
            }
        }

        [Fact]
        public void SwitchAnswerThatIsNoUrlKeepsTheLastKnownGoodUrlAndRetries()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            // The switch answers GtAdU with a list instead of a URL string.
            var sw = new HttpListener();
            sw.Prefixes.Add($"http://127.0.0.1:{port}/");
            sw.Start();
            // The context is taken once and no new BeginGetContext follows, so only the first
            // request gets this answer.
            sw.BeginGetContext(ar =>
            {
                HttpListenerContext c = sw.EndGetContext(ar);
                byte[] body = System.Text.Encoding.UTF8.GetBytes("temp([]);");
                c.Response.OutputStream.Write(body, 0, body.Length);
                c.Response.Close();
            }, null);
            engine.GetField("switchWebServiceUrl", BindingFlags.NonPublic | BindingFlags.Static)
                .SetValue(null, $"http://127.0.0.1:{port}/Switch/Switch.asmx");
            // The last known good URL is on port 1; the test only checks that it is kept, not that
            // it can be reached.
            const string lastKnownGood = "http://127.0.0.1:1/CtiWebService/CtiWebService.asmx";
            var user = new CdcUser("carol@acme", "pw", lastKnownGood, "dev-4", "1.0", "DEMO", 0, new Session());
            try
            {
                // After the unusable answer the user still holds the last known good URL, and it
                // queues GetWebServiceUrl again to retry.
                Assert.True(SpinWait.SpinUntil(() => user.CdcWebServiceUrl == lastKnownGood, 15000));
                Assert.True(SpinWait.SpinUntil(() => user.IsQueued(CdcUser.UserActionName.GetWebServiceUrl), 5000));
            }
            finally
            {
                user.Dispose();
                sw.Close();
            }
        }

        [Fact]
        public void CrmDialMakesTheCallOnTheUsersDevice()
        {
            // A fixed port and its own database name keep this server apart from the recorder
            // tests' server on 24490.
            const int port = 24491;
            // Dropping the database first gives the server an empty one; any failure, such as the
            // database not existing yet, is ignored.
            using (var drop = new SqlServerOnMariaDb.SqlCommand("Drop Database uc_aud5_partner", new SqlServerOnMariaDb.SqlConnection("Server=(local)\\UCSERVER;Database=Master")))
            {
                try { drop.ExecuteNonQuery(); } catch (Exception) { }
            }
            // Starts UCServer.exe from the test output directory as a separate process with
            // MONO_IOMAP=all, so it can be killed at the end.
            var start = new System.Diagnostics.ProcessStartInfo("mono", "\"" + System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UCServer.exe") + "\" -exe -port=" + port + " -dbname=uc_aud5_partner") { UseShellExecute = false };
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            var server = System.Diagnostics.Process.Start(start);
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int crmPort = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            var crm = new CdcWebService.Service(crmPort);
            crm.Start();
            var admin = new Session();
            var host = new Session();
            CdcUser user = null;
            try
            {
                // Tries to connect every 500 ms for up to a minute while the new server starts
                // listening.
                Assert.True(SpinWait.SpinUntil(() => { Thread.Sleep(500); return admin.AutoConnect("127.0.0.1:" + port, "Tests", "system", "SYSTEM_PASSWORD_PLACEHOLDER", "").Success; }, 60000));
                string equipment = admin.dbCreate("EQUIPMENT", new dbValues("Name=PBX,ClassType=EP")).Packet.Id;
                string device = admin.dbCreate("DEVICE", new dbValues("ShortName=201,ClassType=DE,EquipmentId=" + equipment)).Packet.Id;
                // The PBX's host takes the device and answers the commands that the server relays to it.
                dbPacket made = null;
                host.AsyncEvents = true;
                // The host handles only MAKECALL commands: it keeps the packet for the asserts and
                // replies SUCCESS under the request's HostRequestId.
                host.AsyncEvent += (category, name, p) =>
                {
                    if (!"MAKECALL".Equals(p.get_Value("Command", "").ToString(), StringComparison.OrdinalIgnoreCase)) return;
                    made = p;
                    host.Send(new dbResult("SUCCESS"), p.get_Value("HostRequestId", "").ToString(), "MakeCall");
                };
                Assert.True(host.AutoConnectService("127.0.0.1:" + port, "Tel", "SVC", "").Success);
                // Hosting the device as H201 sends the server's commands for it to this host
                // session, so the relayed MakeCall must carry that HostId.
                host.dbHost("DEVICE", "", new dbHosts(device + "=H201"));

                // Engine's UCCallInfo starts empty for this test.
                engine.GetField("UCCallInfo", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, new Dictionary<string, UCCallInfo>());
                engine.GetField("switchWebServiceUrl", BindingFlags.NonPublic | BindingFlags.Static)
                    .SetValue(null, $"http://127.0.0.1:{crmPort}/Switch/Switch.asmx");
                // This user gets the admin session and the real device id, so its dial goes
                // through the server.
                user = new CdcUser("bob@acme", "pw", "", device, "1.0", "DEMO", 0, admin);
                Assert.True(SpinWait.SpinUntil(() => Status(crmPort, "bob@acme") != null, 15000));
                // A dial command with Number 202, which the host must see as the Destination.
                new WebClient().DownloadString($"http://127.0.0.1:{crmPort}/Crm/Command?participantId=bob%40acme&Perform={(int)Command.COMMAND_DIAL}&Number=202");
                Assert.True(SpinWait.SpinUntil(() => made != null, 15000));
                Assert.Equal("H201", made.get_Value("HostId", "").ToString());
                Assert.Equal("202", made.get_Value("Destination", "").ToString());
                // The CRM learns of the call being dialled.
                Assert.True(SpinWait.SpinUntil(() => Status(crmPort, "bob@acme")["Actions"].Any(), 15000));
                Assert.Equal((int)Action.ACTION_DIALINGCALL, (int)Status(crmPort, "bob@acme")["Actions"].Single()["Perform"]);
            }
            finally
            {
                // user is still null if setup failed before it was created, hence the
                // null-conditional Dispose; the server process is killed last.
                user?.Dispose();
                crm.Stop();
                host.Close();
                admin.Close();
                server.Kill();
            }
        }

        /// <summary>
        /// Reads a participant's CRM status. The service answers the literal text null until the
        /// user has reported, which becomes a null return for the polling loops.
        /// </summary>
        private static JObject Status(int port, string participant)
        {
            string s = new WebClient().DownloadString($"http://127.0.0.1:{port}/Crm/Status?participantId={Uri.EscapeDataString(participant)}");
            return s == "null" ? null : JObject.Parse(s);
        }
    }
}
