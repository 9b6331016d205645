using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;

namespace UCUsers.Tests
{
    /// <summary>
    /// The server (UCServer.exe -exe on port 22550, database uc_ad_test made anew) with the system pages USERSYNC and
    /// CALENDAR that an administrator creates and a calendar user ANN; then the service's engine, started as the
    /// service starts it, against that server, once it has hosted the pages (Monitor watches their states).
    /// </summary>
    public class ServiceFixture : IDisposable
    {
        public const int Port = 22550;
        private readonly Process server;
        public readonly Client Monitor;

        public ServiceFixture()
        {
            using (var drop = new SqlServerOnMariaDb.SqlCommand("Drop Database uc_ad_test", new SqlServerOnMariaDb.SqlConnection("Server=(local)\\UCSERVER;Database=Master")))
            {
                try { drop.ExecuteNonQuery(); } catch (Exception) { }
            }
            var start = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UCServer.exe") + "\" -exe -port=" + Port + " -dbname=uc_ad_test") { UseShellExecute = false };
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            start.EnvironmentVariables["MONO_PATH"] = AppDomain.CurrentDomain.BaseDirectory;
            server = Process.Start(start);
            for (int i = 0; i < 60 && Monitor == null; i++)
            {
                Thread.Sleep(1000);
                try
                {
                    var c = new Client();
                    if (c.Request("<Command>Login</Command><User>system</User><Password>SYSTEM_PASSWORD_PLACEHOLDER</Password><Application>Tests</Application>").Contains("<Result>SUCCESS")) Monitor = c;
                }
                catch (SocketException) { }
            }
            if (Monitor == null) throw new Exception("The server did not start");
            foreach (string page in new[] { "USERSYNC", "CALENDAR" })
            {
                Monitor.Request("<Entity>SystemPage</Entity><Command>Set</Command><Filter><Id>" + page + "</Id></Filter><Values><Ignore/></Values><CanCreate/>");
            }
            Monitor.Request("<Entity>SystemPage</Entity><Command>Monitor</Command><MonitorId>States</MonitorId><Filter/><Events><State/></Events>");
            Monitor.Request("<Entity>User</Entity><Command>Create</Command><Values><ShortName>ANN</ShortName><Name>Ann</Name><Email>ann@acme.test</Email><Calendar>1</Calendar></Values>");

            UCUsers.Properties.Settings.Default["UCServer"] = "127.0.0.1:" + Port;
            Engine.Start(null);
            string online = Monitor.Receive("<State>ONLINE</State>", 30000) + Monitor.Receive("<State>ONLINE</State>", 30000);
            Online = online.Contains("<Id>USERSYNC</Id>") && online.Contains("<Id>CALENDAR</Id>");
            SpinWait.SpinUntil(() => Users != null && User("ANN") != null, 10000);
            Thread.Sleep(1000); // the pages' settings come after
        }

        /// <summary>Both pages were reported ONLINE by the service after its start.</summary>
        public readonly bool Online;

        /// <summary>The engine's copy of the server's users.</summary>
        internal UCServerUsers Users
        {
            get { return (UCServerUsers)typeof(Engine).GetField("uc", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).GetValue(null); }
        }

        /// <summary>The engine's user of that name; its event thread changes the list while a test reads it, so a read that meets a change is taken again.</summary>
        internal UCClient.dbPacket User(string shortName)
        {
            while (true)
            {
                try { return Users[shortName]; }
                catch (InvalidOperationException) { }
            }
        }

        /// <summary>Waits up to 20 s for a page's state.</summary>
        public string State(Client c, string page, string expected)
        {
            string state = "";
            for (int i = 0; i < 40 && state != expected; i++)
            {
                Thread.Sleep(500);
                state = Client.Value(c.Request("<Entity>SystemPage</Entity><Command>Get</Command><Filter><Id>" + page + "</Id></Filter><Fields><State/></Fields>"), "State");
            }
            return state;
        }

        public void Dispose()
        {
            Engine.Stop();
            Thread.Sleep(1000);
            if (!server.HasExited) server.Kill();
        }
    }

    [CollectionDefinition("Service")]
    public class ServiceCollection : ICollectionFixture<ServiceFixture>
    {
    }

    /// <summary>A connection speaking the server's protocol: XML packets back to back, answers matched by RequestId.</summary>
    public class Client : IDisposable
    {
        private readonly TcpClient tcp = new TcpClient("127.0.0.1", ServiceFixture.Port);
        private string buffer = "";
        private int id;
        public readonly List<string> Events = new List<string>();

        public Client()
        {
        }

        public Client(bool login) : this()
        {
            Request("<Command>Login</Command><User>system</User><Password>SYSTEM_PASSWORD_PLACEHOLDER</Password><Application>Tests</Application>");
        }

        /// <summary>Sends a request; the answer is the first one that isn't PENDING (a relayed command's host answers later).</summary>
        public string Request(string inner)
        {
            string rid = "T" + (++id);
            byte[] b = Encoding.UTF8.GetBytes("<Packet><RequestId>" + rid + "</RequestId>" + inner + "</Packet>");
            tcp.GetStream().Write(b, 0, b.Length);
            string answer;
            do answer = Receive("<RequestId>" + rid + "</RequestId>"); while (answer.Contains("<Result>PENDING</Result>"));
            return answer;
        }

        /// <summary>The first packet that holds mark (one kept in Events, or the next); the others received meanwhile go to Events.</summary>
        public string Receive(string mark, int ms = 10000)
        {
            string earlier = Events.Find(e => e.Contains(mark));
            if (earlier != null)
            {
                Events.Remove(earlier);
                return earlier;
            }
            DateTime end = DateTime.Now.AddMilliseconds(ms);
            while (true)
            {
                Match m = Regex.Match(buffer, "<Packet[ >].*?</Packet>", RegexOptions.Singleline);
                if (m.Success)
                {
                    buffer = buffer.Substring(m.Index + m.Length);
                    if (m.Value.Contains(mark)) return m.Value;
                    Events.Add(m.Value);
                    continue;
                }
                if (DateTime.Now > end) return "";
                tcp.ReceiveTimeout = Math.Max((int)(end - DateTime.Now).TotalMilliseconds, 1);
                var b = new byte[65536];
                int n;
                try
                {
                    n = tcp.GetStream().Read(b, 0, b.Length);
                }
                catch (IOException)
                {
                    return "";
                }
                if (n == 0) return "";
                buffer += Encoding.UTF8.GetString(b, 0, n);
            }
        }

        public static string Value(string packet, string name)
        {
            Match m = Regex.Match(packet, "<" + name + ">(.*?)</" + name + ">", RegexOptions.Singleline);
            return m.Success ? m.Groups[1].Value : "";
        }

        public void Dispose()
        {
            tcp.Close();
        }
    }
}
