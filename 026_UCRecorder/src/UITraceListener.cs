/*
 * Forwards each trace line to the debug window by queuing form.Log on its UI thread, and drops
 * lines while there is no usable window.
 */
namespace UCRecorder
{
    using System.Diagnostics;

    /// <summary>
    /// Shows the trace in the debug window's list.
    /// </summary>
    public class UITraceListener : TraceListener
    {
        public FormDebug DebugForm { get; set; }

        public override void Write(string message)
        {
            this.WriteLine(message, string.Empty);
        }

        public override void WriteLine(string message)
        {
            this.WriteLine(message, string.Empty);
        }

        public override void WriteLine(string message, string category)
        {
            FormDebug form = this.DebugForm;
            // BeginInvoke needs a live handle, so lines are dropped while no form is set, after it
            // is disposed, or before its handle exists.
            if (form == null || form.IsDisposed || !form.IsHandleCreated) return;
            try
            {
                // The call is queued and returns at once, so tracing threads never wait for the
                // UI.
                form.BeginInvoke(form.Log, message, category);
            }
            catch (System.InvalidOperationException)
            {
            }
        }
    }
}
