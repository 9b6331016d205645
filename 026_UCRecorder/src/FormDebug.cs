/*
 * Shows driver log messages in a capped, scrolling list and shows the selected entry's full text
 * in the box below it. Other code gets the Log delegate or the Trace listener from this form to
 * post messages. Double-clicking the list clears it.
 */
namespace UCRecorder
{
    using System;
    using System.Windows.Forms;

    public partial class FormDebug : Form
    {
        public FormDebug()
        {
            this.InitializeComponent();

            // Log wraps OnLog, so callers can hold a delegate rather than a form reference.
            this.Log = new Delegate_log(this.OnLog);
            this.Trace = new UITraceListener();
            this.Trace.DebugForm = this;
        }

        public Delegate_log Log { get; set; }
        public UITraceListener Trace { get; set; }

        public void OnLog(string message, string category)
        {
            try
            {
                // The list keeps following new entries only when the last entry is already
                // selected; any other selection is left where it is.
                bool atend = this.ListBoxInfo.SelectedIndex == this.ListBoxInfo.Items.Count -1;
                this.ListBoxInfo.Items.Add(string.Format("{0} ({1}): {2}", category, DateTime.Now, message));
                // Keeps at most 10000 entries by dropping the oldest first.
                while (this.ListBoxInfo.Items.Count > 10000)
                {
                    this.ListBoxInfo.Items.RemoveAt(0);
                }
                if (atend) this.ListBoxInfo.SelectedIndex = this.ListBoxInfo.Items.Count - 1;
            }
            catch (Exception)
            {
                // ignore
            }
        }

        private void ListBoxInfo_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                this.TextBoxDetail.Text = this.ListBoxInfo.Text;
            }
            catch
            {
                // ignore
            }
        }

        private void ListBoxInfo_DoubleClick(object sender, EventArgs e)
        {
            this.ListBoxInfo.Items.Clear();
        }

        public delegate void Delegate_log(string message, string category);
    }
}
