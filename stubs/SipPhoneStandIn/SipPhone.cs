// Stand-in for uaCSTA SIP handsets (SIP phones that carry CSTA-XML, ECMA-323, in their message bodies), which
// 016_nortaNo serves: each phone registers with the driver over UDP on 127.0.0.1 (with the digest the driver asks
// for), answers the driver's CSTA requests and reports its own calls in INFO bodies. The phones of one PhoneSet can
// call each other; each phone only reports what happens on its own lines, as a handset does.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Xml;

namespace SipPhoneStandIn
{
    public class PhoneSet
    {
        public readonly List<SipPhone> Phones = new List<SipPhone>();
        public readonly object Sync = new object();

        public PhoneSet(int driverPort, string password, IEnumerable<string> extensions)
        {
            foreach (var e in extensions)
            {
                var kv = e.Split(new[] { '=' }, 2);
                Phones.Add(new SipPhone(this, kv[0], kv.Length > 1 ? kv[1] : kv[0], driverPort, password));
            }
        }

        public void Start() { foreach (var p in Phones) p.Start(); }
        public void Stop() { foreach (var p in Phones) p.Stop(); }
        public SipPhone this[string ext] => Phones.FirstOrDefault(p => p.Extension == ext);
    }

    class Call
    {
        public string Id, Calling, Called, State;
        public SipPhone Remote;
        public string RemoteId;
    }

    public class SipPhone
    {
        readonly PhoneSet set;
        public readonly string Extension, Name, Password;
        readonly IPEndPoint driver;
        readonly UdpClient udp;
        readonly string tag = Guid.NewGuid().ToString("N").Substring(0, 8), regCallId = Guid.NewGuid().ToString("N");
        int cseq = 1, callNo = 0, monitorNo = 0;
        readonly Dictionary<string, Call> calls = new Dictionary<string, Call>();
        public string MonitorId = "";
        public bool Dnd;
        public string ForwardTo = "";
        /// <summary>Registered: the driver took the REGISTER; Refused: it turned the digest down.</summary>
        public bool Registered, Refused;
        public readonly ManualResetEvent RegisterDone = new ManualResetEvent(false);

        public SipPhone(PhoneSet set, string ext, string name, int driverPort, string password)
        {
            this.set = set; Extension = ext; Name = name; Password = password;
            driver = new IPEndPoint(IPAddress.Loopback, driverPort);
            udp = new UdpClient(new IPEndPoint(IPAddress.Loopback, 0));
        }

        public int Port => ((IPEndPoint)udp.Client.LocalEndPoint).Port;
        string Uri => $"sip:{Extension}@127.0.0.1:{driver.Port}";

        public void Start()
        {
            new Thread(Receive) { IsBackground = true, Name = "SIP phone " + Extension }.Start();
            Register(null);
        }

        public void Stop() => udp.Close();

        void Send(string text)
        {
            var b = Encoding.UTF8.GetBytes(text);
            try { udp.Send(b, b.Length, driver); } catch (ObjectDisposedException) { }
        }

        void Register(string authorization)
        {
            var sb = new StringBuilder();
            sb.Append($"REGISTER sip:127.0.0.1:{driver.Port} SIP/2.0\r\n");
            sb.Append($"Via: SIP/2.0/UDP 127.0.0.1:{Port};branch=z9hG4bK{Guid.NewGuid():N}\r\n");
            sb.Append($"From: \"{Name}\" <{Uri}>;tag={tag}\r\n");
            sb.Append($"To: \"{Name}\" <{Uri}>\r\n");
            sb.Append($"Call-ID: {regCallId}\r\n");
            sb.Append($"CSeq: {cseq++} REGISTER\r\n");
            sb.Append($"Contact: <sip:{Extension}@127.0.0.1:{Port};transport=udp>\r\n");
            if (authorization != null) sb.Append("Authorization: " + authorization + "\r\n");
            sb.Append("User-Agent: uaCSTA stand-in phone 1.0\r\nExpires: 3600\r\nContent-Length: 0\r\n\r\n");
            Send(sb.ToString());
        }

        static string Md5(string s) =>
            string.Concat(MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(s)).Select(b => b.ToString("x2")));

        void Receive()
        {
            var from = new IPEndPoint(IPAddress.Any, 0);
            while (true)
            {
                byte[] b;
                try { b = udp.Receive(ref from); } catch { return; }
                try { lock (set.Sync) Handle(Encoding.UTF8.GetString(b)); }
                catch (Exception ex) { Console.Error.WriteLine("phone " + Extension + ": " + ex.Message); }
            }
        }

        void Handle(string text)
        {
            // Lines may end in LF alone (the driver's AppendLine under Mono), as lenient SIP stacks accept.
            text = text.Replace("\r\n", "\n");
            int split = text.IndexOf("\n\n", StringComparison.Ordinal);
            string head = split < 0 ? text : text.Substring(0, split), body = split < 0 ? "" : text.Substring(split + 2);
            var lines = head.Split('\n');
            var headers = new List<KeyValuePair<string, string>>();
            foreach (var l in lines.Skip(1))
            {
                int c = l.IndexOf(':');
                if (c > 0) headers.Add(new KeyValuePair<string, string>(l.Substring(0, c).Trim(), l.Substring(c + 1).Trim()));
            }
            string H(string n) => headers.Where(h => string.Equals(h.Key, n, StringComparison.OrdinalIgnoreCase)).Select(h => h.Value).FirstOrDefault() ?? "";
            string start = lines[0];
            if (start.StartsWith("SIP/2.0"))
            {
                // Answers to this phone's own requests: only the REGISTER's matter.
                if (!H("CSeq").EndsWith("REGISTER")) return;
                if (start.Contains(" 200 ")) { Registered = true; RegisterDone.Set(); }
                else if (start.Contains(" 401 "))
                {
                    if (H("CSeq").StartsWith("1 ") == false) { Refused = true; RegisterDone.Set(); return; }
                    string nonce = Param(H("WWW-Authenticate"), "nonce"), realm = Param(H("WWW-Authenticate"), "realm");
                    string uri = $"sip:127.0.0.1:{driver.Port}";
                    string response = Md5(Md5($"{Extension}:{realm}:{Password}") + ":" + nonce + ":" + Md5("REGISTER:" + uri));
                    Register($"Digest username=\"{Extension}\", realm=\"{realm}\", nonce=\"{nonce}\", uri=\"{uri}\", response=\"{response}\", algorithm=MD5");
                }
                return;
            }
            string method = start.Split(' ')[0];
            if (method == "ACK") return;
            string reply = "";
            XmlElement request = null;
            if (body.Trim().Length > 0)
            {
                var doc = new XmlDocument();
                doc.LoadXml(body.Substring(body.IndexOf('<')));
                request = doc.DocumentElement;
            }
            var after = new List<Action>();
            if (request != null) reply = Prolog + Csta(request, after);
            var sb = new StringBuilder("SIP/2.0 200 OK\r\n");
            foreach (var n in new[] { "Via", "From" }) sb.Append(n + ": " + H(n) + "\r\n");
            sb.Append("To: " + H("To") + (H("To").Contains("tag=") ? "" : ";tag=" + tag) + "\r\n");
            foreach (var n in new[] { "Call-ID", "CSeq" }) sb.Append(n + ": " + H(n) + "\r\n");
            sb.Append($"Contact: <sip:{Extension}@127.0.0.1:{Port}>\r\n");
            if (reply.Length > 0) sb.Append("Content-Type: application/csta+xml\r\n");
            sb.Append("Content-Length: " + Encoding.UTF8.GetByteCount(reply) + "\r\n\r\n" + reply);
            Send(sb.ToString());
            foreach (var a in after) a();
        }

        static string Param(string header, string name)
        {
            foreach (var part in header.Substring(header.IndexOf(' ') + 1).Split(','))
            {
                var kv = part.Split(new[] { '=' }, 2);
                if (kv.Length == 2 && kv[0].Trim().Equals(name, StringComparison.OrdinalIgnoreCase)) return kv[1].Trim().Trim('"');
            }
            return "";
        }

        static string V(XmlElement e, string name) => e.GetElementsByTagName(name).Cast<XmlElement>().Select(x => x.InnerText).FirstOrDefault() ?? "";

        const string Ns = " xmlns=\"http://www.ecma-international.org/standards/ecma-323/csta/ed4\"";

        // Answers one CSTA request; the events it brings about are queued in after, to go out once the answer has.
        string Csta(XmlElement r, List<Action> after)
        {
            string callId = V(r, "callID");
            calls.TryGetValue(callId, out var call);
            switch (r.LocalName)
            {
                case "GetSwitchingFunctionDevices":
                    after.Add(() => Info($"<SwitchingFunctionDevices{Ns}><segmentID>1</segmentID><deviceList><deviceEntry><deviceID>{Extension}</deviceID>" +
                        "<deviceCategory>station</deviceCategory></deviceEntry></deviceList><lastSegment>true</lastSegment></SwitchingFunctionDevices>"));
                    return $"<GetSwitchingFunctionDevicesResponse{Ns}/>";
                case "MonitorStart":
                    MonitorId = (++monitorNo).ToString();
                    return $"<MonitorStartResponse{Ns}><monitorCrossRefID>{MonitorId}</monitorCrossRefID></MonitorStartResponse>";
                case "MonitorStop":
                    MonitorId = "";
                    return $"<MonitorStopResponse{Ns}/>";
                case "GetForwarding":
                    return $"<GetForwardingResponse{Ns}><forwardingList><forwardListItem><forwardingType>forwardImmediate</forwardingType>" +
                        $"<forwardStatus>{(ForwardTo.Length > 0 ? "true" : "false")}</forwardStatus><forwardDN>{ForwardTo}</forwardDN></forwardListItem></forwardingList></GetForwardingResponse>";
                case "GetDoNotDisturb":
                    return $"<GetDoNotDisturbResponse{Ns}><doNotDisturbOn>{(Dnd ? "true" : "false")}</doNotDisturbOn></GetDoNotDisturbResponse>";
                case "GetMessageWaitingIndicator":
                    return $"<GetMessageWaitingIndicatorResponse{Ns}><messageWaitingOn>false</messageWaitingOn></GetMessageWaitingIndicatorResponse>";
                case "SnapshotDevice":
                    return $"<SnapshotDeviceResponse{Ns}><crossRefIDorSnapshotData><snapshotData>" + string.Concat(calls.Values.Select(c =>
                        $"<snapshotDeviceResponseInfo><connectionIdentifier><callID>{c.Id}</callID><deviceID>{Extension}</deviceID></connectionIdentifier>" +
                        $"<localCallState><compoundCallState><localConnectionState>{c.State}</localConnectionState></compoundCallState></localCallState></snapshotDeviceResponseInfo>")) +
                        "</snapshotData></crossRefIDorSnapshotData></SnapshotDeviceResponse>";
                case "SetDoNotDisturb":
                    Dnd = V(r, "doNotDisturbOn") == "true";
                    after.Add(() => Event("DoNotDisturbEvent", $"<device><deviceIdentifier>{Extension}</deviceIdentifier></device><doNotDisturbOn>{(Dnd ? "true" : "false")}</doNotDisturbOn>"));
                    return $"<SetDoNotDisturbResponse{Ns}/>";
                case "SetForwarding":
                    ForwardTo = V(r, "activateForward") == "true" ? V(r, "forwardDN") : "";
                    after.Add(() => Event("ForwardingEvent", $"<device><deviceIdentifier>{Extension}</deviceIdentifier></device><forwardingType>forwardImmediate</forwardingType>" +
                        $"<forwardStatus>{(ForwardTo.Length > 0 ? "true" : "false")}</forwardStatus><forwardTo>{ForwardTo}</forwardTo>"));
                    return $"<SetForwardingResponse{Ns}/>";
                case "MakeCall":
                    {
                        var c = NewCall(Extension, V(r, "calledDirectoryNumber"));
                        after.Add(() => Dial(c));
                        return $"<MakeCallResponse{Ns}><callingDevice><callID>{c.Id}</callID><deviceID>{Extension}</deviceID></callingDevice></MakeCallResponse>";
                    }
                case "AnswerCall":
                    if (call == null || call.State != "alerting") return Error("invalidCallID");
                    after.Add(() => { Established(call, Extension); call.Remote?.Established(call.Remote.calls[call.RemoteId], Extension); });
                    return $"<AnswerCallResponse{Ns}/>";
                case "ClearConnection":
                    if (call == null) return Error("invalidCallID");
                    after.Add(() => { Cleared(call, Extension); if (call.Remote != null && call.Remote.calls.TryGetValue(call.RemoteId, out var rc)) call.Remote.Cleared(rc, Extension); });
                    return $"<ClearConnectionResponse{Ns}/>";
                case "HoldCall":
                    if (call == null || call.State != "connected") return Error("invalidCallID");
                    after.Add(() => Held(call, "normal"));
                    return $"<HoldCallResponse{Ns}/>";
                case "RetrieveCall":
                    if (call == null || call.State != "hold") return Error("invalidCallID");
                    after.Add(() => { call.State = "connected"; Event("RetrievedEvent", Conn("retrievedConnection", call) + Dev("retrievingDevice", Extension) + "<localConnectionInfo>connected</localConnectionInfo><cause>normal</cause>"); });
                    return $"<RetrieveCallResponse{Ns}/>";
                case "DeflectCall":
                    {
                        var target = set[V(r, "device")];
                        if (call == null || call.State != "alerting" || call.Remote == null || target == null) return Error("invalidDestination");
                        var caller = call.Remote; var rc = caller.calls[call.RemoteId];
                        after.Add(() => { Cleared(call, Extension); caller.Ring(rc, target); });
                        return $"<DeflectCallResponse{Ns}/>";
                    }
                case "SingleStepTransferCall":
                    {
                        var target = set[V(r, "transferredTo")];
                        if (call == null || call.Remote == null || target == null) return Error("invalidDestination");
                        var other = call.Remote; var oc = other.calls[call.RemoteId];
                        after.Add(() => { Cleared(call, Extension); other.Ring(oc, target); });
                        return $"<SingleStepTransferCallResponse{Ns}><transferredCall><callID>{oc.Id}</callID><deviceID>{other.Extension}</deviceID></transferredCall></SingleStepTransferCallResponse>";
                    }
                case "ConsultationCall":
                    {
                        if (call == null || call.State != "connected") return Error("invalidCallID");
                        var c = NewCall(Extension, V(r, "consultedDevice"));
                        after.Add(() => { Held(call, "consultation"); Dial(c); });
                        return $"<ConsultationCallResponse{Ns}><initiatedCall><callID>{c.Id}</callID><deviceID>{Extension}</deviceID></initiatedCall></ConsultationCallResponse>";
                    }
                case "TransferCall":
                    {
                        calls.TryGetValue(V((XmlElement)r.GetElementsByTagName("heldCall")[0], "callID"), out var held);
                        calls.TryGetValue(V((XmlElement)r.GetElementsByTagName("activeCall")[0], "callID"), out var active);
                        if (held?.Remote == null || active?.Remote == null) return Error("invalidCallID");
                        after.Add(() =>
                        {
                            var a = held.Remote; var ac = a.calls[held.RemoteId];
                            var b = active.Remote; var bc = b.calls[active.RemoteId];
                            Cleared(held, Extension); Cleared(active, Extension);
                            ac.Remote = b; ac.RemoteId = bc.Id; bc.Remote = a; bc.RemoteId = ac.Id;
                            a.Transferred(ac, Extension, b.Extension); b.Transferred(bc, Extension, a.Extension);
                        });
                        return $"<TransferCallResponse{Ns}/>";
                    }
                case "GenerateDigits":
                    if (call == null) return Error("invalidCallID");
                    after.Add(() => Event("DigitsGeneratedEvent", Conn("connection", call) + $"<digitGeneratedList>{V(r, "charactersToSend")}</digitGeneratedList>"));
                    return $"<GenerateDigitsResponse{Ns}/>";
                default:
                    return Error("requestIncompatibleWithObject");
            }
        }

        static string Error(string code) => $"<CSTAErrorCode{Ns}><operation>{code}</operation></CSTAErrorCode>";

        Call NewCall(string calling, string called)
        {
            var c = new Call { Id = (++callNo).ToString(), Calling = calling, Called = called, State = "initiated" };
            calls[c.Id] = c;
            return c;
        }

        // ---------------------------------------------------------------------------------------------------------
        // This phone's own call events, sent to the driver in INFO bodies under the line's monitor.
        // ---------------------------------------------------------------------------------------------------------

        const string Prolog = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";

        void Info(string xml)
        {
            xml = Prolog + xml;
            var sb = new StringBuilder($"INFO sip:uaCSTAServer@127.0.0.1:{driver.Port} SIP/2.0\r\n");
            sb.Append($"Via: SIP/2.0/UDP 127.0.0.1:{Port};branch=z9hG4bK{Guid.NewGuid():N}\r\n");
            sb.Append($"From: \"{Name}\" <{Uri}>;tag={tag}\r\nTo: <sip:uaCSTAServer@127.0.0.1:{driver.Port}>\r\n");
            sb.Append($"Call-ID: {regCallId}\r\nCSeq: {cseq++} INFO\r\nContact: <sip:{Extension}@127.0.0.1:{Port}>\r\n");
            sb.Append("Content-Type: application/csta+xml\r\nContent-Disposition: signal;handling=required\r\n");
            sb.Append("Content-Length: " + Encoding.UTF8.GetByteCount(xml) + "\r\n\r\n" + xml);
            Send(sb.ToString());
        }

        void Event(string name, string inner) => Info($"<{name}{Ns}><monitorCrossRefID>{MonitorId}</monitorCrossRefID>{inner}</{name}>");

        string Conn(string name, Call c) => $"<{name}><callID>{c.Id}</callID><deviceID>{Extension}</deviceID></{name}>";
        static string Dev(string name, string device) => $"<{name}><deviceIdentifier>{device}</deviceIdentifier></{name}>";
        static string Parties(Call c) => Dev("callingDevice", c.Calling) + Dev("calledDevice", c.Called);

        void Dial(Call c)
        {
            Event("ServiceInitiatedEvent", Conn("initiatedConnection", c) + Dev("initiatingDevice", Extension) + "<localConnectionInfo>initiated</localConnectionInfo><cause>newCall</cause>");
            c.State = "connected";
            Event("OriginatedEvent", Conn("originatedConnection", c) + Parties(c) + "<localConnectionInfo>connected</localConnectionInfo><cause>newCall</cause>");
            var target = set[c.Called];
            if (target == null)
            {
                c.State = "fail";
                Event("FailedEvent", Conn("failedConnection", c) + Dev("failingDevice", c.Called) + Parties(c) + "<localConnectionInfo>fail</localConnectionInfo><cause>destNotObtainable</cause>");
                return;
            }
            Ring(c, target);
        }

        // The call c of this phone now rings at target.
        void Ring(Call c, SipPhone target)
        {
            c.Calling = Extension; c.Called = target.Extension;
            var t = target.NewCall(c.Calling, target.Extension);
            t.State = "alerting"; t.Remote = this; t.RemoteId = c.Id;
            c.Remote = target; c.RemoteId = t.Id;
            target.Event("DeliveredEvent", target.Conn("connection", t) + Dev("alertingDevice", target.Extension) + Parties(t) + "<localConnectionInfo>alerting</localConnectionInfo><cause>newCall</cause>");
            Event("DeliveredEvent", Conn("connection", c) + Dev("alertingDevice", target.Extension) + Parties(c) + "<localConnectionInfo>connected</localConnectionInfo><cause>newCall</cause>");
        }

        void Established(Call c, string answering)
        {
            c.State = "connected";
            Event("EstablishedEvent", Conn("establishedConnection", c) + Dev("answeringDevice", answering) + Parties(c) + "<localConnectionInfo>connected</localConnectionInfo><cause>newCall</cause>");
        }

        void Held(Call c, string cause)
        {
            c.State = "hold";
            Event("HeldEvent", Conn("heldConnection", c) + Dev("holdingDevice", Extension) + $"<localConnectionInfo>hold</localConnectionInfo><cause>{cause}</cause>");
        }

        void Cleared(Call c, string releasing)
        {
            calls.Remove(c.Id);
            Event("ConnectionClearedEvent", Conn("droppedConnection", c) + Dev("releasingDevice", releasing) + "<localConnectionInfo>null</localConnectionInfo><cause>normalClearing</cause>");
        }

        void Transferred(Call c, string transferring, string to)
        {
            if (c.Calling == transferring) c.Calling = to; else c.Called = to;
            Event("TransferedEvent", $"<primaryOldCall><callID>{c.Id}</callID><deviceID>{Extension}</deviceID></primaryOldCall>" +
                $"<secondaryOldCall><callID>{c.Id}</callID><deviceID>{Extension}</deviceID></secondaryOldCall>" + Dev("transferringDevice", transferring) +
                Dev("transferredToDevice", to) + Parties(c) + $"<localConnectionInfo>{c.State}</localConnectionInfo><cause>transfer</cause>");
        }
    }
}
