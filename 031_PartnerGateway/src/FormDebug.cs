/*
 * Builds a window split into a log list above and a list of call and connection events below. On
 * load it restores its size, splitter position, column widths and level filter from Settings, then
 * starts the engine. On closing it saves those values back and stops the engine. Log filters lines
 * by event type, the event methods post rows to the UI thread, and Add caps each list at MaxItems
 * while following the newest row only when the user has not selected elsewhere.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using PartnerGateway.Properties;
using UCClient;

namespace PartnerGateway
{
    /// <summary>
    /// The debug window: runs the engine while it is open and shows its log and the UC calls and connections.
    /// </summary>
    internal class FormDebug : Form
    {
        /// <summary>
        /// The row cap for each list; beyond it, the oldest rows are removed first.
        /// </summary>
        private const int MaxItems = 5000;
        private readonly SplitContainer split = new SplitContainer();
        private readonly ListView logList = new ListView();
        private readonly ListView eventList = new ListView();
        /// <summary>
        /// Event type names allowed in the log, filled from DebugLevels on load; an empty array
        /// shows every type.
        /// </summary>
        private string[] levels = new string[0];

        public FormDebug()
        {
            Size = new Size(900, 600);
            split.Dock = DockStyle.Fill;
            split.Orientation = Orientation.Horizontal;
            foreach (ListView list in new[] { logList, eventList })
            {
                list.Dock = DockStyle.Fill;
                list.View = View.Details;
                list.FullRowSelect = true;
                list.HideSelection = false;
            }
            logList.Columns.Add("Time", 140);
            logList.Columns.Add("Level", 80);
            logList.Columns.Add("Source", 60);
            logList.Columns.Add("Message", 600);
            eventList.Columns.Add("Time", 140);
            eventList.Columns.Add("Event", 70);
            eventList.Columns.Add("Entity", 90);
            eventList.Columns.Add("Id", 200);
            eventList.Columns.Add("Device", 120);
            eventList.Columns.Add("State", 90);
            eventList.Columns.Add("Caller", 100);
            eventList.Columns.Add("Called", 100);
            // Double-clicking a list clears it.
            logList.DoubleClick += (s, e) => logList.Items.Clear();
            eventList.DoubleClick += (s, e) => eventList.Items.Clear();
            split.Panel1.Controls.Add(logList);
            split.Panel2.Controls.Add(eventList);
            Controls.Add(split);
            Load += FormDebug_Load;
            FormClosing += FormDebug_FormClosing;
        }

        private void FormDebug_Load(object sender, EventArgs e)
        {
            Settings settings = Settings.Default;
            // An empty saved rectangle means nothing was saved, so the 900x600 size from the
            // constructor stays.
            if (!settings.DebugRect.IsEmpty) Bounds = settings.DebugRect;
            WindowState = settings.DebugState;
            if (settings.DebugPane > 0) split.SplitterDistance = settings.DebugPane;
            var widths = (settings.DebugWidths ?? "").Split(',');
            // Widths are stored as one comma list covering the 4 log columns and then the 8 event
            // columns, in this concatenated order; for example, "140,80" sets only Time and Level
            // of the log list.
            var columns = logList.Columns.Cast<ColumnHeader>().Concat(eventList.Columns.Cast<ColumnHeader>()).ToList();
            for (int i = 0; i < widths.Length && i < columns.Count; i++)
            {
                // An entry that is unreadable or not positive keeps the current width.
                if (int.TryParse(widths[i], out int width) && width > 0) columns[i].Width = width;
            }
            // For example, " Error, Warning," gives Error and Warning; Log later matches them
            // regardless of case.
            levels = (settings.DebugLevels ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Select(l => l.Trim()).ToArray();
            Engine.Start(this);
        }

        private void FormDebug_FormClosing(object sender, FormClosingEventArgs e)
        {
            Settings settings = Settings.Default;
            // A minimized window is saved as Normal so it does not reopen minimized; when the
            // window is not Normal, RestoreBounds holds its normal size.
            settings.DebugState = WindowState == FormWindowState.Minimized ? FormWindowState.Normal : WindowState;
            settings.DebugRect = WindowState == FormWindowState.Normal ? Bounds : RestoreBounds;
            settings.DebugPane = split.SplitterDistance;
            settings.DebugWidths = string.Join(",", logList.Columns.Cast<ColumnHeader>().Concat(eventList.Columns.Cast<ColumnHeader>()).Select(c => c.Width));
            settings.Save();
            if (Engine.IsRunning) Engine.Stop();
        }

        /// <summary>
        /// Adds a log line; DebugLevels, when set, names the event types shown.
        /// </summary>
        public void Log(TraceEventType eventType, int source, string message)
        {
            // Unlike the event methods, Log calls Add directly without Post, so it must run on the
            // UI thread.
            if (levels.Length > 0 && !levels.Contains(eventType.ToString(), StringComparer.OrdinalIgnoreCase)) return;
            Add(logList, new ListViewItem(new[] { DateTime.Now.ToString("HH:mm:ss.fff"), eventType.ToString(), source.ToString(), message }));
        }

        public void ConnectionEvent(string eventName, dbPacket packet)
        {
            // The row shows the connection's packet id together with its device, state and caller
            // and called numbers, read from Values.
            Post(() => Add(eventList, new ListViewItem(new[] { DateTime.Now.ToString("HH:mm:ss.fff"), eventName, "CONNECTION", packet.Id,
                packet.get_Value("Values\\DeviceId", "").ToString(), packet.get_Value("Values\\State", "").ToString(),
                packet.get_Value("Values\\CallerTel", "").ToString(), packet.get_Value("Values\\CalledTel", "").ToString() })));
        }

        public void CallEvent(string eventName, UCCallInfo callInfo)
        {
            // A null call info adds no row.
            if (callInfo == null) return;
            Post(() => Add(eventList, new ListViewItem(new[] { DateTime.Now.ToString("HH:mm:ss.fff"), eventName, "CALL", callInfo.Id, "", "",
                callInfo.CallerTel, callInfo.CalledTel })));
        }

        private void Post(System.Action action)
        {
            // Queues the action to the UI thread without waiting when called from another thread;
            // on the UI thread it runs at once.
            if (InvokeRequired) BeginInvoke(action); else action();
        }

        private static void Add(ListView list, ListViewItem item)
        {
            // Follows the newest row only when the list is empty or exactly its last row is
            // selected, for example row 9 of 10. The new row is then selected and scrolled into
            // view; otherwise the user's place is kept.
            bool atEnd = list.Items.Count == 0 || (list.SelectedIndices.Count == 1 && list.SelectedIndices[0] == list.Items.Count - 1);
            list.Items.Add(item);
            while (list.Items.Count > MaxItems) list.Items.RemoveAt(0);
            if (atEnd)
            {
                list.SelectedIndices.Clear();
                item.Selected = true;
                item.EnsureVisible();
            }
        }
    }
}
