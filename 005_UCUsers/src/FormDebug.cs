/*
 * Acts as both the settings panel and the live monitor for the engine. Its properties expose the
 * text boxes and check boxes, and Engine.Start receives the form itself. Callbacks arrive from the
 * UC client, directory sync and availability code, possibly on other threads. Each callback
 * re-runs itself on the UI thread and mirrors the change into a list view whose rows are keyed by
 * an id or email. A levelled debug log, text search, and per-list column sorting through lvwSorter
 * round it out. Nearly every handler catches its own exceptions and writes them to log4net and the
 * log list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Media;
using System.Windows.Forms;
using Microsoft.Exchange.WebServices.Data;
using UCClient;

namespace UCUsers
{
    public partial class FormDebug : Form
    {
        #region Fields

        /// <summary>
        /// One sorter per list view, so the column and direction picked on one list don't leak into
        /// another. FormDebug_Load attaches each sorter to its list, and listView_ColumnClick casts
        /// ListViewItemSorter back to lvwSorter to change it.
        /// </summary>
        private readonly FormDebug.lvwSorter scheduledSorter = new FormDebug.lvwSorter();
        private readonly FormDebug.lvwSorter alertSorter     = new FormDebug.lvwSorter();
        private readonly FormDebug.lvwSorter apptSorter      = new FormDebug.lvwSorter();
        private readonly FormDebug.lvwSorter userSorter      = new FormDebug.lvwSorter();
        private readonly FormDebug.lvwSorter ucSorter        = new FormDebug.lvwSorter();
        private readonly FormDebug.lvwSorter adSorter        = new FormDebug.lvwSorter();
        /// <summary>
        /// A single static log4net logger shared by every instance. Handler failures go to it at
        /// Fatal level, independent of the on-screen level filter in AddLogRow.
        /// </summary>
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(FormDebug));

        #endregion

        #region Constructors

        /// <summary>
        /// Only builds the controls. Saved settings are copied in by FormDebug_Load, and nothing
        /// talks to the engine until the Start button is pressed.
        /// </summary>
        public FormDebug()
        {
            this.InitializeComponent();
        }

        #endregion

        #region Properties

        /// <summary>
        /// The combo's index doubles as the minimum level, 0 for "0 - Debug" up to 4 for "4 -
        /// Unhandled exceptions". It returns -1 while nothing is selected, and then AddLogRow's
        /// "&lt; LogLevel" test filters nothing out.
        /// </summary>
        public int LogLevel
        {
            get { return this.comboBoxDebugLevel.SelectedIndex; }
        }

        /// <summary>
        /// True when the "Manual config" radio button is chosen. The radio handler and the Stop
        /// branch of buttonStart_Click use that state to decide whether the EWS and AD fields are
        /// editable.
        /// </summary>
        public bool IsManuallyConfigured
        {
            get { return this.radioButtonManualConfig.Checked; }
        }

        public string UCServer
        {
            get
            {
                // A blank server box is not passed on as an empty string. The address comes from
                // Engine.GetUCServerAddress instead, so callers always get either the typed text
                // or the engine's value.
                if (string.IsNullOrEmpty(this.textBoxUCServer.Text))
                {
                    return Engine.GetUCServerAddress();
                }
                return this.textBoxUCServer.Text;
            }
        }
        /// <summary>
        /// Each setter in this group marshals through Invoke unconditionally, so it can be called
        /// from any thread. The calling thread waits until the UI thread has applied the value.
        /// Invoke throws if the form's window handle doesn't exist yet, so these setters only work
        /// after the form is created.
        /// </summary>
        public string EwsLocation
        {
            get { return this.textBoxEws.Text; }
            set { this.Invoke(new Action(() => { this.textBoxEws.Text = value; })); }
        }

        public string EwsUser
        {
            get { return this.textBoxEwsUsername.Text; }
            set { this.Invoke(new Action(() => { this.textBoxEwsUsername.Text = value; })); }
        }

        public string EwsPassword
        {
            get { return this.textBoxEwsPassword.Text; }
            set { this.Invoke(new Action(() => { this.textBoxEwsPassword.Text = value; })); }
        }

        public bool EwsEnabled
        {
            get { return this.checkBoxEnableAvailability.Checked; }
            set { this.Invoke(new Action(() => { this.checkBoxEnableAvailability.Checked = value; })); }
        }

        public bool ADEnabled
        {
            get { return this.checkBoxEnableADSync.Checked; }
            set { this.Invoke(new Action(() => { this.checkBoxEnableADSync.Checked = value; })); }
        }
        public bool ADAzure
        {
            get { return this.checkBoxADAzure.Checked; }
            set { this.Invoke(new Action(() => { this.checkBoxADAzure.Checked = value; })); }
        }

        public string ADContainer
        {
            get { return this.textBoxADContainer.Text; }
            set { this.Invoke(new Action(() => { this.textBoxADContainer.Text = value; })); }
        }
        public string ADGroup
        {
            get { return this.textBoxADGroup.Text; }
            set { this.Invoke(new Action(() => { this.textBoxADGroup.Text = value; })); }
        }
        public string ADDomain
        {
            get { return this.textBoxADDomain.Text; }
            set { this.Invoke(new Action(() => { this.textBoxADDomain.Text = value; })); }
        }

        public string ADUser
        {
            get { return this.textBoxADUser.Text; }
            set { this.Invoke(new Action(() => { this.textBoxADUser.Text = value; })); }
        }

        public string ADPassword
        {
            get { return this.textBoxADPass.Text; }
            set { this.Invoke(new Action(() => { this.textBoxADPass.Text = value; })); }
        }
        public string ADPhotoPath
        {
            get { return this.textBoxADPhotoPath.Text; }
            set { this.Invoke(new Action(() => { this.textBoxADPhotoPath.Text = value; })); }
        }

        /// <summary>
        /// Stored inverted relative to the "UC users can be deleted" check box. Checked means
        /// ADNoUCDelete is false, and setting ADNoUCDelete = true unticks the box.
        /// </summary>
        public bool ADNoUCDelete
        {
            get { return !this.checkBoxADUCDelete.Checked; }
            set { this.Invoke(new Action(() => { this.checkBoxADUCDelete.Checked = !value; })); }
        }

        public bool ADSetTelFromUC
        {
            get { return this.checkBoxSetADTel.Checked; }
            set { this.Invoke(new Action(() => { this.checkBoxSetADTel.Checked = value; })); }
        }

        public bool SyncPhotos
        {
            get { return this.checkBoxPhotos.Checked; }
            set { this.Invoke(new Action(() => { this.checkBoxPhotos.Checked = value; })); }
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Shows the UC connection state with the local time it arrived, as "State:
        /// &lt;newState&gt; (&lt;time&gt;)". Like the other handlers below, it first checks
        /// InvokeRequired and re-invokes itself on the UI thread. A failure to marshal is only
        /// written to log4net, because AddLogRow could hit the same problem.
        /// </summary>
        internal void uc_StateChange(string newState)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    // Invoke is synchronous. The UC thread is blocked until this method has run
                    // again on the UI thread, where InvokeRequired is false and the else branch
                    // updates the label.
                    this.Invoke(new Action<string>(this.uc_StateChange), new object[] { newState });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.uc_StateChange for " + newState, ex);
                }
            }
            else
            {
                try
                {
                    this.labelUCState.Text = string.Format("State: {0} ({1})", newState, DateTime.Now);
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception during FormDebug.uc_StateChange", ex);
                    this.AddLogRow("Exception showing new uc state: " + ex.ToString(), false, 4);
                }
            }
        }
        /// <summary>
        /// Adds a packet's XML to the "UC Event Queue" tab. The row's text is the full OuterXml
        /// string, and uc_Dequeue later uses that string to find the row again.
        /// </summary>
        internal void uc_Enqueue(dbPacket packet, bool sent = false)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<dbPacket, bool>(this.uc_Enqueue), new object[] { packet, sent });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.uc_Enqueue for " + packet.OuterXml, ex);
                }
            }
            else
            {
                try
                {
                    var item = this.listViewQueueUCEvents.Items.Add(packet.OuterXml);
                    // Sent packets are marked by swapping the row's foreground and background
                    // colours, so they show inverted while queued ones keep the normal look.
                    if (sent)
                    {
                        var temp = item.BackColor;
                        item.BackColor = item.ForeColor;
                        item.ForeColor = temp;
                    }
                    // TabPages is indexed by the page's Name, "tabUCEvents" as set in the
                    // designer. The caption is rebuilt with the current row count, e.g. three
                    // queued packets give "UC Event Queue (3)".
                    this.tabControl1.TabPages["tabUCEvents"].Text = "UC Event Queue (" + this.listViewQueueUCEvents.Items.Count + ")";
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception during FormDebug.uc_Enqueue", ex);
                    this.AddLogRow("Exception adding uc event to queue list: " + ex.ToString(), false, 4);
                }
            }
        }

        /// <summary>
        /// Removes one queued packet row, or clears the whole list when packet is null. Rows are
        /// matched by comparing their text with the packet's OuterXml.
        /// </summary>
        internal void uc_Dequeue(dbPacket packet)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<dbPacket>(this.uc_Dequeue), new object[] { packet });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.uc_Dequeue for: " + packet.OuterXml, ex);
                }
            }
            else
            {
                try
                {
                    // A null packet means clear everything. The caption is reset to "(0)"
                    // directly, without counting.
                    if (packet == null)
                    {
                        this.listViewQueueUCEvents.Items.Clear();
                        this.tabControl1.TabPages["tabUCEvents"].Text = "UC Event Queue (0)";
                        return;
                    }

                    foreach (ListViewItem item in this.listViewQueueUCEvents.Items)
                    {
                        try
                        {
                            // Only the first row whose XML text matches exactly is removed. If two
                            // identical packets are queued, one call removes one of them.
                            if (item.Text == packet.OuterXml)
                            {
                                this.listViewQueueUCEvents.Items.Remove(item);
                                this.tabControl1.TabPages["tabUCEvents"].Text = "UC Event Queue (" + this.listViewQueueUCEvents.Items.Count + ")";
                                // Leaving the foreach right after the removal is required.
                                // Continuing to enumerate the collection after modifying it would
                                // throw.
                                break;
                            }
                        }
                        catch (Exception ex)
                        {
                            log.Fatal("Exception iterating in FormDebug.uc_Dequeue", ex);
                            this.AddLogRow("Exception checking if uc event is the one to be removed from queue list: " + ex.ToString(), false, 4);
                        }
                    }
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception during FormDebug.uc_Dequeue", ex);
                    this.AddLogRow("Exception removing uc event from queue list: " + ex.ToString(), false, 4);
                }
            }
        }

        /// <summary>
        /// Refreshes a row in the UC users list, but only when a row with the packet's Id already
        /// exists. Packets for unknown Ids are ignored, which is where this differs from
        /// uc_AddUser.
        /// </summary>
        internal void uc_ModifyUser(dbPacket user)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<dbPacket>(this.uc_ModifyUser), new object[] { user });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.uc_ModifyUser", ex);
                }
            }
            else
            {
                try
                {
                    ListViewItem item = null;
                    // Rows in listViewUC are keyed by the packet's "Id" value turned into a
                    // string. uc_AddUser sets the same key, and uc_RemoveUser uses it too.
                    if (this.listViewUC.Items.ContainsKey(user.get_Value("Id", "").ToString()))
                    {
                        item = this.listViewUC.Items[user.get_Value("Id", "").ToString()];
                    }
                    if (item != null)
                    {
                        item.Text = user.get_Value("Name", "").ToString();
                        var stringArray = new[] { "ShortName",
                                                "Email",
                                                "Department", 
                                                "DeskDevice", 
                                                "DDI",
                                                "SecondDevice", 
                                                "SoftDevice", 
                                                "Home", 
                                                "MobileDevice", 
                                                "Mobile", 
                                                "Calendar", 
                                                "ADSync", 
                                                "ClassType", 
                                                "ADKey", 
                                                "Id", 
                                                "Photo" };
                        // Each field name serves both as the subitem's key and as the packet field
                        // read into it. ensureSubitem appends any missing subitem, so a subitem's
                        // column position follows the order in which it is first created.
                        for (int i = 0; i < stringArray.Length; i++)
                        {
                            this.ensureSubitem(item, stringArray[i]);
                            item.SubItems[stringArray[i]].Text = user.get_Value(stringArray[i], "").ToString();
                        }
                    }
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception during FormDebug.uc_ModifyUser", ex);
                }
            }
        }

        /// <summary>
        /// Drops the user from two lists. The UC users row goes by its Id, and the subscription row
        /// goes by its Email, because listViewUsers rows are keyed by email address.
        /// </summary>
        internal void uc_RemoveUser(dbPacket user)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<dbPacket>(this.uc_RemoveUser), new object[] { user });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.uc_RemoveUser", ex);
                }
            }
            else
            {
                try
                {
                    if (this.listViewUC.Items.ContainsKey(user.get_Value("Id", "").ToString()))
                    {
                        this.listViewUC.Items.RemoveByKey(user.get_Value("Id", "").ToString());
                    }

                    if (this.listViewUsers.Items.ContainsKey(user.get_Value("Email", "").ToString()))
                    {
                        this.listViewUsers.Items.RemoveByKey(user.get_Value("Email", "").ToString());
                        // The Subscriptions caption is recounted only when a subscription row was
                        // actually removed.
                        this.tabSubscriptions.Text = string.Format("Subscriptions ({0})", this.listViewUsers.Items.Count);
                    }
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception during FormDebug.uc_RemoveUser", ex);
                }
            }
        }

        /// <summary>
        /// Insert-or-update for the UC users list. A new row takes the packet's Name as its text
        /// and its Id as its key. An existing row keeps its current text, and only its subitems are
        /// rewritten.
        /// </summary>
        internal void uc_AddUser(dbPacket user)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<dbPacket>(this.uc_AddUser), new object[] { user });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.uc_AddUser", ex);
                }
            }
            else
            {
                try
                {
                    ListViewItem item = null;
                    // Looking the row up by key first means a repeated add for the same Id updates
                    // that row instead of adding a second one.
                    if (this.listViewUC.Items.ContainsKey(user.get_Value("Id", "").ToString()))
                    {
                        item = this.listViewUC.Items[user.get_Value("Id", "").ToString()];
                    }
                    else
                    {
                        item = new ListViewItem();
                        item.Text = user.get_Value("Name", "").ToString();
                        item.Name = user.get_Value("Id", "").ToString();
                        this.listViewUC.Items.Add(item);
                    }
                    var stringArray = new[] { "ShortName", 
                                            "Email", 
                                            "Department", 
                                            "DeskDevice", 
                                            "DDI", 
                                            "SecondDevice", 
                                            "SoftDevice", 
                                            "Home", 
                                            "MobileDevice", 
                                            "Mobile", 
                                            "Calendar", 
                                            "ADSync", 
                                            "ClassType", 
                                            "ADKey", 
                                            "Id", 
                                            "Photo" };
                    for (int i = 0; i < stringArray.Length; i++)
                    {
                        this.ensureSubitem(item, stringArray[i]);
                        item.SubItems[stringArray[i]].Text = user.get_Value(stringArray[i], "").ToString();
                    }
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception during FormDebug.uc_AddUser", ex);
                }
            }
        }

        internal void usersync_GotUsers(object sender, GotUsersEventArgs e)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<object, GotUsersEventArgs>(this.usersync_GotUsers), new object[] { sender, e });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.usersync_GotUsers", ex);
                }
            }
            else
            {
                try
                {
                    // An empty result leaves the current AD list untouched. A non-empty result
                    // clears the list and rebuilds it from scratch, so rows for users no longer
                    // returned disappear.
                    if (e.Users.Length != 0)
                    {
                        this.listViewAD.Items.Clear();
                        foreach (DirectoryUser user in e.Users)
                        {
                            var item = new ListViewItem();
                            item.Text = user.DisplayName;
                            // The AD row key is the directory user's Id as a string.
                            // usersync_UserUpdate and usersync_UserDelete find rows with the same
                            // key.
                            item.Name = user.Id.ToString();

                            this.ensureSubitem(item, "sam");
                            item.SubItems["sam"].Text = user.SamAccountName;

                            this.ensureSubitem(item, "upn");
                            item.SubItems["upn"].Text = user.UserPrincipalName;

                            this.ensureSubitem(item, "email");
                            item.SubItems["email"].Text = user.EmailAddress;

                            this.ensureSubitem(item, "dept");
                            item.SubItems["dept"].Text = user.Department;

                            this.ensureSubitem(item, "tel");
                            item.SubItems["tel"].Text = user.VoiceTelephoneNumber;

                            this.ensureSubitem(item, "tel2");
                            item.SubItems["tel2"].Text = user.OtherTelephone;

                            this.ensureSubitem(item, "ip");
                            item.SubItems["ip"].Text = user.IPPhone;

                            this.ensureSubitem(item, "ip2");
                            item.SubItems["ip2"].Text = user.OtherIPPhone;

                            this.ensureSubitem(item, "mob");
                            item.SubItems["mob"].Text = user.Mobile;

                            this.ensureSubitem(item, "mob2");
                            item.SubItems["mob2"].Text = user.OtherMobile;

                            this.ensureSubitem(item, "disabled");
                            // The Disabled flag is shown as "1" or "0", not as True or False.
                            item.SubItems["disabled"].Text = user.Disabled ? "1" : "0";

                            this.ensureSubitem(item, "id");
                            item.SubItems["id"].Text = user.Id.ToString();

                            this.ensureSubitem(item, "thumbnailPhotoBytes");
                            // The column shows only the photo's size in bytes, e.g. "4096" for a
                            // 4096-byte photo, or no text when there is none. The bytes themselves
                            // go in Tag, where listViewAD_ItemMouseHover reads them to show the
                            // picture.
                            item.SubItems["thumbnailPhotoBytes"].Text = (user.ThumbnailPhotoBytes == null ? null : user.ThumbnailPhotoBytes.Length.ToString());
                            item.SubItems["thumbnailPhotoBytes"].Tag = user.ThumbnailPhotoBytes;

                            listViewAD.Items.Add(item);
                        }
                    }
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception during FormDebug.usersync_GotUsers", ex);
                    this.AddLogRow("Exception after got users: " + ex.ToString(), false, 4);
                }
            }
        }

        /// <summary>
        /// Builds a full AD row from the created user, with the same subitems in the same order as
        /// usersync_GotUsers. It always appends a new row and does not look for an existing one
        /// with the same Id.
        /// </summary>
        internal void usersync_UserCreate(object sender, UserChangeEventArgs e)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<object, UserChangeEventArgs>(this.usersync_UserCreate), new object[] { sender, e });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.usersync_UserCreate", ex);
                }
            }
            else
            {
                try
                {
                    var item = new ListViewItem();
                    item.Text = e.User.DisplayName;
                    item.Name = e.User.Id.ToString();

                    this.ensureSubitem(item, "sam");
                    item.SubItems["sam"].Text = e.User.SamAccountName;

                    this.ensureSubitem(item, "upn");
                    item.SubItems["upn"].Text = e.User.UserPrincipalName;

                    this.ensureSubitem(item, "email");
                    item.SubItems["email"].Text = e.User.EmailAddress;

                    this.ensureSubitem(item, "dept");
                    item.SubItems["dept"].Text = e.User.Department;

                    this.ensureSubitem(item, "tel");
                    item.SubItems["tel"].Text = e.User.VoiceTelephoneNumber;

                    this.ensureSubitem(item, "tel2");
                    item.SubItems["tel2"].Text = e.User.OtherTelephone;

                    this.ensureSubitem(item, "ip");
                    item.SubItems["ip"].Text = e.User.IPPhone;

                    this.ensureSubitem(item, "ip2");
                    item.SubItems["ip2"].Text = e.User.OtherIPPhone;

                    this.ensureSubitem(item, "mob");
                    item.SubItems["mob"].Text = e.User.Mobile;

                    this.ensureSubitem(item, "mob2");
                    item.SubItems["mob2"].Text = e.User.OtherMobile;

                    this.ensureSubitem(item, "disabled");
                    item.SubItems["disabled"].Text = e.User.Disabled ? "1" : "0";

                    this.ensureSubitem(item, "id");
                    item.SubItems["id"].Text = e.User.Id.ToString();

                    this.ensureSubitem(item, "thumbnailPhotoBytes");
                    item.SubItems["thumbnailPhotoBytes"].Text = (e.User.ThumbnailPhotoBytes == null) ? null : e.User.ThumbnailPhotoBytes.Length.ToString();
                    item.SubItems["thumbnailPhotoBytes"].Tag = e.User.ThumbnailPhotoBytes;

                    this.listViewAD.Items.Add(item);
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception during FormDebug.usersync_UserCreate", ex);
                    this.AddLogRow("Exception while processing user create: " + ex.ToString(), false, 4);
                }
            }
        }

        /// <summary>
        /// Applies a directory update to the AD list. If no row with the user's Id exists, one is
        /// created first and that is logged at level 1. The display name and every subitem except
        /// "id" are then rewritten.
        /// </summary>
        internal void usersync_UserUpdate(object sender, UserChangeEventArgs e)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<object, UserChangeEventArgs>(this.usersync_UserUpdate), new object[] { sender, e });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.usersync_UserUpdate", ex);
                }
            }
            else
            {
                // The variable "where" records which step was running, so the Fatal log entry and
                // the level-4 log row say where an exception came from.
                string where = "beginning";
                try
                {
                    where = "adding to log";
                    this.AddLogRow(String.Format("{0} => User updated in AD. User = {1}", DateTime.UtcNow, e.User.DisplayName), false, 2);

                    ListViewItem item = null;
                    where = "checking for item";
                    if (listViewAD.Items.ContainsKey(e.User.Id.ToString()))
                    {
                        where = "getting item";
                        item = listViewAD.Items[e.User.Id.ToString()];
                    }

                    // A newly created row gets only its key here. Its text and subitems are filled
                    // in by the shared code below, the same way as for an existing row.
                    if (item == null)
                    {
                        where = "creating new item";
                        this.AddLogRow("Updated user is new to this listview", false, 1);

                        item = new ListViewItem();
                        item.Name = e.User.Id.ToString();
                        listViewAD.Items.Add(item);
                    }

                    where = "setting subitems";
                    item.Text = e.User.DisplayName;
                    
                    this.ensureSubitem(item, "sam");
                    item.SubItems["sam"].Text = e.User.SamAccountName;

                    this.ensureSubitem(item, "upn");
                    item.SubItems["upn"].Text = e.User.UserPrincipalName;

                    this.ensureSubitem(item, "email");
                    item.SubItems["email"].Text = e.User.EmailAddress;

                    this.ensureSubitem(item, "dept");
                    item.SubItems["dept"].Text = e.User.Department;

                    this.ensureSubitem(item, "tel");
                    item.SubItems["tel"].Text = e.User.VoiceTelephoneNumber;

                    this.ensureSubitem(item, "tel2");
                    item.SubItems["tel2"].Text = e.User.OtherTelephone;

                    this.ensureSubitem(item, "ip");
                    item.SubItems["ip"].Text = e.User.IPPhone;

                    this.ensureSubitem(item, "ip2");
                    item.SubItems["ip2"].Text = e.User.OtherIPPhone;

                    this.ensureSubitem(item, "mob");
                    item.SubItems["mob"].Text = e.User.Mobile;

                    this.ensureSubitem(item, "mob2");
                    item.SubItems["mob2"].Text = e.User.OtherMobile;

                    this.ensureSubitem(item, "disabled");
                    item.SubItems["disabled"].Text = e.User.Disabled ? "1" : "0";

                    this.ensureSubitem(item, "thumbnailPhotoBytes");
                    item.SubItems["thumbnailPhotoBytes"].Text = (e.User.ThumbnailPhotoBytes == null ? null : e.User.ThumbnailPhotoBytes.Length.ToString());
                    item.SubItems["thumbnailPhotoBytes"].Tag = e.User.ThumbnailPhotoBytes;
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception during FormDebug.usersync_UserUpdate while: " + where, ex);
                    this.AddLogRow("Exception while " + where + " during user update: " + ex.ToString(), false, 4);
                }
            }
        }

        /// <summary>
        /// Removes the AD row whose key matches the deleted Id. An Id with no row is not an error,
        /// only a level-3 log row.
        /// </summary>
        internal void usersync_UserDelete(object sender, UserDeleteEventArgs e)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<object, UserDeleteEventArgs>(this.usersync_UserDelete), new object[] { sender, e });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.usersync_UserDelete", ex);
                }
            }
            else
            {
                try
                {
                    this.AddLogRow(String.Format("{0} => User deleted from AD. Id = {1}", DateTime.UtcNow, e.Id), false, 2);
                    if (this.listViewAD.Items.ContainsKey(e.Id.ToString()))
                    {
                        this.listViewAD.Items.RemoveByKey(e.Id.ToString());
                    }
                    else
                    {
                        this.AddLogRow("Ignoring delete, user unknown", false, 3);
                    }
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception during FormDebug.usersync_UserDelete", ex);
                    this.AddLogRow("Exception while processing user delete: " + ex.ToString(), false, 4);
                }
            }
        }

        /// <summary>
        /// Mirrors a batch of scheduled availability events into the lower list of the
        /// "Availability Schedule" tab. Every event is logged at level 2. Afterwards each distinct
        /// user in the batch has their status refreshed once through UpdateUserStatus.
        /// </summary>
        internal void availability_AppointmentEventsUpdate(object sender, AppointmentEventsUpdateEventArgs e)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<object, AppointmentEventsUpdateEventArgs>(this.availability_AppointmentEventsUpdate), new object[] { sender, e });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.availability_AppointmentEventsUpdate", ex);
                }
            }
            else
            {
                string where = "beginning";
                try
                {
                    where = "adding to log";
                    var updatedUsers = new List<string>();
                    foreach (var e2 in e.ApptEvents)
                    {
                        this.AddLogRow("Changed AppointmentEvent: " + e2.GetDebugString(), false, 2);

                        ListViewItem item = null;
                        // The change type is a plain string. Values other than "UPDATE", "CREATE"
                        // and "DELETE" leave item null, so the row is untouched, though the user
                        // is still queued for a status refresh.
                        switch (e.ChangeType)
                        {
                            case "UPDATE":
                                where = "getting update item";
                                // Looking up a missing key returns null rather than throwing. An
                                // UPDATE for an event never created simply changes no row.
                                item = this.listViewScheduledEvents.Items[e2.IsStart.ToString() + ":" + e2.AppointmentId];
                                break;
                            case "CREATE":
                                where = "creating new item";
                                item = new ListViewItem();
                                // The key combines the start/end flag with the appointment id. An
                                // appointment "A1" therefore yields "True:A1" for its start event
                                // and "False:A1" for its finish event, and both rows can coexist.
                                // The UPDATE and DELETE cases build the same string.
                                item.Name = string.Format("{0}:{1}", e2.IsStart, e2.AppointmentId);
                                item.Text = e2.When.ToLocalTime().ToString();
                                this.listViewScheduledEvents.Items.Add(item);
                                // The caption shows alerts and scheduled events as "alerts /
                                // scheduled". Two fired alerts and five pending events give
                                // "Availability Schedule (2 / 5)".
                                this.tabControl1.TabPages["tabAvailability"].Text = "Availability Schedule (" + this.listViewAlerts.Items.Count + " / " + this.listViewScheduledEvents.Items.Count + ")";
                                break;
                            case "DELETE":
                                where = "removing deleted item";
                                this.listViewScheduledEvents.Items.RemoveByKey(e2.IsStart.ToString() + ":" + e2.AppointmentId);
                                this.tabControl1.TabPages["tabAvailability"].Text = "Availability Schedule (" + this.listViewAlerts.Items.Count + " / " + this.listViewScheduledEvents.Items.Count + ")";
                                break;
                        }

                        if (item != null)
                        {
                            where = "setting subitems";
                            item.Text = e2.When.ToLocalTime().ToString();

                            this.ensureSubitem(item, "user");
                            item.SubItems["user"].Text = e2.User;

                            this.ensureSubitem(item, "start");
                            item.SubItems["start"].Text = e2.IsStart ? "Start" : "Finish";

                            this.ensureSubitem(item, "subject");
                            item.SubItems["subject"].Text = e2.Subject;

                            this.ensureSubitem(item, "status");
                            item.SubItems["status"].Text = e2.Status.ToString();
                        }

                        // Collecting distinct users means a batch with ten events for one user
                        // calls UpdateUserStatus once, not ten times.
                        if (!updatedUsers.Contains(e2.User))
                        {
                            updatedUsers.Add(e2.User);
                        }
                    }

                    foreach (string user in updatedUsers)
                    {
                        where = "updating user status: " + user;
                        this.UpdateUserStatus(user);
                    }
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception during FormDebug.availability_AppointmentEventsUpdate while: " + where, ex);
                    this.AddLogRow("Exception while " + where + " on appointment events update: " + ex.ToString(), false, 4);
                }
            }
        }

        /// <summary>
        /// The availability engine signals a (re)load. Both the scheduled-event list and the
        /// appointment list are emptied so the rows that follow start fresh. Captions and the
        /// fired-alert list are left as they are.
        /// </summary>
        internal void availability_Loaded(object sender, EventArgs e)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<object, EventArgs>(this.availability_Loaded), new object[] { sender, e });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.availability_Loaded", ex);
                }
            }
            else
            {
                try
                {
                    this.listViewScheduledEvents.Items.Clear();
                    this.listViewAppts.Items.Clear();
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception handling FormDebug.availability_Loaded", ex);
                    this.AddLogRow("Exception while processing availability engine load event: " + ex.ToString(), false, 4);
                }
            }
        }

        /// <summary>
        /// Removes deleted appointments from the Appointments list. The count in the log row is the
        /// number of ids received, whether or not each had a row.
        /// </summary>
        internal void availability_AppointmentsDelete(object sender, AppointmentsDeleteEventArgs e)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<object, AppointmentsDeleteEventArgs>(this.availability_AppointmentsDelete), new object[] { sender, e });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.availability_AppointmentsDelete", ex);
                }
            }
            else
            {
                try
                {
                    this.AddLogRow(String.Format("{0} => Appointment has been deleted. User = {1} x{2}", DateTime.UtcNow, e.User, e.DeletedIds.Length), false, 2);
                    foreach (ItemId id in e.DeletedIds)
                    {
                        // The key is the ItemId's string form. availability_AppointmentsChange
                        // keys new rows the same way, so the two handlers match.
                        if (this.listViewAppts.Items.ContainsKey(id.ToString()))
                        {
                            this.listViewAppts.Items.RemoveByKey(id.ToString());
                            this.tabControl1.TabPages["tabAppointments"].Text = "Appointments (" + this.listViewAppts.Items.Count + ")";
                        }
                    }
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception handling FormDebug.availability_AppointmentsDelete", ex);
                    this.AddLogRow("Exception while processing appointments deletion: " + ex.ToString(), false, 4);
                }
            }
        }

        /// <summary>
        /// An out-of-office change carries no row data of its own. It just triggers a fresh read of
        /// the user's state through UpdateUserStatus.
        /// </summary>
        internal void availability_OutOfOfficeChange(object sender, OutOfOfficeChangeEventArgs e)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<object, OutOfOfficeChangeEventArgs>(this.availability_OutOfOfficeChange), new object[] { sender, e});
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.availability_OutOfOfficeChange", ex);
                }
            }
            else
            {
                try
                {
                    this.UpdateUserStatus(e.User);
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception during FormDebug.availability_OutOfOfficeChange", ex);
                    this.AddLogRow("Exception while processing out of office change: " + ex.ToString(), false, 4);
                }
            }
        }

        /// <summary>
        /// Adds or refreshes rows in the Appointments list for one user's appointments. The row is
        /// keyed and titled by the appointment's item id. It is coloured by the appointment's type,
        /// and its subitems hold the user, local start and end times, subject, and free/busy
        /// status.
        /// </summary>
        internal void availability_AppointmentsChange(object sender, AppointmentsUpdateEventArgs e)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<object, AppointmentsUpdateEventArgs>(this.availability_AppointmentsChange), new object[] { sender, e });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.availability_AppointmentsChange", ex);
                }
            }
            else
            {
                string where = "beginning";
                try
                {
                    where = "adding to log";
                    foreach (Appointment appointment in e.Appointments)
                    {
                        ListViewItem item = null;
                        // The cast to Item gives access to the id, and its string form is the row
                        // key shared with availability_AppointmentsDelete.
                        var id = ((Item)appointment).Id.ToString();

                        switch (e.ChangeType)
                        {
                            case "CREATE":
                                where = "creating new list item";
                                item = new ListViewItem();
                                item.Name = id;
                                item.Text = id;
                                this.listViewAppts.Items.Add(item);
                                this.tabControl1.TabPages["tabAppointments"].Text = "Appointments (" + this.listViewAppts.Items.Count + ")";
                                break;
                            case "UPDATE":
                                where = "getting updated list item";
                                // An "UPDATE" for an id with no row yields null, and the subitem
                                // block below is skipped.
                                item = this.listViewAppts.Items[id];
                                break;
                        }

                        if (item != null)
                        {
                            where = "setting subitems";
                            // The colour marks the appointment type: red for an exception to a
                            // series, yellow for an occurrence, light blue for a recurring master,
                            // and the normal window colour for a single appointment. Other types
                            // keep the row's existing colour.
                            switch (appointment.AppointmentType)
                            {
                                case AppointmentType.Exception:
                                    item.BackColor = Color.Red;
                                    break;
                                case AppointmentType.Occurrence:
                                    item.BackColor = Color.Yellow;
                                    break;
                                case AppointmentType.RecurringMaster:
                                    item.BackColor = Color.LightBlue;
                                    break;
                                case AppointmentType.Single:
                                    item.BackColor = SystemColors.Window;
                                    break;
                            }

                            this.ensureSubitem(item, "user");
                            item.SubItems["user"].Text = e.User;

                            this.ensureSubitem(item, "start");
                            item.SubItems["start"].Text = appointment.Start.ToLocalTime().ToString();

                            this.ensureSubitem(item, "end");
                            item.SubItems["end"].Text = appointment.End.ToLocalTime().ToString();

                            this.ensureSubitem(item, "subj");
                            item.SubItems["subj"].Text = appointment.Subject;

                            this.ensureSubitem(item, "status");
                            item.SubItems["status"].Text = appointment.LegacyFreeBusyStatus.ToString();
                        }
                    }
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception during FormDebug.availability_AppointmentsChange while: " + where, ex);
                    this.AddLogRow("Exception while " + where + " during processing of appointments change: " + ex.ToString(), false, 4);
                }
            }
        }

        /// <summary>
        /// Records an appointment start or finish that has just happened as a new row in the
        /// fired-alerts list. The row is stamped with the current local time. It then refreshes the
        /// user's status unless the event is flagged Ignore.
        /// </summary>
        internal void availability_AppointmentBeginEnd(object sender, AppointmentBeginEndEventArgs e)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<object, AppointmentBeginEndEventArgs>(this.availability_AppointmentBeginEnd), new object[] { sender, e });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.availability_AppointmentBeginEnd", ex);
                }
            }
            else
            {
                try
                {
                    this.AddLogRow(String.Format("{0} => Appointment event has happened. {1}", DateTime.UtcNow, e.AppointmentEvent.GetDebugString()), false, 2);

                    // The row's subitems are appended by position, not by name, so each subitem's
                    // column is fixed by the order of the Add calls that follow.
                    var item = this.listViewAlerts.Items.Add(DateTime.Now.ToString());
                    this.tabControl1.TabPages["tabAvailability"].Text = "Availability Schedule (" + this.listViewAlerts.Items.Count + " / " + this.listViewScheduledEvents.Items.Count + ")";
                    item.SubItems.Add(e.AppointmentEvent.User);
                    item.SubItems.Add(e.AppointmentEvent.IsStart ? "Start" : "Finish");
                    item.SubItems.Add(e.AppointmentEvent.Status.ToString());
                    item.SubItems.Add(e.AppointmentEvent.Subject);

                    // Events flagged Ignore still appear in the alert list and the log, but they
                    // don't change the Subscriptions row.
                    if (!e.AppointmentEvent.Ignore)
                    {
                        this.UpdateUserStatus(e.AppointmentEvent.User);
                    }
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception during FormDebug.availability_AppointmentBeginEnd", ex);
                    this.AddLogRow("Exception while processing appointment begin/end: " + ex.ToString(), false, 4);
                }
            }
        }

        /// <summary>
        /// There is no InvokeRequired check here, because AddLogRow marshals itself with
        /// BeginInvoke. Any exception is swallowed so that logging can never break the caller.
        /// </summary>
        internal void availability_Log(object sender, LogEventArgs e)
        {
            try
            {
                this.AddLogRow(e.Time + ": " + e.Message, false, e.Level);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Toggles the engine on and off. The button's own text, "Start" or "Stop", is the only
        /// running flag. The check-box handlers also compare against these exact strings, so
        /// changing the caption text breaks them.
        /// </summary>
        private void buttonStart_Click(object sender, EventArgs e)
        {
            try
            {
                if (this.buttonStart.Text == "Start")
                {
                    log.Info("buttonStart_Click: Start");

                    // The engine is started first, and the form passes itself so the engine can
                    // read the settings properties. If Start throws, the catch logs it and the
                    // button still says "Start", with nothing else changed.
                    Engine.Start(this);
                    this.listViewUsers.Items.Clear();

                    this.buttonStart.Text = "Stop";

                    // Action buttons follow the feature check boxes as they stand at start time.
                    // With availability sync unticked, for example, the subscription, OOF and test
                    // buttons stay disabled.
                    this.buttonGetOofs.Enabled =
                    this.buttonAddUser.Enabled =
                    this.buttonRemoveUser.Enabled =
                    this.buttonGetAppointments.Enabled =
                    this.buttonRefreshAvailability.Enabled =
                        this.checkBoxEnableAvailability.Checked;
                        
                    this.buttonSyncUsers.Enabled =
                        this.checkBoxEnableADSync.Checked;

                    // All configuration inputs are locked while running, so the settings the
                    // engine read can't be edited underneath it.
                    this.checkBoxEnableAvailability.Enabled =
                    this.textBoxEws.Enabled =
                    this.textBoxEwsPassword.Enabled =
                    this.textBoxEwsUsername.Enabled =
                    this.checkBoxPhotos.Enabled =
                    this.textBoxADContainer.Enabled =
                    this.textBoxADGroup.Enabled =
                    this.checkBoxEnableADSync.Enabled =
                    this.checkBoxSetADTel.Enabled =
                    this.checkBoxADUCDelete.Enabled =
                    this.textBoxADDomain.Enabled =
                    this.textBoxADPass.Enabled =
                        this.textBoxADUser.Enabled =
                            this.textBoxADPhotoPath.Enabled = false;

                    this.textBoxUCServer.Enabled = false;
                }
                else
                {
                    log.Info("buttonStart_Click: Stop");

                    // The caption is switched before Engine.Stop is called. Even if Stop throws,
                    // the form is back in its stopped state and a new Start can be tried.
                    this.buttonStart.Text = "Start";

                    Engine.Stop();

                    this.listViewAppts.Items.Clear();
                    this.tabAppointments.Text = "Appointments";
                    this.listViewAlerts.Items.Clear();
                    this.listViewScheduledEvents.Items.Clear();
                    this.tabAvailability.Text = "Availability Schedule";
                    this.tabSubscriptions.Text = "Subscriptions";
                    this.listViewUsers.Items.Clear();
                    this.listViewAD.Items.Clear();

                    this.buttonGetAppointments.Enabled =
                    this.buttonAddUser.Enabled =
                    this.buttonRemoveUser.Enabled =
                    this.buttonSyncUsers.Enabled =
                    this.buttonRefreshAvailability.Enabled =
                    this.buttonGetOofs.Enabled = false;

                    // Configuration fields become editable again only under "Manual config". Under
                    // "Get config from UC Server" they stay disabled after stopping.
                    this.textBoxEws.Enabled =
                    this.textBoxEwsPassword.Enabled =
                    this.textBoxEwsUsername.Enabled =
                    this.checkBoxPhotos.Enabled =
                    this.textBoxADContainer.Enabled =
                    this.textBoxADGroup.Enabled =
                    this.checkBoxEnableADSync.Enabled =
                    this.checkBoxSetADTel.Enabled =
                    this.checkBoxADUCDelete.Enabled =
                    this.textBoxADDomain.Enabled =
                    this.textBoxADPass.Enabled =
                        this.textBoxADUser.Enabled =
                            this.textBoxADPhotoPath.Enabled = 
                    this.checkBoxEnableAvailability.Enabled = this.radioButtonManualConfig.Checked;

                    this.textBoxUCServer.Enabled = true;
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling FormDebug.buttonStart_Click", ex);
                this.AddLogRow("Exception on start_click: " + ex.ToString(), false, 4);
            }
        }

        /// <summary>
        /// Refreshes one user's row in the Subscriptions list from Engine.GetUserState. If the row
        /// is missing it is created, and the row is coloured by the returned state.
        /// </summary>
        private void UpdateUserStatus(string user)
        {
            if (this.InvokeRequired)
            {
                try
                {
                    this.Invoke(new Action<string>(this.UpdateUserStatus), new object[] { user });
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception invoking FormDebug.UpdateUserStatus", ex);
                }
            }
            else
            {
                string where = "beginning";
                try
                {
                    where = "adding to log";
                    this.AddLogRow(String.Format("{0} => Updating user status. User = {1}", DateTime.UtcNow, user), false, 2);
                    
                    where = "getting user state from engine";
                    var availabilityInfo = Engine.GetUserState(user);

                    where = "getting user from list";
                    // Rows are keyed by the user string, normally the email address. A null lookup
                    // falls through to addUserToListView, which also returns null on failure,
                    // hence the second check.
                    var item = this.listViewUsers.Items[user];
                    if (item == null)
                    {
                        item = this.addUserToListView(user);
                    }
                    if (item != null)
                    {
                        where = "setting state";
                        this.ensureSubitem(item, "state");
                        item.SubItems["state"].Text = availabilityInfo.State;

                        this.ensureSubitem(item, "msg");
                        item.SubItems["msg"].Text = availabilityInfo.Message;

                        this.ensureSubitem(item, "from");
                        item.SubItems["from"].Text = availabilityInfo.From.ToLocalTime().ToString();

                        this.ensureSubitem(item, "until");
                        item.SubItems["until"].Text = availabilityInfo.Until.ToLocalTime().ToString();

                        this.ensureSubitem(item, "nextstate");
                        item.SubItems["nextstate"].Text = availabilityInfo.NextState;

                        this.ensureSubitem(item, "nextmsg");
                        item.SubItems["nextmsg"].Text = availabilityInfo.NextMessage;

                        this.ensureSubitem(item, "nextfrom");
                        item.SubItems["nextfrom"].Text = availabilityInfo.NextFrom.ToLocalTime().ToString();

                        this.ensureSubitem(item, "nextuntil");
                        item.SubItems["nextuntil"].Text = availabilityInfo.NextUntil.ToLocalTime().ToString();

                        where = "setting colors";
                        // An empty state is turned into null so that the "case null" label below
                        // also catches "". Both then get the same white-on-black look as
                        // "AVAILABLE".
                        if (string.IsNullOrEmpty(availabilityInfo.State))
                        {
                            availabilityInfo.State = null;
                        }
                        // "BUSY" shows white on red, "AWAY" black on yellow, and "AVAILABLE" or no
                        // state black on white. Any other state string leaves the row's previous
                        // colours in place.
                        switch (availabilityInfo.State)
                        {
                            case "BUSY":
                                item.BackColor = Color.Red;
                                item.ForeColor = Color.White;
                                break;
                            case "AWAY":
                                item.BackColor = Color.Yellow;
                                item.ForeColor = Color.Black;
                                break;
                            case "AVAILABLE":
                            case null:
                                item.BackColor = Color.White;
                                item.ForeColor = Color.Black;
                                break;
                        }
                    }
                }
                catch (Exception ex)
                {
                    log.Fatal("Exception during FormDebug.UpdateUserStatus while: " + where, ex);
                    this.AddLogRow("Exception while " + where + " during update user status: " + ex.ToString(), false, 4);
                }
            }
        }

        /// <summary>
        /// Adds a named subitem to the row if none with that name exists yet. The null test relies
        /// on the name indexer returning null for an unknown key. New subitems are appended, so a
        /// fresh row with only its text gets "sam" as subitem 1, the second column.
        /// </summary>
        private void ensureSubitem(ListViewItem lvi, string sub)
        {
            try
            {
                if (lvi.SubItems[sub] == null)
                {
                    ListViewItem.ListViewSubItem lvsi = new ListViewItem.ListViewSubItem();
                    lvsi.Name = sub;
                    lvi.SubItems.Add(lvsi);
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception during FormDebug.ensureSubitem", ex);
                this.AddLogRow("Exception while ensuring list item's subitem exists: " + ex.ToString(), false, 4);
            }
        }

        /// <summary>
        /// The single sink for on-screen log rows. It can be called from any thread. The bit-masked
        /// level picks the log4net level when alsoLogToFile is set, and it decides whether the row
        /// passes the on-screen filter. Each call in this file passes false for alsoLogToFile, so
        /// those rows only reach the list box.
        /// </summary>
        private void AddLogRow(string msg, bool alsoLogToFile = false, int msgLevel = 0)
        {
            try
            {
                // Off the UI thread the call is queued with BeginInvoke and returns at once, so a
                // logging caller never waits. Before the form is created, or after it is disposed,
                // the message is dropped silently, because neither branch runs.
                if (this.InvokeRequired && !this.IsDisposed && this.Created)
                {
                    try
                    {
                        this.BeginInvoke(new Action<string, bool, int>(this.AddLogRow), new object[] { msg, alsoLogToFile, msgLevel });
                    }
                    catch (Exception ex)
                    {
                        log.Fatal("Exception invoking FormDebug.AddLogRow", ex);
                    }
                    return;
                }
                if (!this.IsDisposed && this.Created)
                {
                    try
                    {
                        if (alsoLogToFile)
                        {
                            // Only the low seven bits of the level count, so 130 (128 + 2) is
                            // treated as level 2 (Warn). Values above 4 after masking write
                            // nothing to log4net.
                            switch (msgLevel & 127)
                            {
                                case 0:
                                    log.Debug(msg);
                                    break;
                                case 1:
                                    log.Info(msg);
                                    break;
                                case 2:
                                    log.Warn(msg);
                                    break;
                                case 3:
                                    log.Error(msg);
                                    break;
                                case 4:
                                    log.Fatal(msg);
                                    break;
                            }
                        }
                        // Rows below the chosen minimum are not stored at all. With "2 - Changes"
                        // selected, a level-1 row is discarded, and lowering the level later won't
                        // bring it back.
                        if ((msgLevel & 127) < this.LogLevel)
                        {
                            return;
                        }
                        listBoxEvents.Items.Add(string.Format("({0}) {1}", msgLevel, msg));
                        // The list is capped at 10000 rows by dropping the oldest row each time a
                        // new one pushes it over the cap.
                        if (listBoxEvents.Items.Count > 10000)
                        {
                            listBoxEvents.Items.RemoveAt(0);
                        }
                        // Auto-follow: if the last row was selected before this add, the selection
                        // moves to the new last row. The detail box then tracks the newest entry,
                        // while a selection higher up stays where it is.
                        if (listBoxEvents.SelectedIndex == listBoxEvents.Items.Count - 2)
                        {
                            listBoxEvents.SelectedIndex = listBoxEvents.Items.Count - 1;
                        }
                    }
                    catch (Exception ex)
                    {
                        try
                        {
                            log.Fatal("Exception during FormDebug.AddLogRow", ex);
                        }
                        catch
                        {
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception in FormDebug.AddLogRow", ex);
            }
        }

        /// <summary>
        /// Copies the selected log row's full text into the multi-line box below. Long entries such
        /// as exception traces can be read there in full.
        /// </summary>
        private void listBoxEvents_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                textBoxEvent.Text = this.listBoxEvents.Text;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Returns the Subscriptions row for an email, creating it if needed. The email is both the
        /// row's text and its key. All eight status subitems are pre-created in column order so
        /// UpdateUserStatus finds them by name. On failure it returns null instead of throwing.
        /// </summary>
        private ListViewItem addUserToListView(string email)
        {
            try
            {
                var item = this.listViewUsers.Items[email];
                if (item == null)
                {
                    item = new ListViewItem();
                    item.Text = email;
                    item.Name = email;
                    this.ensureSubitem(item, "state");
                    this.ensureSubitem(item, "msg");
                    this.ensureSubitem(item, "from");
                    this.ensureSubitem(item, "until");
                    this.ensureSubitem(item, "nextstate");
                    this.ensureSubitem(item, "nextmsg");
                    this.ensureSubitem(item, "nextfrom");
                    this.ensureSubitem(item, "nextuntil");
                    this.listViewUsers.Items.Add(item);
                    this.tabSubscriptions.Text = string.Format("Subscriptions ({0})", this.listViewUsers.Items.Count);
                }
                return item;
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while adding user to list view, returning null", ex);
                return null;
            }
        }

        private void buttonAddUser_Click(object sender, EventArgs e)
        {
            try
            {
                log.InfoFormat("buttonAddUser_Click: {0}", this.textBoxUser.Text);
                // Only passes the typed address to the engine and adds no row itself. A row
                // appears when a status update for that user reaches UpdateUserStatus.
                Engine.TryAddExchangeUser(this.textBoxUser.Text);
            }
            catch (Exception ex)
            {
                log.Fatal("Exception during FormDebug.buttonAddUser_Click", ex);
                this.AddLogRow("Exception while adding user: " + ex.ToString(), false, 4);
            }
        }

        private void buttonRemoveUser_Click(object sender, EventArgs e)
        {
            try
            {
                log.Info("buttonRemoveUser_Click");
                // Removing a row also drops it from the selection, so the loop always handles
                // SelectedItems[0] until none are left. The engine is asked first, and a row stays
                // in the list if the engine call throws.
                while (this.listViewUsers.SelectedItems.Count > 0)
                {
                    try
                    {
                        Engine.RemoveExchangeUser(this.listViewUsers.SelectedItems[0].Text);
                        this.listViewUsers.Items.RemoveAt(this.listViewUsers.SelectedIndices[0]);
                        this.tabSubscriptions.Text = string.Format("Subscriptions ({0})", this.listViewUsers.Items.Count);
                    }
                    catch (Exception ex)
                    {
                        log.Fatal("Exception during FormDebug.buttonRemoveUser_Click", ex);
                        this.AddLogRow("Exception while removing user: " + ex.ToString(), false, 4);
                        // Deselecting the row that failed is what ends the loop in that case.
                        // Without it, the same item would be retried forever.
                        this.listViewUsers.SelectedItems[0].Selected = false;
                    }
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception during FormDebug.buttonRemoveUser_Click", ex);
                this.AddLogRow("Exception while removing users: " + ex.ToString(), false, 4);
            }
        }

        private void FormDebug_Load(object sender, EventArgs e)
        {
            try
            {
                log.Info("FormDebug_Load");
                // The sorters are attached before any settings are read. An exception from a bad
                // setting then can't leave a list without the lvwSorter that listView_ColumnClick
                // casts to.
                this.listViewScheduledEvents.ListViewItemSorter = this.scheduledSorter;
                this.listViewAlerts.ListViewItemSorter = this.alertSorter;
                this.listViewAppts.ListViewItemSorter = this.apptSorter;
                this.listViewUsers.ListViewItemSorter = this.userSorter;
                this.listViewUC.ListViewItemSorter = this.ucSorter;
                this.listViewAD.ListViewItemSorter = this.adSorter;
                this.textBoxUCServer.Text = Properties.Settings.Default.UCServer;
                this.textBoxEws.Text = Properties.Settings.Default.EWSURL;
                this.textBoxEwsUsername.Text = Properties.Settings.Default.EWSUsername;
                this.textBoxEwsPassword.Text = Properties.Settings.Default.EWSPassword;
                this.textBoxADDomain.Text = Properties.Settings.Default.ADDomain;
                this.textBoxADUser.Text = Properties.Settings.Default.ADUsername;
                this.textBoxADPass.Text = Properties.Settings.Default.ADPassword;
                // Setting these check boxes fires their CheckedChanged handlers. The button still
                // reads "Start" at this point, so the action buttons stay disabled.
                this.checkBoxEnableADSync.Checked = Properties.Settings.Default.EnableADSync;
                this.checkBoxEnableAvailability.Checked = Properties.Settings.Default.EnableAvailability;
                this.checkBoxSetADTel.Checked = Properties.Settings.Default.ADSetTelFromUC;
                // The saved setting holds the negative form, "no UC delete", so it is inverted to
                // fill the "UC users can be deleted" box.
                this.checkBoxADUCDelete.Checked = !Properties.Settings.Default.ADNoUCDelete;
                // The saved level must be 0 to 4, the combo's item range. Anything else throws,
                // the catch logs it, and the combo is left with no selection, which filters
                // nothing.
                this.comboBoxDebugLevel.SelectedIndex = Properties.Settings.Default.LogLevel;
            }
            catch (Exception ex)
            {
                log.Fatal("Exception while loading form", ex);
            }
        }

        private void listBoxEvents_DoubleClick(object sender, EventArgs e)
        {
            try
            {
                log.Info("listBoxEvents_DoubleClick");
                // Double-clicking the log list clears it. Entries are gone from the screen, while
                // anything already sent to log4net stays there.
                this.listBoxEvents.Items.Clear();
            }
            catch
            {
            }
        }

        private void listViewAlerts_DoubleClick(object sender, EventArgs e)
        {
            try
            {
                log.Info("listViewAlerts_DoubleClick");
                // Clears only the fired-alert list. The caption is rebuilt with 0 alerts and the
                // current count of scheduled events.
                this.listViewAlerts.Items.Clear();
                this.tabControl1.TabPages["tabAvailability"].Text = "Availability Schedule (0 / " + this.listViewScheduledEvents.Items.Count + ")";
            }
            catch
            {
            }
        }

        private void FormDebug_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                log.Info("FormDebug_FormClosing");
                // The engine is stopped on close whether or not Start was ever pressed.
                Engine.Stop();
            }
            catch (Exception ex)
            {
                log.Fatal("Exception during FormDebug.FormDebug_FormClosing", ex);
                this.AddLogRow("Exception while form closing: " + ex.ToString(), false, 4);
            }
        }

        /// <summary>
        /// Shared by all six sortable list views. Clicking the current sort column flips the
        /// direction, and clicking another column sorts it ascending. Starting from the defaults
        /// (column 0, no order), clicking column 0 gives ascending, clicking it again gives
        /// descending, and clicking column 2 then gives column 2 ascending.
        /// </summary>
        private void listView_ColumnClick(object sender, EventArgs e)
        {
            try
            {
                var listView = (ListView)sender;
                var ColumnClickEvent = (ColumnClickEventArgs)e;
                var listViewItemSorter = (FormDebug.lvwSorter)listView.ListViewItemSorter;
                if (listViewItemSorter.ColumnIndex == ColumnClickEvent.Column)
                {
                    if (listViewItemSorter.Order == SortOrder.Ascending)
                    {
                        listViewItemSorter.Order = SortOrder.Descending;
                    }
                    else
                    {
                        listViewItemSorter.Order = SortOrder.Ascending;
                    }
                }
                else
                {
                    listViewItemSorter.ColumnIndex = ColumnClickEvent.Column;
                    listViewItemSorter.Order = SortOrder.Ascending;
                }
                // The header text is handed to the sorter so Compare can tell date columns ("End",
                // "Start", "When") from text columns.
                listViewItemSorter.ColumnText = listView.Columns[ColumnClickEvent.Column].Text;
                listView.Sort();
            }
            catch (Exception ex)
            {
                log.Fatal("Exception during FormDebug.listView_ColumnClick", ex);
                this.AddLogRow("Exception while sorting list: " + ex.ToString(), false, 4);
            }
        }

        private void buttonSyncUsers_Click(object sender, EventArgs e)
        {
            try
            {
                log.Info("buttonSyncUsers_Click");
                Engine.SyncUsers();
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling sync users click", ex);
            }
        }

        private void buttonGetOofs_Click(object sender, EventArgs e)
        {
            try
            {
                log.Info("buttonGetOofs_Click");
                Engine.GetOofs();
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling get oofs click ", ex);
            }
        }

        /// <summary>
        /// Both radio buttons are wired to this handler, so it runs for the one being unticked and
        /// the one being ticked. Each run reads the manual radio's state, so both give the same
        /// result. Fields unlock only under manual config while the engine is stopped.
        /// </summary>
        private void radioButtonManualConfig_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                this.textBoxEws.Enabled =
                this.textBoxEwsPassword.Enabled =
                this.textBoxEwsUsername.Enabled =
                this.checkBoxEnableAvailability.Enabled =
                this.checkBoxPhotos.Enabled =
                this.checkBoxADAzure.Enabled =
                this.textBoxADContainer.Enabled =
                this.textBoxADGroup.Enabled =
                this.textBoxADDomain.Enabled =
                this.textBoxADPass.Enabled =
                this.textBoxADUser.Enabled =
                this.checkBoxEnableADSync.Enabled =
                this.checkBoxADUCDelete.Enabled =
                this.textBoxADPhotoPath.Enabled =
                    this.radioButtonManualConfig.Checked && this.buttonStart.Text == "Start";
                this.checkBoxSetADTel.Enabled =
                    this.radioButtonManualConfig.Checked && this.buttonStart.Text == "Start";
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling manual config change", ex);
            }
        }

        private void checkBoxEnableADSync_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                // The Sync users button is usable only while running and with AD sync ticked.
                // While stopped it stays disabled whatever the box says.
                this.buttonSyncUsers.Enabled = this.checkBoxEnableADSync.Checked && this.buttonStart.Text == "Stop";
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling ad sync change", ex);
            }
        }

        private void checkBoxEnableAvailability_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                // The three availability buttons follow the same rule: enabled only when the
                // engine is running and availability sync is ticked.
                this.buttonGetOofs.Enabled =
                this.buttonRefreshAvailability.Enabled =
                this.buttonGetAppointments.Enabled = this.checkBoxEnableAvailability.Checked && this.buttonStart.Text == "Stop";
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling enable availability change", ex);
            }
        }

        private void textBoxSearch_TextChanged(object sender, EventArgs e)
        {
            try
            {
                // Clearing the search box does nothing, with no beep and no change to the
                // selection.
                if (string.IsNullOrEmpty(this.textBoxSearch.Text))
                {
                    return;
                }
                bool found = false;
                // The search starts at the current selection, inclusive, and falls back to 0 when
                // nothing is selected. If the selected row still matches after another character
                // is typed, the selection stays put. Matching is a case-insensitive substring
                // test.
                for (int i = Math.Max(0, this.listBoxEvents.SelectedIndex); i < this.listBoxEvents.Items.Count; i++)
                {
                    if (this.listBoxEvents.Items[i].ToString().IndexOf(this.textBoxSearch.Text, StringComparison.OrdinalIgnoreCase) > -1)
                    {
                        this.listBoxEvents.SelectedIndex = i;
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    // No match beeps and leaves the selection where it was. The search does not
                    // wrap to the top.
                    SystemSounds.Beep.Play();
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling search change", ex);
            }
        }

        private void textBoxSearch_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                if (e.KeyCode == Keys.F3)
                {
                    bool found = false;
                    // F3 finds the next match strictly after the current row. With no selection,
                    // index -1 + 1 starts it at row 0. It doesn't wrap either, so past the last
                    // match it only beeps.
                    for (int i = this.listBoxEvents.SelectedIndex+1; i < this.listBoxEvents.Items.Count; i++)
                    {
                        if (this.listBoxEvents.Items[i].ToString().IndexOf(this.textBoxSearch.Text, StringComparison.OrdinalIgnoreCase) > -1)
                        {
                            this.listBoxEvents.SelectedIndex = i;
                            found = true;
                            break;
                        }
                    }
                    if (!found)
                    {
                        SystemSounds.Beep.Play();
                    }
                }
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling search key down", ex);
            }
        }

        private void buttonRefreshAvailability_Click(object sender, EventArgs e)
        {
            try
            {
                log.Info("buttonRefreshAvailability_Click");

                // The test box accepts an id, an email, or nothing, and the string "Test" is
                // passed along with it. The returned document's XML is shown as-is. On an
                // exception only log4net records it, and the result box keeps its old text.
                var doc = Engine.RefreshAvailability(textBoxTestUser.Text, "Test");

                textBoxTestResult.Text = doc.OuterXml;
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling refresh availability click", ex);
            }
        }

        private void buttonGetAppointments_Click(object sender, EventArgs e)
        {
            try
            {
                log.Info("buttonGetAppointments_Click");

                var doc = Engine.GetAppointments(textBoxTestUser.Text, "Test");

                textBoxTestResult.Text = doc.OuterXml;
            }
            catch (Exception ex)
            {
                log.Fatal("Exception handling get appointments click", ex);
            }
        }

        /// <summary>
        /// Nothing is needed here. AddLogRow reads the combo's index on every call, so a new level
        /// applies to rows logged afterwards. Rows already shown are not re-filtered.
        /// </summary>
        private void comboBoxDebugLevel_SelectedIndexChanged(object sender, EventArgs e)
        {

        }
        #endregion

        private void listViewUC_ItemMouseHover(object sender, ListViewItemMouseHoverEventArgs e)
        {
            // Needs the "Photo" subitem, which the UC user handlers create by name. Its text is a
            // file name that is resolved against a photo folder.
            if (e != null && e.Item != null && e.Item.SubItems != null && e.Item.SubItems.ContainsKey("Photo"))
            {
                string photo = e.Item.SubItems["Photo"].Text;
                if (!string.IsNullOrEmpty(photo))
                {
                    string photoPath = this.textBoxADPhotoPath.Text;
                    // Without a configured photo path, the folder is chosen next to the running
                    // executable: "Photos" if that folder exists, otherwise "Files".
                    if (string.IsNullOrEmpty(photoPath))
                    {
                        photoPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
                        if (System.IO.Directory.Exists(System.IO.Path.Combine(photoPath, "Photos")))
                        {
                            photoPath = System.IO.Path.Combine(photoPath, "Photos");
                        }
                        else
                        {
                            photoPath = System.IO.Path.Combine(photoPath, "Files");
                        }
                    }
                    // If the executable lives in C:\App, no Photos folder exists, and the photo is
                    // "a.jpg", the file looked for is C:\App\Files\a.jpg. A missing file shows
                    // nothing.
                    photo = System.IO.Path.Combine(photoPath, photo);
                    if (System.IO.File.Exists(photo))
                    {
                        FormDebug.ShowImageTip(System.Drawing.Image.FromFile(photo), System.Windows.Forms.Cursor.Position);
                    }
                }
            }
        }

        /// <summary>
        /// Shows the image as a borderless window at the given screen point, sized exactly to the
        /// image, and closes it after two seconds. Every hover opens its own window, so several can
        /// be on screen at once.
        /// </summary>
        private static void ShowImageTip(Image drawing, Point topLeft)
        {
            var form = new Form() { StartPosition = FormStartPosition.Manual, FormBorderStyle = FormBorderStyle.None, MinimumSize = drawing.Size, Size = drawing.Size, Location = topLeft, BackgroundImage = drawing, BackgroundImageLayout = ImageLayout.None };
            form.Show();
            var timer = new Timer();
            timer.Interval = 2000;
            // This is the WinForms timer, so Tick runs on the UI thread. Stopping and disposing it
            // first ensures the close runs only once.
            timer.Tick += (s, e) =>
            {
                timer.Stop();
                timer.Dispose();
                form.Close();
                form.Dispose();
            };
            timer.Start();
        }

        private void listViewAD_ItemMouseHover(object sender, ListViewItemMouseHoverEventArgs e)
        {
            // The subitem's Tag holds the raw photo bytes stored by the directory-sync handlers.
            // An empty or missing array shows nothing.
            if (e != null && e.Item != null && e.Item.SubItems != null && e.Item.SubItems.ContainsKey("thumbnailPhotoBytes"))
            {
                var thumbnailBytes = e.Item.SubItems["thumbnailPhotoBytes"].Tag as byte[];
                if (thumbnailBytes != null && thumbnailBytes.Length > 0)
                {
                    // The stream is deliberately not disposed, because an image loaded from a
                    // stream needs that stream to stay open for as long as the image is used.
                    var ms = new System.IO.MemoryStream(thumbnailBytes);
                    ShowImageTip(Image.FromStream(ms), System.Windows.Forms.Cursor.Position);
                }
            }
        }

        #region Nested Types

        /// <summary>
        /// Comparer used by every sortable list view. It compares the text of the chosen column,
        /// parsing dates for the "End", "Start" and "When" headers. Everything else is compared as
        /// culture-aware text, so numeric text sorts as text, e.g. "10" before "9".
        /// </summary>
        private class lvwSorter : IComparer
        {
            #region Properties

            internal string ColumnText { get; set; }
            internal int ColumnIndex { get; set; }
            internal SortOrder Order { get; set; }

            #endregion

            #region Constructors

            /// <summary>
            /// Starts on column 0 with no direction. Compare treats None like ascending, and the
            /// first click on column 0 sets Ascending explicitly.
            /// </summary>
            public lvwSorter()
            {
                this.ColumnText = "";
                this.ColumnIndex = 0;
                this.Order = SortOrder.None;
            }

            #endregion

            #region Implemented Interfaces

            #region IComparer

            public int Compare(object x, object y)
            {
                try
                {
                    // Index 0 is the row's own text, so ColumnIndex maps straight to the clicked
                    // column. A row with fewer subitems throws here and is caught below.
                    var index = ((ListViewItem)x).SubItems[this.ColumnIndex].Text;
                    var index2 = ((ListViewItem)y).SubItems[this.ColumnIndex].Text;
                    int result = 0;
                    switch (this.ColumnText)
                    {
                        case "End":
                        case "Start":
                        case "When":
                            // The dates are parsed back from text written with DateTime.ToString
                            // in the same culture, e.g. local start times in the Appointments
                            // list, so they compare chronologically instead of alphabetically.
                            var dt1 = Convert.ToDateTime(index);
                            var dt2 = Convert.ToDateTime(index2);
                            result = dt1.CompareTo(dt2);
                            break;
                        default:
                            result = index.CompareTo(index2);
                            break;
                    }
                    if (this.Order == SortOrder.Descending)
                    {
                        // Descending order simply negates the ascending result, so equal rows stay
                        // equal.
                        result = -result;
                    }
                    return result;
                }
                catch
                {
                    // Any failure, such as a missing subitem or unparsable date text, makes the
                    // two rows count as equal instead of aborting the sort.
                    return 0;
                }
            }

            #endregion

            #endregion
        }
        #endregion
    }
}
