// Stand-in for a Samsung OfficeServ PBX (see SamsungPbx.cs). Start: SamsungStandIn.exe [linkPort] [programPort];
// defaults 5002 and 5090, with extensions 201-203, an analog 209, trunks 701-702 and a group 500.
using System;
using System.Collections.Generic;
using System.Threading;

namespace SamsungStandIn
{
    public static class Program
    {
        static void Main(string[] args)
        {
            var pbx = new SamsungPbx(args.Length > 0 ? int.Parse(args[0]) : 5002, args.Length > 1 ? int.Parse(args[1]) : 5090, DefaultExtensions());
            pbx.Start();
            Console.WriteLine("Samsung stand-in: CTI link on 127.0.0.1:" + pbx.LinkPort);
            Thread.Sleep(Timeout.Infinite);
        }

        /// <summary>
        /// The device table is fixed here; a real PBX reports the stations, trunks and groups its
        /// own programming holds.
        /// </summary>
        public static List<Extension> DefaultExtensions() => new List<Extension> {
            new Extension { Number = "201", Name = "ALICE", Type = SamsungPbx.Ext }, new Extension { Number = "202", Name = "BOB", Type = SamsungPbx.Ext },
            new Extension { Number = "203", Name = "CAROL", Type = SamsungPbx.Ext }, new Extension { Number = "209", Name = "FAX", Type = SamsungPbx.Analog },
            new Extension { Number = "701", Type = SamsungPbx.Trunk }, new Extension { Number = "702", Type = SamsungPbx.Trunk },
            new Extension { Number = "500", Name = "SALES", Type = SamsungPbx.Group } };
    }
}
