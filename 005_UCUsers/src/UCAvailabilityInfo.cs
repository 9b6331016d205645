/*
 * Holds a current and a next availability state, each with a message and a time window, and
 * converts them to and from a UC "Values" packet through UCPacket. Null strings and
 * DateTime.MinValue mark unset fields. The getter writes unset fields differently from set ones,
 * and Equals ignores unset fields in its argument, so a partly filled instance can serve as a
 * match pattern.
 */
using System;

namespace UCUsers
{
    class UCAvailabilityInfo
    {
        internal string Message { get; set; }
        internal string NextMessage { get; set; }
        internal DateTime From { get; set; }
        internal DateTime Until { get; set; }
        internal DateTime NextFrom { get; set; }
        internal DateTime NextUntil { get; set; }
        internal string State { get; set; }
        internal string NextState { get; set; }

        /// <summary>
        /// All strings start null and all dates start at DateTime.MinValue, which UCPacket and
        /// Equals read as unset.
        /// </summary>
        internal UCAvailabilityInfo()
        {
            Message = NextMessage = State = NextState = default(string);
            Until = From = NextUntil = NextFrom = default(DateTime);
        }

        /// <summary>
        /// Dates are shown through ToLocalTime, so an unset date prints as a converted MinValue.
        /// </summary>
        internal string GetDebugString()
        {
            return string.Format("State = '{0}', Message = '{1}', From = '{2}', Until = '{3}', NextState = '{4}', NextMessage = '{5}', NextFrom = '{6}', NextUntil = '{7}'",
                State, Message, From.ToLocalTime(), Until.ToLocalTime(), NextState, NextMessage, NextFrom.ToLocalTime(), NextUntil.ToLocalTime());
        }


        internal UCClient.dbPacket UCPacket
        {
            get
            {
                var packet = new UCClient.dbPacket("Values");
                // Null strings are written with null as the second set_Value argument and set
                // strings with true. Unset dates are written as an empty string rather than as
                // MinValue.
                if (State == null) packet.set_Value("Availability", null, State); else packet.set_Value("Availability", true, State);
                if (Message == null) packet.set_Value("AbsenceText", null, Message); else packet.set_Value("AbsenceText", true, Message);
                if (From.Equals(DateTime.MinValue)) packet.set_Value("AvailabilityStart", true, string.Empty); else packet.set_Value("AvailabilityStart", true, From);
                if (Until.Equals(DateTime.MinValue)) packet.set_Value("AvailabilityUntil", true, string.Empty); else packet.set_Value("AvailabilityUntil", true, Until);
                if (NextState == null) packet.set_Value("NextAvailability", null, NextState); else packet.set_Value("NextAvailability", true, NextState);
                if (NextMessage == null) packet.set_Value("NextAbsenceText", null, NextMessage); else packet.set_Value("NextAbsenceText", true, NextMessage);
                if (NextFrom.Equals(DateTime.MinValue)) packet.set_Value("NextAvailabilityStart", true, string.Empty); else packet.set_Value("NextAvailabilityStart", true, NextFrom);
                if (NextUntil.Equals(DateTime.MinValue)) packet.set_Value("NextAvailabilityUntil", true, string.Empty); else packet.set_Value("NextAvailabilityUntil", true, NextUntil);
                return packet;
            }
            set
            {
                // Strings are read with "" as the second argument. Each date is assigned only when
                // its text is non-empty; otherwise the previous value stays, which is MinValue for
                // a new instance. Convert.ToDateTime parses using the current culture.
                State = value.get_Value("Availability", "").ToString();
                Message = value.get_Value("AbsenceText", "").ToString();

                string temp = value.get_Value("AvailabilityStart", null).ToString();
                if (!string.IsNullOrEmpty(temp)) From = Convert.ToDateTime(temp);

                temp = value.get_Value("AvailabilityUntil", null).ToString();
                if (!string.IsNullOrEmpty(temp)) Until = Convert.ToDateTime(temp);

                NextState = value.get_Value("NextAvailability", "").ToString();
                NextMessage = value.get_Value("NextAbsenceText", "").ToString();

                temp = value.get_Value("NextAvailabilityStart", null).ToString();
                if (!string.IsNullOrEmpty(temp)) NextFrom = Convert.ToDateTime(temp);

                temp = value.get_Value("NextAvailabilityUntil", null).ToString();
                if (!string.IsNullOrEmpty(temp)) NextUntil = Convert.ToDateTime(temp);
            }
        }

        /// <summary>
        /// Returns true when every field that is set in compare matches this instance, skipping
        /// null strings and MinValue dates in compare. For example, a compare holding only State
        /// "Away" matches an instance whose State is "away", whatever its message or dates.
        /// default(DateTime) equals MinValue, so the two spellings below test the same thing.
        /// </summary>
        public bool Equals(UCAvailabilityInfo compare)
        {

            if (compare == null) return false;

            if (compare.State != null && !string.Equals(State, compare.State, StringComparison.OrdinalIgnoreCase)) return false;
            if (compare.Message != null && !string.Equals(Message, compare.Message, StringComparison.OrdinalIgnoreCase)) return false;
            if (compare.From != DateTime.MinValue && !From.Equals(compare.From)) return false;
            if (compare.Until != DateTime.MinValue && !Until.Equals(compare.Until)) return false;

            if (compare.NextState != null && !string.Equals(NextState, compare.NextState, StringComparison.OrdinalIgnoreCase)) return false;
            if (compare.NextMessage != null && !string.Equals(NextMessage, compare.NextMessage, StringComparison.OrdinalIgnoreCase)) return false;
            if (compare.NextFrom != default(DateTime) && !NextFrom.Equals(compare.NextFrom)) return false;
            if (compare.NextUntil != default(DateTime) && !NextUntil.Equals(compare.NextUntil)) return false;

            return true;
        }
    }
}
