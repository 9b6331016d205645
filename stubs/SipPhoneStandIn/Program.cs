// Stand-in for uaCSTA SIP handsets (see SipPhone.cs). Start: SipPhoneStandIn.exe driverPort [password] [201=Alice ...];
// without extensions two phones, 201 Alice and 202 Bob, register with the driver on 127.0.0.1:driverPort.
using System;
using System.Linq;
using System.Threading;

namespace SipPhoneStandIn
{
    public static class Program
    {
        static void Main(string[] args)
        {
            int port = int.Parse(args[0]);
            string password = args.Length > 1 ? args[1] : "";
            var exts = args.Skip(2).ToArray();
            var set = new PhoneSet(port, password, exts.Length > 0 ? exts : new[] { "201=Alice", "202=Bob" });
            set.Start();
            foreach (var p in set.Phones)
            {
                p.RegisterDone.WaitOne(10000);
                Console.WriteLine($"phone {p.Extension} on 127.0.0.1:{p.Port}: " + (p.Registered ? "registered" : p.Refused ? "refused" : "no answer"));
            }
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
