/*
 * Parses one semicolon-separated event line from the recorder into typed properties. Field 0 holds
 * a "major.minor" version, fields 1 and 2 hold the start date and time, and field 4 holds a
 * millisecond offset from that start. Field 5 is an event code that chooses the event type. The
 * remaining fields hold the unit, port, direction, numbers and message text. Fields that do not
 * parse fall back to fixed defaults instead of throwing, but the line must have at least 16 fields
 * and a '.' in field 0.
 */
namespace UCRecorder
{
    using System;

    internal class HyperEvent
    {
        public HyperEvent(string eventText) : this(eventText, 0)
        {
        }

        /// <summary>
        /// unitOffset is added to the parsed unit so that units from several engines get distinct
        /// numbers; for example, unit "2" with offset 4 gives Unit 6.
        /// </summary>
        public HyperEvent(string eventText, int unitOffset)
        {
            var ev = eventText.Split(new[] { ';' });

            int major;
            // For "1.5" the text before the dot gives APIVersion 1 and the text after it gives
            // EngineVersion 5; either side falls back to 0 when it is not an integer.
            if (!int.TryParse(ev[0].Substring(0, ev[0].IndexOf('.')), out major))
                this.APIVersion = 0;
            else
                this.APIVersion = major;

            int minor;
            if (!int.TryParse(ev[0].Substring(ev[0].IndexOf('.') + 1), out minor))
                this.EngineVersion = 0;
            else
                this.EngineVersion = minor;

            DateTime start;
            // The date and time fields are joined with a space before parsing, so each field holds
            // only its own part.
            if (!DateTime.TryParse(ev[1] + " " + ev[2], out start))
                this.Started = new DateTime(2000, 01, 01, 00, 00, 00);
            else
                this.Started = start;

            this.Filename = ev[3];

            const string EventConnected = "-1";
            const string EventAlerted = "-2";
            const string EventInjected = "-3";
            const string EventDisconnected = "-4";

            // Codes "-1" to "-4" pick the event type; any other code takes the Disconnected
            // branch.
            switch (ev[5])
            {
                case EventConnected:
                    this.EventTime = start;
                    this.EventType = HyperEventType.Started;
                    break;

                case EventAlerted:
                    double timeOffset;
                    // Field 4 is a millisecond offset from the start; "1500" gives an EventTime
                    // 1.5 s after Started. If it is not numeric, the time elapsed since start is
                    // used, which puts EventTime at about the current time.
                    if (!double.TryParse(ev[4], out timeOffset))
                        timeOffset = DateTime.Now.Subtract(start).TotalMilliseconds;

                    this.EventTime = start.AddMilliseconds(timeOffset);
                    this.EventType = HyperEventType.Alerted;
                    break;

                case EventInjected:
                    if (!double.TryParse(ev[4], out timeOffset))
                        timeOffset = DateTime.Now.Subtract(start).TotalMilliseconds;

                    this.EventTime = start.AddMilliseconds(timeOffset);
                    // Code -3 is recorded as the Connected event type.
                    this.EventType = HyperEventType.Connected;
                    break;

                case EventDisconnected:
                default:
                    if (!double.TryParse(ev[4], out timeOffset))
                        timeOffset = DateTime.Now.Subtract(start).TotalMilliseconds;

                    this.EventTime = start.AddMilliseconds(timeOffset);
                    this.EventType = HyperEventType.Disconnected;
                    // Conn keeps the raw field 4 text only in this branch; the driver checks it
                    // for a leading '-'.
                    this.Conn = ev[4];
                    break;
            }

            this.DeviceSignature = ev[6];

            int unit;
            // An unparsable unit or port becomes -1; the offset is added only to a parsed unit.
            if (!int.TryParse(ev[7], out unit))
                this.Unit = -1;
            else
                this.Unit = unitOffset + unit;

            int port;
            if (!int.TryParse(ev[8], out port))
                this.Port = -1;
            else
                this.Port = port;

            int direction;
            if (!int.TryParse(ev[9], out direction))
                this.Direction = ConnectionDirection.Inbound;
            else
                this.Direction = direction == 0 ? ConnectionDirection.Inbound : ConnectionDirection.Outbound;

            this.CLI = ev[10];
            this.DDI = ev[11];

            this.MsgA = ev[12];
            this.MsgB = ev[13];
            this.MsgC = ev[14];

            this.Info = ev[15];
        }

        public int APIVersion { get; private set; }

        public int EngineVersion { get; private set; }

        public DateTime Started { get; private set; }

        public string Filename { get; private set; }

        public DateTime EventTime { get; private set; }

        public HyperEventType EventType { get; private set; }

        public string DeviceSignature { get; private set; }

        public int Unit { get; private set; }

        public int Port { get; private set; }

        public ConnectionDirection Direction { get; private set; }

        public string CLI { get; private set; }

        public string DDI { get; private set; }

        public string MsgA { get; private set; }

        public string MsgB { get; private set; }

        public string MsgC { get; private set; }

        public string Info { get; private set; }

        public string Conn { get; private set; }
    }
}
