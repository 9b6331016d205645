// Stand-in for a Samsung OfficeServ PBX as two of its links show it:
// - the binary CTI link (TCP, 5002 or 6000 with the MUX) that 027_dorvaRo2 drives: it lists its extensions, trunks
//   and groups in "A" records, answers snapshots with "Q" reports, and carries out the call and feature requests
//   with the call events the driver parses;
// - the programming port (TCP 5090) that 003_dorvaRo's programming client uses to rename an extension: login,
//   the chapter 0x24 page 1 read and the page 2 name update. The password is not checked: the driver's AES key is
//   a placeholder.
// Both listen on 127.0.0.1; the link port comes from the driver's config (SamsPort), the programming port is 5090.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SamsungStandIn
{
    public class Extension
    {
        public string Number, Name = "";
        public byte Type;
        public bool Dnd, Mwi;
        public string Forward = "";
        public ushort Id;
    }

    class Call
    {
        public Extension A, B;
        public bool Connected, Held;
    }

    public class SamsungPbx
    {
        public const byte Ext = 2, Analog = 1, Trunk = 5, Group = 6;
        public readonly List<Extension> Extensions;
        readonly List<Call> calls = new List<Call>();
        readonly TcpListener link, program;
        readonly List<Stream> links = new List<Stream>();
        readonly object sync = new object();

        public SamsungPbx(int linkPort, int programPort, List<Extension> extensions)
        {
            Extensions = extensions;
            for (int i = 0; i < extensions.Count; i++) extensions[i].Id = (ushort)(0x100 + i);
            link = new TcpListener(IPAddress.Loopback, linkPort);
            program = new TcpListener(IPAddress.Loopback, programPort);
        }

        public int LinkPort => ((IPEndPoint)link.LocalEndpoint).Port;

        public void Start()
        {
            link.Start();
            program.Start();
            new Thread(() => Accept(link, ServeLink)) { IsBackground = true }.Start();
            new Thread(() => Accept(program, ServeProgram)) { IsBackground = true }.Start();
        }

        public void Stop()
        {
            link.Stop(); program.Stop();
            lock (sync) foreach (var s in links) s.Close();
        }

        static void Accept(TcpListener l, Action<Stream> serve)
        {
            while (true)
            {
                TcpClient c;
                try { c = l.AcceptTcpClient(); } catch { return; }
                new Thread(() => { try { serve(c.GetStream()); } catch (IOException) { } catch (ObjectDisposedException) { } c.Close(); }) { IsBackground = true }.Start();
            }
        }

        static bool ReadFully(Stream s, byte[] b, int n)
        {
            for (int got = 0; got < n;)
            {
                int r = s.Read(b, got, n - got);
                if (r <= 0) return false;
                got += r;
            }
            return true;
        }

        public Extension Find(string number) => Extensions.FirstOrDefault(e => e.Number == number);

        // ---------------------------------------------------------------------------------------------------------
        // CTI link: requests [len:2] 02 type [id:2] data, len counting from the 02; reports [00][len] packet.
        // ---------------------------------------------------------------------------------------------------------

        void ServeLink(Stream s)
        {
            lock (sync) links.Add(s);
            var len = new byte[2];
            while (ReadFully(s, len, 2))
            {
                var req = new byte[len[0] * 256 + len[1]];
                if (!ReadFully(s, req, req.Length)) break;
                if (req.Length < 4 || req[0] != 2) continue;
                lock (sync) Request(s, (char)req[1], req.Skip(4).ToArray());
            }
            lock (sync) links.Remove(s);
        }

        // Digits travel one digit a byte, padded with FF to four.
        static string Digits(byte[] d, int at, int max = 4)
        {
            var sb = new StringBuilder();
            for (int i = at; i < d.Length && i < at + max && d[i] <= 9; i++) sb.Append(d[i]);
            return sb.ToString();
        }

        static byte[] Dev(string number)
        {
            var b = new byte[] { 0xFF, 0xFF, 0xFF, 0xFF };
            for (int i = 0; i < number.Length && i < 4; i++) b[i] = (byte)(number[i] - '0');
            return b;
        }

        void Send(Stream s, char cmd, int count, string device, byte[] body)
        {
            var p = new List<byte> { (byte)cmd, (byte)(count >> 8), (byte)count };
            p.AddRange(Dev(device));
            p.AddRange(body);
            var frame = new byte[] { 0, (byte)p.Count }.Concat(p).ToArray();
            try { s.Write(frame, 0, frame.Length); } catch (IOException) { } catch (ObjectDisposedException) { }
        }

        void Report(char cmd, string device, byte[] body)
        {
            foreach (var s in links.ToList()) Send(s, cmd, 0, device, body);
        }

        // A call report: the device, [7] 0, [8..11] the other party, then what the event carries from [12].
        void CallEvent(char cmd, Extension dev, Extension other, params byte[] more)
        {
            var body = new List<byte> { 0 };
            body.AddRange(Dev(other?.Number ?? ""));
            body.AddRange(more);
            Report(cmd, dev.Number, body.ToArray());
        }

        static byte[] Numbers(int at, string calledTel, string calledName, string callerTel, string callerName)
        {
            var b = new List<byte>(new byte[at - 12]);
            b.AddRange(new[] { (byte)calledTel.Length, (byte)calledName.Length, (byte)callerTel.Length, (byte)callerName.Length });
            foreach (var t in new[] { calledTel, calledName, callerTel, callerName })
                b.AddRange(t.All(char.IsDigit) && (t == calledTel || t == callerTel) ? t.Select(c => (byte)(c - '0')) : Encoding.ASCII.GetBytes(t));
            return b.ToArray();
        }

        Call CallOf(Extension e) => calls.FirstOrDefault(c => (c.A == e || c.B == e) && !c.Held) ?? calls.FirstOrDefault(c => c.A == e || c.B == e);
        static Extension Other(Call c, Extension e) => c.A == e ? c.B : c.A;

        void Request(Stream s, char type, byte[] d)
        {
            switch (type)
            {
                case 'a':
                    Send(s, 'a', 0, "", new byte[] { 0, 0 });
                    int n = 0;
                    foreach (var e in Extensions) Send(s, 'A', n++, e.Number, new byte[] { 0, e.Type, 0 });
                    Send(s, 'A', 0xFFFF, "", new byte[] { 0, 0, 0 });
                    break;
                case 'Q':
                    {
                        var e = Find(Digits(d, 0));
                        if (e == null) break;
                        // Only the message-waiting and do-not-disturb flags, the number and the
                        // name are filled in. Every other byte of the snapshot stays zero here,
                        // whatever calls the device has, while a real PBX reports the device's
                        // actual state in them.
                        var z = new byte[134 - 7];
                        z[1] = (byte)'z';
                        z[4] = (byte)(e.Mwi ? 1 : 0);
                        z[7] = (byte)(e.Dnd ? 1 : 0);
                        Dev(e.Number).CopyTo(z, 9);
                        var label = Encoding.ASCII.GetBytes(e.Name.PadRight(11, (char)0).Substring(0, 11));
                        label.CopyTo(z, 116);
                        Report('Q', e.Number, z);
                        ForwardReport(e);
                        break;
                    }
                case 'S':
                    {
                        var e = Find(Digits(d, 0));
                        if (e == null || d.Length < 7) break;
                        if (d[5] == 'D') { e.Dnd = d[6] == 1; Report('Q', e.Number, new byte[] { 0, (byte)'D', (byte)(e.Dnd ? 1 : 0) }); }
                        else if (d[5] == 'F') { e.Forward = d[6] == 0x11 ? Digits(d, 7) : ""; ForwardReport(e); }
                        break;
                    }
                case 'D': MakeCall(Find(Digits(d, 0)), Digits(d, 6, d.Length > 5 ? d[5] : 0)); break;
                case 'F':
                    {
                        var e = Find(Digits(d, 0));
                        var c = e == null ? null : calls.FirstOrDefault(x => x.B == e && !x.Connected);
                        if (c == null) break;
                        c.Connected = true;
                        CallEvent('E', e, c.A);
                        break;
                    }
                case 'N':
                    {
                        var e = Find(Digits(d, 0));
                        var c = e == null ? null : CallOf(e);
                        if (c == null) break;
                        calls.Remove(c);
                        CallEvent('N', e, Other(c, e));
                        break;
                    }
                case 'H':
                case 'R':
                    {
                        var e = Find(Digits(d, 0));
                        var c = e == null ? null : calls.FirstOrDefault(x => (x.A == e || x.B == e) && x.Connected && x.Held == (type == 'R'));
                        if (c == null) break;
                        c.Held = type == 'H';
                        if (c.Held) CallEvent('H', e, Other(c, e), 1); else CallEvent('R', e, Other(c, e));
                        break;
                    }
                case 'O':
                case 'L':
                    {
                        var e = Find(Digits(d, 0));
                        if (e != null && (type == 'O' || d.Length == 6)) { Cancel(e); break; }
                        var c = e == null ? null : calls.FirstOrDefault(x => (x.A == e || x.B == e) && !x.Held);
                        if (c == null) break;
                        var other = Other(c, e);
                        string dest = d.Length > 6 ? Digits(d, 6, d[5]) : "";
                        if (d.Length > 10 && d[10] == 1)
                        {
                            // Blind transfer: the caller leaves, the other party now calls the destination.
                            calls.Remove(c);
                            CallEvent('N', e, other);
                            MakeCall(other, dest);
                        }
                        else
                        {
                            // Consultation: the current call is held for transfer.
                            c.Held = true;
                            CallEvent('H', e, other, 0);
                        }
                        break;
                    }
                case 'T':
                    {
                        var e = Find(Digits(d, 0));
                        var held = calls.FirstOrDefault(x => x.Held && (x.A == e || x.B == e));
                        var active = calls.FirstOrDefault(x => !x.Held && (x.A == e || x.B == e));
                        if (held == null || active == null) break;
                        calls.Remove(held); calls.Remove(active);
                        var a = Other(held, e); var b = Other(active, e);
                        calls.Add(new Call { A = a, B = b, Connected = active.Connected });
                        CallEvent('T', e, a, Dev(b.Number));
                        break;
                    }
                case 'V':
                    {
                        var e = Find(Digits(d, 0));
                        var c = e == null ? null : calls.FirstOrDefault(x => x.B == e && !x.Connected);
                        var to = d.Length > 10 ? Find(Digits(d, 10, d[9])) : null;
                        if (c == null || to == null) break;
                        c.B = to;
                        CallEvent('V', e, to, Dev(c.A.Number));
                        CallEvent('D', c.A, to, Numbers(16, to.Number, to.Name, c.A.Number, c.A.Name));
                        break;
                    }
                case 'M':
                    {
                        var e = Find(Digits(d, 0));
                        var c = e == null ? null : CallOf(e);
                        string digits = d.Length > 6 ? Digits(d, 6, d[5]) : "";
                        if (c == null || digits.Length == 0) break;
                        CallEvent('S', e, Other(c, e), new[] { (byte)digits.Length }.Concat(digits.Select(x => (byte)(x - '0'))).ToArray());
                        break;
                    }
            }
        }

        // Cancel of a transfer: the consultation is dropped and the held call taken back.
        void Cancel(Extension e)
        {
            var held = calls.FirstOrDefault(x => x.Held && (x.A == e || x.B == e));
            var consult = calls.FirstOrDefault(x => !x.Held && (x.A == e || x.B == e));
            if (consult != null) { calls.Remove(consult); CallEvent('N', e, Other(consult, e)); }
            if (held != null) { held.Held = false; CallEvent('R', e, Other(held, e)); }
        }

        void ForwardReport(Extension e)
        {
            var f = new List<byte> { 0, (byte)'F', (byte)(e.Forward.Length > 0 ? 0x11 : 0x10) };
            f.AddRange(Dev(e.Forward));
            Report('Q', e.Number, f.ToArray());
        }

        void MakeCall(Extension from, string dest)
        {
            if (from == null) return;
            CallEvent('I', from, null);
            var to = Find(dest);
            // A call to the group number 500 goes out on a trunk here, like any unknown number. On
            // a real PBX a station group rings its member extensions instead.
            if (to == null || to.Type == Trunk || to.Type == Group)
            {
                // Anything that is no extension goes out on the first free trunk.
                var trunk = Extensions.FirstOrDefault(x => x.Type == Trunk && CallOf(x) == null);
                if (trunk == null) return;
                // The trunk call is marked connected at once and only a 'W' event follows. There
                // is no ringing or answer from a far end, as a real outside call would have.
                calls.Add(new Call { A = from, B = trunk, Connected = true });
                CallEvent('W', from, trunk);
                return;
            }
            // A forward set through the 'S' request is stored and reported but not followed here.
            // The call rings at the dialled extension, or is refused with 'Y' when that extension
            // has do-not-disturb on or already has a call. A PBX with an active forward sends the
            // call on to the forward destination instead.
            if (to.Dnd || CallOf(to) != null)
            {
                CallEvent('Y', from, to, Numbers(17, to.Number, to.Name, from.Number, from.Name));
                return;
            }
            calls.Add(new Call { A = from, B = to });
            CallEvent('D', from, to, Numbers(16, to.Number, to.Name, from.Number, from.Name));
        }

        // ---------------------------------------------------------------------------------------------------------
        // Programming port: requests 72 70 cmd cmd chapter page [field:2] 0 0 [len:2] FF*6 data; replies the same
        // with 70 72 and one byte after the data.
        // ---------------------------------------------------------------------------------------------------------

        void ServeProgram(Stream s)
        {
            var head = new byte[18];
            while (ReadFully(s, head, 18))
            {
                var data = new byte[head[10] * 256 + head[11]];
                if (!ReadFully(s, data, data.Length)) break;
                lock (sync)
                {
                    if (head[2] == 1) Reply(s, 0xFF, 0xFF, 0, new byte[] { 0, 1 });
                    else if (head[2] == 2) { Reply(s, 0, 0, 0, new byte[0]); return; }
                    else if (head[2] == 0xD0 && head[4] == 0x24 && head[5] == 1)
                    {
                        // Port information: 10-byte records, id at 0-1 and the number as hex digits at 4-5; the first
                        // record describes the page.
                        var page = new List<byte>(new byte[10]);
                        foreach (var e in Extensions.Where(x => x.Type == Ext || x.Type == Analog))
                        {
                            var r = new byte[10];
                            r[0] = (byte)(e.Id >> 8); r[1] = (byte)e.Id;
                            int hex = Convert.ToInt32(e.Number, 16);
                            r[4] = (byte)(hex >> 8); r[5] = (byte)hex;
                            page.AddRange(r);
                        }
                        Reply(s, 0x24, 1, 10, page.ToArray());
                    }
                    else if (head[2] == 0xF0 && head[4] == 0x24 && head[5] == 2 && data.Length >= 14)
                    {
                        ushort id = (ushort)(data[0] * 256 + data[1]);
                        var e = Extensions.FirstOrDefault(x => x.Id == id);
                        if (e != null) e.Name = Encoding.ASCII.GetString(data, 2, 12).TrimEnd('\0');
                        Reply(s, 0x24, 2, 22, new byte[0]);
                    }
                }
            }
        }

        static void Reply(Stream s, byte chapter, byte page, byte field, byte[] data)
        {
            int len = data.Length + 1;
            var b = new List<byte> { 0x70, 0x72, 0, 0, chapter, page, 0, field, 0, 0, (byte)(len >> 8), (byte)len, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF };
            b.AddRange(data);
            b.Add(0);
            s.Write(b.ToArray(), 0, b.Count);
        }
    }
}
