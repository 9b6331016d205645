// Stand-in for the Sumihiro "HyperEngine" call recorder that 026_UCRecorder's SumihiroDriver talks to: its line-based
// text protocol over TCP on 127.0.0.1 (DeviceInfo, RecordSilence/RecordPause/RecordResume, InjectData, answered .ACK or
// .NAK, and the 16-field call events). Its recorder units and channels are given at the start; the calls it records
// are driven from its console (or by a test): call, alert, answer, hangup.
// Start: mono HyperEngine.exe [port [channels per unit...]]   (default 8778, one unit of 4 channels)
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using System.Threading;

namespace HyperEngine
{
    public class Recorder
    {
        public class RecordedCall
        {
            public string Filename;
            public bool Outbound;
            public string Cli, Ddi;
            public DateTime Started;
            public string Recording = "Normal";
            public readonly Dictionary<string, string> Injected = new Dictionary<string, string>();
        }

        private readonly TcpListener listener;
        private readonly int[] units;
        private readonly List<StreamWriter> clients = new List<StreamWriter>();
        private readonly Dictionary<string, RecordedCall> calls = new Dictionary<string, RecordedCall>();

        public Recorder(int port, params int[] channelsPerUnit)
        {
            listener = new TcpListener(IPAddress.Loopback, port);
            units = channelsPerUnit.Length > 0 ? channelsPerUnit : new[] { 4 };
        }

        public int Port { get { return ((IPEndPoint)listener.LocalEndpoint).Port; } }

        /// <summary>Every command line a client sent.</summary>
        public List<string> Received { get; } = new List<string>();

        public static void Main(string[] args)
        {
            var recorder = new Recorder(args.Length > 0 ? int.Parse(args[0]) : 8778, args.Skip(1).Select(int.Parse).ToArray());
            recorder.Start();
            Console.WriteLine($"HyperEngine stand-in on 127.0.0.1:{recorder.Port}, units: {string.Join(",", recorder.units)} channels");
            Console.WriteLine("Commands: call <unit> <port> in|out <cli> <ddi> | alert|answer|hangup <unit> <port> | calls | quit");
            string line;
            while ((line = Console.ReadLine()) != null && line.Trim() != "quit")
            {
                try
                {
                    Console.WriteLine(recorder.Command(line));
                }
                catch (Exception ex)
                {
                    Console.WriteLine("? " + ex.Message);
                }
            }
            recorder.Stop();
        }

        public void Start()
        {
            listener.Start();
            new Thread(Accept) { IsBackground = true, Name = "HyperEngine accept" }.Start();
        }

        public void Stop()
        {
            listener.Stop();
            lock (clients)
            {
                foreach (StreamWriter client in clients) client.BaseStream.Close();
                clients.Clear();
            }
        }

        /// <summary>A console command: drives a call on a channel, or lists the calls.</summary>
        public string Command(string line)
        {
            string[] w = line.Trim().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            switch (w[0].ToLowerInvariant())
            {
                case "call":
                    return StartCall(int.Parse(w[1]), int.Parse(w[2]), w[3] == "out", w.Length > 4 ? w[4] : "", w.Length > 5 ? w[5] : "").Filename;
                case "alert":
                    Event(int.Parse(w[1]), int.Parse(w[2]), "-2");
                    return "alerted";
                case "answer":
                    Event(int.Parse(w[1]), int.Parse(w[2]), "-3");
                    return "answered";
                case "hangup":
                    Event(int.Parse(w[1]), int.Parse(w[2]), "-4");
                    return "hung up";
                case "calls":
                    lock (calls) return string.Join(Environment.NewLine, calls.Select(c => $"{c.Key}: {c.Value.Filename} {c.Value.Cli}->{c.Value.Ddi} recording {c.Value.Recording} data {string.Join(",", c.Value.Injected.Select(i => i.Key + "=" + i.Value))}"));
                default:
                    throw new ArgumentException("unknown command " + w[0]);
            }
        }

        public RecordedCall Call(int unit, int port)
        {
            lock (calls) return calls.TryGetValue(unit + ";" + port, out RecordedCall call) ? call : null;
        }

        public RecordedCall StartCall(int unit, int port, bool outbound, string cli, string ddi)
        {
            if (unit >= units.Length || port >= units[unit]) throw new ArgumentException("no such channel");
            var call = new RecordedCall { Outbound = outbound, Cli = cli, Ddi = ddi, Started = DateTime.Now, Filename = $"{DateTime.Now:yyyyMMddHHmmssfff}_{unit}_{port}.wav" };
            lock (calls) calls[unit + ";" + port] = call;
            Event(unit, port, "-1");
            return call;
        }

        /// <summary>Sends a call event: -1 started, -2 alerted, -3 connected, -4 disconnected.</summary>
        private void Event(int unit, int port, string code)
        {
            RecordedCall call = Call(unit, port) ?? throw new ArgumentException("no call on that channel");
            double offset = (DateTime.Now - call.Started).TotalMilliseconds;
            string info = call.Injected.TryGetValue("2", out string msgA) ? msgA : "";
            Broadcast(string.Join(";", "1.0", call.Started.ToString("yyyy-MM-dd"), call.Started.ToString("HH:mm:ss"), call.Filename, (int)offset, code,
                "HE-" + unit, unit, port, call.Outbound ? 1 : 0, call.Cli, call.Ddi, info, "", "", ""));
            if (code == "-4")
                lock (calls) calls.Remove(unit + ";" + port);
        }

        private void Broadcast(string line)
        {
            lock (clients)
            {
                foreach (StreamWriter client in clients.ToList())
                {
                    try
                    {
                        client.WriteLine(line);
                        client.Flush();
                    }
                    catch (IOException)
                    {
                        clients.Remove(client);
                    }
                }
            }
        }

        private void Accept()
        {
            try
            {
                while (true)
                {
                    TcpClient client = listener.AcceptTcpClient();
                    new Thread(() => Serve(client)) { IsBackground = true, Name = "HyperEngine client" }.Start();
                }
            }
            catch (Exception)
            {
                // stopped
            }
        }

        private void Serve(TcpClient client)
        {
            using (client)
            using (var reader = new StreamReader(client.GetStream()))
            {
                var writer = new StreamWriter(client.GetStream()) { NewLine = "\r\n" };
                lock (clients) clients.Add(writer);
                try
                {
                    string line;
                    while ((line = reader.ReadLine()) != null)
                    {
                        lock (Received) Received.Add(line);
                        string answer = Answer(line.Trim());
                        lock (clients)
                        {
                            writer.WriteLine(answer);
                            writer.Flush();
                        }
                    }
                }
                catch (IOException)
                {
                }
                lock (clients) clients.Remove(writer);
            }
        }

        private string Answer(string line)
        {
            Match m = Regex.Match(line, @"^HyperEngine\.(\w+)=\[(.*)\]$");
            if (!m.Success) return "[unknown command " + line + "]";
            string[] p = m.Groups[2].Value.Split(';');
            string echo = line;
            switch (m.Groups[1].Value)
            {
                case "DeviceInfo":
                    int unit = int.Parse(p[0]);
                    return unit < units.Length ? $"HyperEngine.DeviceInfo=[{unit};HyperEngine;{unit};{units[unit]};0;0;1.0].ACK" : echo + ".NAK";
                case "RecordSilence":
                case "RecordPause":
                case "RecordResume":
                    RecordedCall call = int.TryParse(p[0], out int u) && p.Length > 1 && int.TryParse(p[1], out int c) ? Call(u, c) : null;
                    if (call == null) return echo + ".NAK";
                    call.Recording = m.Groups[1].Value == "RecordResume" ? "Normal" : m.Groups[1].Value.Substring(6);
                    return echo + ".ACK";
                case "InjectData":
                    RecordedCall target = p.Length > 2 && int.TryParse(p[0], out int iu) && int.TryParse(p[1], out int ic) ? Call(iu, ic) : null;
                    if (target == null) return echo + ".NAK";
                    target.Injected[p[2]] = p.Length > 3 ? string.Join(";", p.Skip(3)) : "";
                    return echo + ".ACK";
                default:
                    return echo + ".NAK";
            }
        }
    }
}
