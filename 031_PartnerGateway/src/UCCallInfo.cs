/*
 * Holds one UC call's numbers, start time and external flag, which are refreshed from dbPacket
 * updates and formatted for logging.
 */
using System;
using System.Linq;
using System.ServiceProcess;
using Microsoft.Win32;
using UCClient;
using System.Diagnostics;
using System.Globalization;

namespace PartnerGateway
{
    public class UCCallInfo
    {
        public string Id { get; set; }
        public string CallerTel { get; set; }
        public string CalledTel { get; set; }
        public DateTimeOffset Start { get; set; }
        public bool External { get; set; }

        public UCCallInfo()
        {

        }

        /// <summary>
        /// Each field is read with its current value as the fallback, so keys missing from the
        /// packet keep their previous values. A null packet only logs a warning.
        /// </summary>
        public void Update(dbPacket packet, string eventName)
        {
            if (null == packet)
            {
                Engine.Log(TraceEventType.Warning, (int)Engine.LogLevel.Calls, "Cannot update call from null packet");
                return;
            }
            CalledTel = packet.get_Value("Values\\CalledContact\\Tel", this.CalledTel).ToString();
            CallerTel = packet.get_Value("Values\\CallerContact\\Tel", this.CallerTel).ToString();
            // True only for "1". When the key is absent, the fallback "1" or "0" mirrors the
            // current flag.
            External = packet.get_Value("Values\\External", External ? "1" : "0").ToString().Equals("1");
            // Start round-trips through a string and is parsed as UTC when the text has no offset.
            Start = DateTimeOffset.Parse(packet.get_Value("Values\\Start", this.Start).ToString(), null, System.Globalization.DateTimeStyles.AssumeUniversal);

            Engine.Log(TraceEventType.Information, (int)Engine.LogLevel.Calls, "Updated call " + ToString());
        }

        public override string ToString()
        {
            // "o" writes Start in the ISO 8601 round-trip format, offset included.
            return $"{Id}: {(External ? "External" : "Internal")} From '{CallerTel}' To '{CalledTel}' @ {Start.ToString("o")}";
        }
    }
}
