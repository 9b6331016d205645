// Stand-in for an Asterisk PBX's Manager Interface (see AmiServer.cs). Start: AmiStandIn.exe [port] [user] [secret]
// [peer=Name ...]; defaults 5038, admin, amp111 and the peers 201-204 with a trunk "provider".
using System;
using System.Collections.Generic;
using System.Threading;

namespace AmiStandIn
{
    public static class Program
    {
        static void Main(string[] args)
        {
            // Port, user, secret and peers come from the command line here, while Asterisk itself
            // reads them from manager.conf and its channel configuration files.
            int port = args.Length > 0 ? int.Parse(args[0]) : 5038;
            string user = args.Length > 1 ? args[1] : "admin", secret = args.Length > 2 ? args[2] : "amp111";
            var peers = new List<Peer>();
            for (int i = 3; i < args.Length; i++)
            {
                var kv = args[i].Split(new[] { '=' }, 2);
                peers.Add(new Peer { Name = kv[0], FullName = kv.Length > 1 ? kv[1] : kv[0] });
            }
            if (peers.Count == 0) peers = DefaultPeers();
            var server = new AmiServer(port, user, secret, peers);
            server.Start();
            Console.WriteLine("AMI stand-in listening on 127.0.0.1:" + server.Port);
            Thread.Sleep(Timeout.Infinite);
        }

        public static List<Peer> DefaultPeers() => new List<Peer> {
            new Peer { Name = "201", FullName = "Alice" }, new Peer { Name = "202", FullName = "Bob" },
            new Peer { Name = "203", FullName = "Carol" }, new Peer { Name = "204", FullName = "Dave" },
            new Peer { Name = "provider", FullName = "provider", IsTrunk = true } };
    }
}
