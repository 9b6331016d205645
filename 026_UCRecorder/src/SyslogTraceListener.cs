/*
 * Trace listener whose one-argument WriteLine prefixes the local time and forwards to the
 * categorised overload; Write and that overload do nothing.
 */
using System;
using System.Diagnostics;

namespace UCRecorder {
    public class SyslogTraceListener : TraceListener {

        public override void WriteLine(string message) {
            this.WriteLine(DateTime.Now + ": " + message, string.Empty);
        }

        public override void Write(string message) {
        }

        public override void WriteLine(string message, string category) {
        }
    }
}
