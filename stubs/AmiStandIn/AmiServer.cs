// Stand-in for an Asterisk PBX as its Manager Interface (AMI, "Key: Value" messages over TCP) shows it to
// 035_torviniaAsterisk. It keeps a small switch of SIP peers and their channels, answers the actions the driver
// sends (Login, Status, CoreSettings, the directory actions, Originate, Redirect, Hangup, Bridge, SetVar,
// SIPnotifyChan, UserEvent...) and raises the call events the driver parses as calls between its peers move on.
// It listens on 127.0.0.1 on the port given to it; the driver reaches it through its Ip setting.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace AmiStandIn
{
    public class Peer
    {
        public string Name, FullName, Context = "from-internal", UserAgent = "Yealink SIP-T46S", Mailbox = "1234";
        public bool IsTrunk;
    }

    class Chan
    {
        public string Name, UniqueId, Tech, State = "Down", CidNum = "", CidName = "", ConNum = "", ConName = "", Exten = "s", Context;
        public Peer Peer;
        public Chan Partner;
        public bool Bridged, Held, Originating, Calling;
        public string OrigExten, OrigContext;
        public Dictionary<string, string> Vars = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    }

    class Message
    {
        public List<KeyValuePair<string, string>> Items = new List<KeyValuePair<string, string>>();
        public string this[string key] =>
            Items.Where(i => string.Equals(i.Key, key, StringComparison.OrdinalIgnoreCase)).Select(i => i.Value).FirstOrDefault() ?? "";
        public IEnumerable<string> All(string key) =>
            Items.Where(i => string.Equals(i.Key, key, StringComparison.OrdinalIgnoreCase)).Select(i => i.Value);
    }

    class Session
    {
        public TcpClient Client;
        public Stream Stream;
        public bool LoggedIn;
        public readonly object WriteLock = new object();
    }

    public class AmiServer
    {
        readonly TcpListener listener;
        readonly string user, secret;
        readonly List<Peer> peers;
        readonly List<Session> sessions = new List<Session>();
        readonly List<Chan> channels = new List<Chan>();
        readonly object sync = new object();
        int seq;
        readonly long epoch = DateTimeOffset.UtcNow.ToUnixTimeSeconds();

        public AmiServer(int port, string user, string secret, List<Peer> peers)
        {
            this.user = user; this.secret = secret; this.peers = peers;
            listener = new TcpListener(IPAddress.Loopback, port);
        }

        public int Port => ((IPEndPoint)listener.LocalEndpoint).Port;

        public void Start()
        {
            listener.Start();
            new Thread(AcceptLoop) { IsBackground = true, Name = "AMI accept" }.Start();
        }

        public void Stop()
        {
            listener.Stop();
            lock (sync) foreach (var s in sessions.ToList()) s.Client.Close();
        }

        void AcceptLoop()
        {
            while (true)
            {
                TcpClient c;
                try { c = listener.AcceptTcpClient(); } catch { return; }
                var s = new Session { Client = c, Stream = c.GetStream() };
                lock (sync) sessions.Add(s);
                new Thread(() => Serve(s)) { IsBackground = true, Name = "AMI session" }.Start();
            }
        }

        void Serve(Session s)
        {
            Write(s, "Asterisk Call Manager/2.10.3\r\n");
            var reader = new StreamReader(s.Stream, Encoding.UTF8);
            var m = new Message();
            try
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    if (line.Length == 0)
                    {
                        if (m.Items.Count > 0) lock (sync) Handle(s, m);
                        m = new Message();
                        continue;
                    }
                    int p = line.IndexOf(':');
                    if (p > 0) m.Items.Add(new KeyValuePair<string, string>(line.Substring(0, p).Trim(), line.Substring(p + 1).Trim()));
                }
            }
            catch (IOException) { }
            catch (ObjectDisposedException) { }
            lock (sync) sessions.Remove(s);
            s.Client.Close();
        }

        static string Msg(params string[] kv)
        {
            var sb = new StringBuilder();
            for (int i = 0; i + 1 < kv.Length; i += 2) sb.Append(kv[i]).Append(": ").Append(kv[i + 1]).Append("\r\n");
            return sb.Append("\r\n").ToString();
        }

        static void Write(Session s, string text)
        {
            var b = Encoding.UTF8.GetBytes(text);
            lock (s.WriteLock)
            {
                try { s.Stream.Write(b, 0, b.Length); } catch { }
            }
        }

        void Event(params string[] kv)
        {
            var text = Msg(kv);
            // Every event goes to every logged-in session; Asterisk filters events by each
            // session's read permissions and by the Events setting of its login, which this stub
            // does not.
            foreach (var s in sessions.Where(x => x.LoggedIn).ToList()) Write(s, text);
        }

        void Handle(Session s, Message m)
        {
            string id = m["ActionID"];
            string action = m["Action"].ToLowerInvariant();
            if (!s.LoggedIn && action != "login")
            {
                Write(s, Msg("Response", "Error", "ActionID", id, "Message", "Authentication Required"));
                return;
            }
            switch (action)
            {
                case "login":
                    // Only a plain Username and Secret are checked; Asterisk also accepts an MD5
                    // Key after a Challenge action, which here gets Authentication Required
                    // because it arrives before login.
                    if (m["Username"] == user && m["Secret"] == secret)
                    {
                        s.LoggedIn = true;
                        Write(s, Msg("Response", "Success", "ActionID", id, "Message", "Authentication accepted"));
                        Write(s, Msg("Event", "FullyBooted", "Privilege", "system,all", "Status", "Fully Booted"));
                    }
                    else
                    {
                        Write(s, Msg("Response", "Error", "ActionID", id, "Message", "Authentication failed"));
                        s.Client.Close();
                    }
                    break;
                case "logoff":
                    Write(s, Msg("Response", "Goodbye", "ActionID", id, "Message", "Thanks for all the fish."));
                    s.Client.Close();
                    break;
                case "ping":
                    Write(s, Msg("Response", "Success", "ActionID", id, "Ping", "Pong"));
                    break;
                case "coresettings":
                    // These values are fixed and do not depend on any server; Asterisk reports its
                    // own configured settings.
                    Write(s, Msg("Response", "Success", "ActionID", id, "AMIversion", "2.10.3", "AsteriskVersion", "13.38.3",
                        "SystemName", "", "CoreMaxCalls", "0", "CoreRunUser", "asterisk", "CoreRunGroup", "asterisk"));
                    break;
                // Every channel is listed even when the action names one; Asterisk's Status takes
                // a Channel header and then reports only that channel.
                case "status": Status(s, id); break;
                case "getconfig": GetConfig(s, id, m["Filename"]); break;
                case "command": Command(s, id, m["Command"]); break;
                case "sippeerstatus": PeerStatus(s, id, m["Peer"]); break;
                case "voicemailuserslist": VoicemailUsers(s, id); break;
                case "pjsipshowendpoints": Endpoints(s, id); break;
                // This always gives the missing-name error, even when an Endpoint header is given;
                // Asterisk would then list that endpoint's details.
                case "pjsipshowendpoint":
                    Write(s, Msg("Response", "Error", "ActionID", id, "Message", "PJSIPShowEndpoint requires an endpoint name"));
                    break;
                // This always fails, even when an Endpoint header is given; Asterisk would qualify
                // the named endpoint.
                case "pjsipqualify":
                    Write(s, Msg("Response", "Error", "ActionID", id, "Message", "Endpoint parameter missing."));
                    break;
                case "userevent":
                    // The manager passes a user event on to every listener, with the headers it was given.
                    var kv = new List<string> { "Event", "UserEvent", "Privilege", "user,all" };
                    foreach (var i in m.Items.Where(i => !IsOneOf(i.Key, "Action", "ActionID")))
                    {
                        kv.Add(i.Key); kv.Add(i.Value);
                    }
                    Write(s, Msg("Response", "Success", "ActionID", id));
                    Event(kv.ToArray());
                    break;
                case "setvar":
                    {
                        var c = Find(m["Channel"]);
                        if (c == null) { NoChannel(s, id); break; }
                        c.Vars[m["Variable"]] = m["Value"];
                        Write(s, Msg("Response", "Success", "ActionID", id, "Message", "Variable Set"));
                        break;
                    }
                case "originate": Originate(s, id, m); break;
                case "redirect":
                    {
                        // The ExtraChannel and Priority headers are ignored; Asterisk's Redirect
                        // can send a second channel to its own destination at the same time.
                        var c = Find(m["Channel"]);
                        if (c == null) { NoChannel(s, id); break; }
                        Write(s, Msg("Response", "Success", "ActionID", id, "Message", "Redirect successful"));
                        Detach(c);
                        c.Context = m["Context"];
                        Dial(c, m["Exten"]);
                        break;
                    }
                case "hangup":
                    {
                        var c = Find(m["Channel"]);
                        if (c == null) { NoChannel(s, id); break; }
                        Write(s, Msg("Response", "Success", "ActionID", id, "Message", "Channel Hungup"));
                        // Cause 16 is used whatever Cause header the action carries; Asterisk's
                        // Hangup action can set its own cause.
                        Hangup(c, 16);
                        break;
                    }
                case "bridge":
                    {
                        var a = Find(m["Channel1"]);
                        var b = Find(m["Channel2"]);
                        if (a == null || b == null) { NoChannel(s, id); break; }
                        Write(s, Msg("Response", "Success", "ActionID", id, "Message", "Channels have been bridged"));
                        if (a.Held || b.Held) Unhold(a.Held ? a : b);
                        foreach (var c in new[] { a, b })
                            if (c.Partner != null && c.Partner != a && c.Partner != b) { var p = c.Partner; Detach(c); Hangup(p, 16); }
                        BridgeEnter(a, b);
                        break;
                    }
                case "sipnotifychan":
                    {
                        if (m["Channel"].Length == 0)
                        {
                            Write(s, Msg("Response", "Error", "ActionID", id, "Message", "Channel name required"));
                            break;
                        }
                        var c = Find(m["Channel"]);
                        if (c == null) { NoChannel(s, id); break; }
                        Write(s, Msg("Response", "Success", "ActionID", id, "Message", "Notify Sent"));
                        // The phone acts on the event: "talk" picks up a ringing call or takes a held one back.
                        string ev = m["Event"].ToLowerInvariant();
                        if (ev == "talk" && c.State == "Ringing") Answer(c);
                        else if (ev == "talk" && c.Held) Unhold(c);
                        else if (ev == "hold") Hold(c);
                        break;
                    }
                case "playdtmf":
                    {
                        var c = Find(m["Channel"]);
                        if (c == null) { NoChannel(s, id); break; }
                        if (m["Digit"].Length == 0) { Write(s, Msg("Response", "Error", "ActionID", id, "Message", "No digit specified")); break; }
                        Write(s, Msg("Response", "Success", "ActionID", id, "Message", "DTMF successfully queued"));
                        foreach (char d in m["Digit"])
                            Event("Event", "DTMFEnd", "Privilege", "dtmf,all", "Channel", c.Name, "Uniqueid", c.UniqueId, "Digit", d.ToString(), "DurationMs", "100", "Direction", "Sent");
                        break;
                    }
                default:
                    Write(s, Msg("Response", "Error", "ActionID", id, "Message", "Invalid/unknown command: " + m["Action"] + ". Use Action: ListCommands to show available commands."));
                    break;
            }
        }

        static bool IsOneOf(string s, params string[] names) => names.Any(n => string.Equals(s, n, StringComparison.OrdinalIgnoreCase));

        static void NoChannel(Session s, string id) => Write(s, Msg("Response", "Error", "ActionID", id, "Message", "No such channel"));

        Chan Find(string name) => channels.FirstOrDefault(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase));

        Peer FindPeer(string name) => peers.FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));

        // ---------------------------------------------------------------------------------------------------------
        // Directory
        // ---------------------------------------------------------------------------------------------------------

        void Status(Session s, string id)
        {
            Write(s, Msg("Response", "Success", "ActionID", id, "EventList", "start", "Message", "Channel status will follow"));
            foreach (var c in channels)
                Write(s, Msg("Event", "Status", "Privilege", "Call", "ActionID", id, "Channel", c.Name, "ChannelState", StateCode(c.State),
                    "ChannelStateDesc", c.State, "CallerIDNum", c.CidNum, "CallerIDName", c.CidName, "Context", c.Context, "Exten", c.Exten,
                    "Uniqueid", c.UniqueId, "BridgedChannel", c.Bridged ? c.Partner.Name : ""));
            Write(s, Msg("Event", "StatusComplete", "ActionID", id, "EventList", "Complete", "ListItems", channels.Count.ToString(), "Items", channels.Count.ToString()));
        }

        void GetConfig(Session s, string id, string file)
        {
            var kv = new List<string> { "Response", "Success", "ActionID", id };
            int cat = 0;
            void Category(string name, params string[] lines)
            {
                kv.Add($"Category-{cat:000000}"); kv.Add(name);
                for (int i = 0; i < lines.Length; i++) { kv.Add($"Line-{cat:000000}-{i:000000}"); kv.Add(lines[i]); }
                cat++;
            }
            // Only these three file names get an answer, built from the peer list; Asterisk reads
            // whichever configuration file is named and returns its real contents.
            switch (file.ToLowerInvariant())
            {
                case "sip.conf":
                case "sip_additional.conf":
                    foreach (var p in peers)
                        if (p.IsTrunk) Category(p.Name, "type=peer", "host=127.0.0.1", "context=from-trunk");
                        else Category(p.Name, "type=friend", "host=dynamic", $"callerid={p.FullName} <{p.Name}>", $"context={p.Context}", $"dial=SIP/{p.Name}");
                    break;
                case "voicemail.conf":
                    Category("general", "format=wav49|wav");
                    foreach (var ctx in peers.Where(p => !p.IsTrunk).Select(p => p.Context).Distinct())
                        Category(ctx, peers.Where(p => !p.IsTrunk && p.Context == ctx).Select(p => $"{p.Name}={p.Mailbox},{p.FullName},,,attach=no").ToArray());
                    break;
                default:
                    Write(s, Msg("Response", "Error", "ActionID", id, "Message", "Config file not found"));
                    return;
            }
            Write(s, Msg(kv.ToArray()));
        }

        void Command(Session s, string id, string command)
        {
            var words = command.ToLowerInvariant().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            var output = new List<string>();
            string cmd = string.Join(" ", words.Take(3));
            // Only three sip show commands are known here, and every other console command gets
            // the no-such-command text, unlike Asterisk.
            if (cmd == "sip show users")
            {
                output.Add($"{"Username",-25}  {"Secret",-15}  {"Accountcode",-15}  {"Def.Context",-15}  {"ACL",-5}{"Forcerport",-10}");
                foreach (var p in peers.Where(p => !p.IsTrunk))
                    output.Add($"{p.Name,-25}  {p.Mailbox,-15}  {"",-15}  {p.Context,-15}  {"No",-5}{"No",-10}");
            }
            else if (cmd == "sip show peers")
            {
                output.Add($"{"Name/username",-25} {"Host",-39} {"Dyn",-3} {"Forcerport",-10} {"ACL",-3} {"Port",-8} {"Status",-11} Description");
                foreach (var p in peers)
                    output.Add($"{p.Name + "/" + (p.IsTrunk ? "trunkuser" : p.Name),-25} {"127.0.0.1",-39} {(p.IsTrunk ? "" : "D"),-3} {"No",-10} {"",-3} {"5060",-8} {"OK (1 ms)",-11} ");
                output.Add($"{peers.Count} sip peers [Monitored: {peers.Count} online, 0 offline Unmonitored: 0 online, 0 offline]");
            }
            else if (cmd == "sip show peer" && words.Length > 3)
            {
                var p = FindPeer(words[3]);
                if (p == null) output.Add($"Peer {words[3]} not found.");
                else
                {
                    output.Add("");
                    output.Add("");
                    output.Add(Field("* Name", p.Name));
                    output.Add(Field("Secret", "<Set>"));
                    output.Add(Field("Context", p.IsTrunk ? "from-trunk" : p.Context));
                    output.Add(Field("Callerid", $"\"{p.FullName}\" <{p.Name}>"));
                    output.Add(Field("Status", "OK (1 ms)"));
                    output.Add(Field("Useragent", p.UserAgent));
                    output.Add(Field("Reg. Contact", $"sip:{p.Name}@127.0.0.1:5060"));
                }
            }
            else output.Add("No such command '" + command + "' (type 'core show help " + command + "' for other possible commands)");
            // Command output comes raw, its lines ended by LF only, and closes with the END COMMAND mark.
            Write(s, "Response: Follows\r\nPrivilege: Command\r\nActionID: " + id + "\r\n" + string.Join("\n", output) + "\n--END COMMAND--\r\n\r\n");
        }

        static string Field(string label, string value) => "  " + label.PadRight(13) + ": " + value;

        void PeerStatus(Session s, string id, string peer)
        {
            string name = peer.Contains("/") ? peer.Substring(peer.IndexOf('/') + 1) : peer;
            var list = peers.Where(p => name.Length == 0 || string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase)).ToList();
            if (list.Count == 0) { Write(s, Msg("Response", "Error", "ActionID", id, "Message", "No such peer")); return; }
            Write(s, Msg("Response", "Success", "ActionID", id, "EventList", "start", "Message", "Peer status list will follow"));
            // Every peer is reported Reachable at 1 ms whatever its calls; Asterisk reports each
            // peer's own qualify result.
            foreach (var p in list)
                Write(s, Msg("Event", "PeerStatus", "Privilege", "System", "ActionID", id, "ChannelType", "SIP", "Peer", "SIP/" + p.Name, "PeerStatus", "Reachable", "Time", "1"));
            Write(s, Msg("Event", "SIPpeerstatusComplete", "ActionID", id, "EventList", "Complete", "ListItems", list.Count.ToString()));
        }

        void VoicemailUsers(Session s, string id)
        {
            var list = peers.Where(p => !p.IsTrunk).ToList();
            Write(s, Msg("Response", "Success", "ActionID", id, "EventList", "start", "Message", "Voicemail user list will follow"));
            // VMContext is always default and NewMessageCount always 0, although voicemail.conf
            // above groups mailboxes by each peer's context; Asterisk reports each mailbox's own
            // context and message count.
            foreach (var p in list)
                Write(s, Msg("Event", "VoicemailUserEntry", "ActionID", id, "VMContext", "default", "VoiceMailbox", p.Name, "Fullname", p.FullName, "Email", "", "NewMessageCount", "0"));
            Write(s, Msg("Event", "VoicemailUserEntryComplete", "ActionID", id, "EventList", "Complete", "ListItems", list.Count.ToString()));
        }

        void Endpoints(Session s, string id)
        {
            Write(s, Msg("Response", "Success", "ActionID", id, "EventList", "start", "Message", "A listing of Endpoints follows, presented as EndpointList events"));
            // DeviceState stays Not in use and ActiveChannels stays empty even while the peer has
            // calls; Asterisk reports the current state.
            foreach (var p in peers)
                Write(s, Msg("Event", "EndpointList", "ActionID", id, "ObjectType", "endpoint", "ObjectName", p.Name, "Transport", "", "Aors", p.Name,
                    "Auths", "", "OutboundAuths", "", "Contacts", $"{p.Name}/sip:{p.Name}@127.0.0.1:5060,", "DeviceState", "Not in use", "ActiveChannels", ""));
            Write(s, Msg("Event", "EndpointListComplete", "ActionID", id, "EventList", "Complete", "ListItems", peers.Count.ToString()));
        }

        // ---------------------------------------------------------------------------------------------------------
        // Calls
        // ---------------------------------------------------------------------------------------------------------

        static string StateCode(string state) => state == "Up" ? "6" : state == "Ringing" ? "5" : state == "Ring" ? "4" : "0";

        string[] ChanFields(Chan c, string prefix = "") => new[] {
            prefix + "Channel", c.Name, prefix + "ChannelState", StateCode(c.State), prefix + "ChannelStateDesc", c.State,
            prefix + "CallerIDNum", c.CidNum, prefix + "CallerIDName", c.CidName, prefix + "ConnectedLineNum", c.ConNum,
            prefix + "ConnectedLineName", c.ConName, prefix + "Context", c.Context, prefix + "Exten", c.Exten, prefix + "Uniqueid", c.UniqueId };

        void ChanEvent(string name, Chan c, params string[] more) =>
            Event(new[] { "Event", name, "Privilege", "call,all" }.Concat(ChanFields(c)).Concat(more).ToArray());

        Chan NewChan(Peer p, string tech, string num, string name, string exten, string context)
        {
            seq++;
            var c = new Chan { Peer = p, Tech = tech, Name = $"{tech}/{p.Name}-{seq:x8}", UniqueId = $"{epoch}.{seq}", CidNum = num, CidName = name, Exten = exten, Context = context };
            channels.Add(c);
            // Linkedid is always the channel's own Uniqueid, even for a dialed leg; in Asterisk a
            // dialed channel carries the Linkedid of the channel that dialed it.
            ChanEvent("Newchannel", c, "Language", "en", "AccountCode", "", "Priority", "1", "Linkedid", c.UniqueId);
            return c;
        }

        void SetState(Chan c, string state)
        {
            c.State = state;
            ChanEvent("Newstate", c);
            ExtensionStatus(c.Peer);
        }

        void ExtensionStatus(Peer p)
        {
            var mine = channels.Where(c => c.Peer == p).ToList();
            // A peer that is ringing while it already has a call up reports 8 here; Asterisk
            // combines the bits and reports 9, meaning in use and ringing.
            int status = mine.Any(c => c.Held) ? 16 : mine.Any(c => c.State == "Ringing") ? 8 : mine.Count > 0 ? 1 : 0;
            Event("Event", "ExtensionStatus", "Privilege", "call,all", "Exten", p.Name, "Context", p.Context, "Hint", "SIP/" + p.Name, "Status", status.ToString());
        }

        void Originate(Session s, string id, Message m)
        {
            string channel = m["Channel"];
            int slash = channel.IndexOf('/');
            var p = slash > 0 ? FindPeer(channel.Substring(slash + 1)) : null;
            if (p == null) { Write(s, Msg("Response", "Error", "ActionID", id, "Message", "Originate failed")); return; }
            // Success is sent at once whatever the Async header says; Asterisk answers a non-async
            // Originate only after the call is answered or fails. The Timeout, Priority,
            // Application and Data headers are ignored.
            Write(s, Msg("Response", "Success", "ActionID", id, "Message", "Originate successfully queued"));
            // CallerId is "Name" <number>, Name <number> or a bare number.
            string cid = m["CallerId"], num = cid, name = "";
            int lt = cid.IndexOf('<');
            if (lt >= 0) { num = cid.Substring(lt + 1).TrimEnd('>', ' '); name = cid.Substring(0, lt).Trim().Trim('"'); }
            string context = m["Context"].Length > 0 ? m["Context"] : "default";
            // The first leg rings the peer's own phone; once it is answered the call goes on to the extension.
            var c = NewChan(p, channel.Substring(0, slash), num, name, "s", context);
            c.Originating = true; c.OrigExten = m["Exten"]; c.OrigContext = context;
            c.Vars["ActionID"] = id;
            foreach (var v in m.All("Variable"))
            {
                int eq = v.IndexOf('=');
                if (eq > 0) c.Vars[v.Substring(0, eq)] = v.Substring(eq + 1);
            }
            SetState(c, "Ringing");
            if (AutoAnswer(c, false)) Answer(c);
        }

        // A phone answers by itself when the call brings an answer request (Alert-Info ring-answer, answer-after=0...)
        // in a header variable: the channel's own, or one inherited ("__" prefix) from the channel that calls it.
        static bool AutoAnswer(Chan c, bool inheritedOnly) =>
            c.Vars.Any(v => (inheritedOnly ? v.Key.StartsWith("__") || v.Key.StartsWith("PJSIP_HEADER(add", StringComparison.OrdinalIgnoreCase)
                                           : v.Key.IndexOf("HEADER", StringComparison.OrdinalIgnoreCase) >= 0)
                            && v.Value.IndexOf("answer", StringComparison.OrdinalIgnoreCase) >= 0);

        void Dial(Chan caller, string exten)
        {
            caller.Exten = exten;
            var p = FindPeer(exten);
            // Only a peer's name can be dialed; any other extension, or a trunk, is hung up with
            // cause 1 rather than passed through a dialplan as Asterisk would do.
            if (p == null || p.IsTrunk) { Hangup(caller, 1); return; }
            var callee = NewChan(p, caller.Tech, p.Name, p.FullName, exten, caller.Context);
            callee.ConNum = caller.CidNum; callee.ConName = caller.CidName;
            caller.ConNum = p.Name; caller.ConName = p.FullName;
            caller.Partner = callee; callee.Partner = caller;
            caller.Calling = true; callee.Calling = false;
            foreach (var v in caller.Vars.Where(v => v.Key.StartsWith("__"))) callee.Vars[v.Key] = v.Value;
            Event(new[] { "Event", "DialBegin", "Privilege", "call,all" }.Concat(ChanFields(caller)).Concat(ChanFields(callee, "Dest"))
                .Concat(new[] { "DialString", exten }).ToArray());
            SetState(callee, "Ringing");
            if (AutoAnswer(caller, true)) Answer(callee);
        }

        void Answer(Chan c)
        {
            if (c.State == "Up") return;
            // A phone that picks up a second call puts the call it was talking on on hold.
            foreach (var o in channels.Where(o => o != c && o.Peer == c.Peer && o.Bridged && !o.Held).ToList()) Hold(o);
            SetState(c, "Up");
            if (c.Originating)
            {
                c.Originating = false;
                Event("Event", "OriginateResponse", "Privilege", "call,all", "ActionID", c.Vars["ActionID"], "Response", "Success", "Channel", c.Name,
                    "Context", c.OrigContext, "Exten", c.OrigExten, "Reason", "4", "Uniqueid", c.UniqueId, "CallerIDNum", c.CidNum, "CallerIDName", c.CidName);
                Dial(c, c.OrigExten);
                return;
            }
            var caller = c.Partner;
            if (caller == null || c.Bridged) return;
            Event(new[] { "Event", "DialEnd", "Privilege", "call,all" }.Concat(ChanFields(caller)).Concat(ChanFields(c, "Dest"))
                .Concat(new[] { "DialStatus", "ANSWER" }).ToArray());
            BridgeEnter(caller, c);
        }

        void BridgeEnter(Chan a, Chan b)
        {
            a.Partner = b; b.Partner = a; a.Bridged = b.Bridged = true;
            string bridge = Guid.NewGuid().ToString();
            ChanEvent("BridgeEnter", a, "BridgeUniqueid", bridge, "BridgeType", "basic", "BridgeNumChannels", "1");
            ChanEvent("BridgeEnter", b, "BridgeUniqueid", bridge, "BridgeType", "basic", "BridgeNumChannels", "2");
        }

        void Hold(Chan c)
        {
            if (c.Held || c.Partner == null || !c.Bridged) return;
            c.Held = true;
            Event("Event", "Hold", "Privilege", "call,all", "Status", "On", "Channel", c.Name, "Uniqueid", c.UniqueId);
            Event("Event", "MusicOnHold", "Privilege", "call,all", "State", "Start", "Channel", c.Partner.Name, "UniqueID", c.Partner.UniqueId, "Class", "default");
            ExtensionStatus(c.Peer);
        }

        void Unhold(Chan c)
        {
            if (!c.Held) return;
            c.Held = false;
            Event("Event", "Hold", "Privilege", "call,all", "Status", "Off", "Channel", c.Name, "Uniqueid", c.UniqueId);
            if (c.Partner != null)
                Event("Event", "MusicOnHold", "Privilege", "call,all", "State", "Stop", "Channel", c.Partner.Name, "UniqueID", c.Partner.UniqueId);
            ExtensionStatus(c.Peer);
        }

        // Takes a channel out of its call; the party it was talking to or dialing is hung up.
        void Detach(Chan c)
        {
            var p = c.Partner;
            if (c.Held) Unhold(c);
            if (p != null && p.Held) Unhold(p);
            c.Partner = null; c.Bridged = false;
            if (p != null) { p.Partner = null; Hangup(p, 16); }
        }

        void Hangup(Chan c, int cause)
        {
            if (!channels.Contains(c)) return;
            var p = c.Partner;
            if (p != null && !c.Bridged)
            {
                bool cIsCaller = c.Calling;
                var caller = cIsCaller ? c : p;
                var callee = cIsCaller ? p : c;
                Event(new[] { "Event", "DialEnd", "Privilege", "call,all" }.Concat(ChanFields(caller)).Concat(ChanFields(callee, "Dest"))
                    .Concat(new[] { "DialStatus", cIsCaller ? "CANCEL" : "BUSY" }).ToArray());
            }
            channels.Remove(c);
            c.Partner = null;
            ChanEvent("Hangup", c, "Cause", cause.ToString(), "Cause-txt", cause == 16 ? "Normal Clearing" : "Unallocated (unassigned) number");
            ExtensionStatus(c.Peer);
            if (p != null) { p.Partner = null; Hangup(p, cause); }
        }
    }
}
