namespace UCUsers
{
    partial class FormDebug
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabSettings = new System.Windows.Forms.TabPage();
            this.textBoxADPhotoPath = new System.Windows.Forms.TextBox();
            this.label12 = new System.Windows.Forms.Label();
            this.checkBoxPhotos = new System.Windows.Forms.CheckBox();
            this.textBoxADGroup = new System.Windows.Forms.TextBox();
            this.label11 = new System.Windows.Forms.Label();
            this.textBoxADContainer = new System.Windows.Forms.TextBox();
            this.label10 = new System.Windows.Forms.Label();
            this.checkBoxADAzure = new System.Windows.Forms.CheckBox();
            this.labelUCState = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.textBoxTestResult = new System.Windows.Forms.TextBox();
            this.textBoxTestUser = new System.Windows.Forms.TextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.buttonRefreshAvailability = new System.Windows.Forms.Button();
            this.buttonGetAppointments = new System.Windows.Forms.Button();
            this.checkBoxSetADTel = new System.Windows.Forms.CheckBox();
            this.textBoxUCServer = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.checkBoxADUCDelete = new System.Windows.Forms.CheckBox();
            this.textBoxADPass = new System.Windows.Forms.TextBox();
            this.textBoxADUser = new System.Windows.Forms.TextBox();
            this.textBoxADDomain = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.checkBoxEnableADSync = new System.Windows.Forms.CheckBox();
            this.checkBoxEnableAvailability = new System.Windows.Forms.CheckBox();
            this.radioButtonManualConfig = new System.Windows.Forms.RadioButton();
            this.radioButtonUCConfig = new System.Windows.Forms.RadioButton();
            this.buttonGetOofs = new System.Windows.Forms.Button();
            this.buttonSyncUsers = new System.Windows.Forms.Button();
            this.textBoxEwsPassword = new System.Windows.Forms.TextBox();
            this.textBoxEwsUsername = new System.Windows.Forms.TextBox();
            this.textBoxEws = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.buttonStart = new System.Windows.Forms.Button();
            this.tabSubscriptions = new System.Windows.Forms.TabPage();
            this.listViewUsers = new System.Windows.Forms.ListView();
            this.usersColumnHeaderUser = new System.Windows.Forms.ColumnHeader();
            this.usersColumnHeaderFB = new System.Windows.Forms.ColumnHeader();
            this.usersColumnHeaderMsg = new System.Windows.Forms.ColumnHeader();
            this.usersCHFrom = new System.Windows.Forms.ColumnHeader();
            this.usersCHUntil = new System.Windows.Forms.ColumnHeader();
            this.usersCHNextFB = new System.Windows.Forms.ColumnHeader();
            this.usersCHNextMsg = new System.Windows.Forms.ColumnHeader();
            this.usersCHNextFrom = new System.Windows.Forms.ColumnHeader();
            this.usersCHNextUntil = new System.Windows.Forms.ColumnHeader();
            this.buttonAddUser = new System.Windows.Forms.Button();
            this.textBoxUser = new System.Windows.Forms.TextBox();
            this.buttonRemoveUser = new System.Windows.Forms.Button();
            this.tabUsers = new System.Windows.Forms.TabPage();
            this.splitContainer3 = new System.Windows.Forms.SplitContainer();
            this.listViewAD = new System.Windows.Forms.ListView();
            this.columnHeaderDisplayName = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderSam = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderUPN = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderEmail = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderDept = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderTel = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderTel2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderIP = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderIP2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderMob = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderMob2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderDisabled = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderId = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderThumbnail = new System.Windows.Forms.ColumnHeader();
            this.listViewUC = new System.Windows.Forms.ListView();
            this.columnHeaderName = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderShort = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderMail = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderDep = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderDeskDev = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderDDI = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderSoftDev = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderHome = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderMobDev = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderMobile = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderUseXchg = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderADSync = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderClass = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderAD = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderUCId = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderPhoto = new System.Windows.Forms.ColumnHeader();
            this.tabAppointments = new System.Windows.Forms.TabPage();
            this.listViewAppts = new System.Windows.Forms.ListView();
            this.columnHeaderAppt = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderUser = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderStart = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderEnd = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderSubject = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderStatus = new System.Windows.Forms.ColumnHeader();
            this.tabAvailability = new System.Windows.Forms.TabPage();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.listViewAlerts = new System.Windows.Forms.ListView();
            this.columnHeaderWhen = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderEventUser = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderIsStart = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderSubj = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderState = new System.Windows.Forms.ColumnHeader();
            this.listViewScheduledEvents = new System.Windows.Forms.ListView();
            this.columnHeaderSchedWhen = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderSchedUser = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderSchedStart = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderSchedSubj = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderSchedState = new System.Windows.Forms.ColumnHeader();
            this.tabUCEvents = new System.Windows.Forms.TabPage();
            this.listViewQueueUCEvents = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.tabDebug = new System.Windows.Forms.TabPage();
            this.splitContainer2 = new System.Windows.Forms.SplitContainer();
            this.comboBoxDebugLevel = new System.Windows.Forms.ComboBox();
            this.label9 = new System.Windows.Forms.Label();
            this.listBoxEvents = new System.Windows.Forms.ListBox();
            this.textBoxSearch = new System.Windows.Forms.TextBox();
            this.textBoxEvent = new System.Windows.Forms.TextBox();
            this.tabControl1.SuspendLayout();
            this.tabSettings.SuspendLayout();
            this.tabSubscriptions.SuspendLayout();
            this.tabUsers.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer3)).BeginInit();
            this.splitContainer3.Panel1.SuspendLayout();
            this.splitContainer3.Panel2.SuspendLayout();
            this.splitContainer3.SuspendLayout();
            this.tabAppointments.SuspendLayout();
            this.tabAvailability.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.tabUCEvents.SuspendLayout();
            this.tabDebug.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer2)).BeginInit();
            this.splitContainer2.Panel1.SuspendLayout();
            this.splitContainer2.Panel2.SuspendLayout();
            this.splitContainer2.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabSettings);
            this.tabControl1.Controls.Add(this.tabSubscriptions);
            this.tabControl1.Controls.Add(this.tabUsers);
            this.tabControl1.Controls.Add(this.tabAppointments);
            this.tabControl1.Controls.Add(this.tabAvailability);
            this.tabControl1.Controls.Add(this.tabUCEvents);
            this.tabControl1.Controls.Add(this.tabDebug);
            this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl1.Location = new System.Drawing.Point(0, 0);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(882, 544);
            this.tabControl1.TabIndex = 20;
            // 
            // tabSettings
            // 
            this.tabSettings.Controls.Add(this.textBoxADPhotoPath);
            this.tabSettings.Controls.Add(this.label12);
            this.tabSettings.Controls.Add(this.checkBoxPhotos);
            this.tabSettings.Controls.Add(this.textBoxADGroup);
            this.tabSettings.Controls.Add(this.label11);
            this.tabSettings.Controls.Add(this.textBoxADContainer);
            this.tabSettings.Controls.Add(this.label10);
            this.tabSettings.Controls.Add(this.checkBoxADAzure);
            this.tabSettings.Controls.Add(this.labelUCState);
            this.tabSettings.Controls.Add(this.label8);
            this.tabSettings.Controls.Add(this.textBoxTestResult);
            this.tabSettings.Controls.Add(this.textBoxTestUser);
            this.tabSettings.Controls.Add(this.label7);
            this.tabSettings.Controls.Add(this.label6);
            this.tabSettings.Controls.Add(this.buttonRefreshAvailability);
            this.tabSettings.Controls.Add(this.buttonGetAppointments);
            this.tabSettings.Controls.Add(this.checkBoxSetADTel);
            this.tabSettings.Controls.Add(this.textBoxUCServer);
            this.tabSettings.Controls.Add(this.label3);
            this.tabSettings.Controls.Add(this.checkBoxADUCDelete);
            this.tabSettings.Controls.Add(this.textBoxADPass);
            this.tabSettings.Controls.Add(this.textBoxADUser);
            this.tabSettings.Controls.Add(this.textBoxADDomain);
            this.tabSettings.Controls.Add(this.label4);
            this.tabSettings.Controls.Add(this.label5);
            this.tabSettings.Controls.Add(this.checkBoxEnableADSync);
            this.tabSettings.Controls.Add(this.checkBoxEnableAvailability);
            this.tabSettings.Controls.Add(this.radioButtonManualConfig);
            this.tabSettings.Controls.Add(this.radioButtonUCConfig);
            this.tabSettings.Controls.Add(this.buttonGetOofs);
            this.tabSettings.Controls.Add(this.buttonSyncUsers);
            this.tabSettings.Controls.Add(this.textBoxEwsPassword);
            this.tabSettings.Controls.Add(this.textBoxEwsUsername);
            this.tabSettings.Controls.Add(this.textBoxEws);
            this.tabSettings.Controls.Add(this.label2);
            this.tabSettings.Controls.Add(this.label1);
            this.tabSettings.Controls.Add(this.buttonStart);
            this.tabSettings.Location = new System.Drawing.Point(4, 22);
            this.tabSettings.Name = "tabSettings";
            this.tabSettings.Padding = new System.Windows.Forms.Padding(3);
            this.tabSettings.Size = new System.Drawing.Size(874, 518);
            this.tabSettings.TabIndex = 0;
            this.tabSettings.Text = "Settings";
            this.tabSettings.UseVisualStyleBackColor = true;
            // 
            // textBoxADPhotoPath
            // 
            this.textBoxADPhotoPath.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxADPhotoPath.Enabled = false;
            this.textBoxADPhotoPath.Location = new System.Drawing.Point(180, 312);
            this.textBoxADPhotoPath.Name = "textBoxADPhotoPath";
            this.textBoxADPhotoPath.Size = new System.Drawing.Size(414, 20);
            this.textBoxADPhotoPath.TabIndex = 62;
            // 
            // label12
            // 
            this.label12.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.label12.AutoSize = true;
            this.label12.Enabled = false;
            this.label12.Location = new System.Drawing.Point(114, 315);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(52, 13);
            this.label12.TabIndex = 61;
            this.label12.Text = "Photos:";
            // 
            // checkBoxPhotos
            // 
            this.checkBoxPhotos.AutoSize = true;
            this.checkBoxPhotos.Enabled = false;
            this.checkBoxPhotos.Location = new System.Drawing.Point(513, 338);
            this.checkBoxPhotos.Name = "checkBoxPhotos";
            this.checkBoxPhotos.Size = new System.Drawing.Size(85, 17);
            this.checkBoxPhotos.TabIndex = 60;
            this.checkBoxPhotos.Text = "Sync photos";
            this.checkBoxPhotos.UseVisualStyleBackColor = true;
            // 
            // textBoxADGroup
            // 
            this.textBoxADGroup.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxADGroup.Enabled = false;
            this.textBoxADGroup.Location = new System.Drawing.Point(484, 260);
            this.textBoxADGroup.Name = "textBoxADGroup";
            this.textBoxADGroup.Size = new System.Drawing.Size(110, 20);
            this.textBoxADGroup.TabIndex = 59;
            // 
            // label11
            // 
            this.label11.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.label11.AutoSize = true;
            this.label11.Enabled = false;
            this.label11.Location = new System.Drawing.Point(439, 263);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(39, 13);
            this.label11.TabIndex = 58;
            this.label11.Text = "Group:";
            // 
            // textBoxADContainer
            // 
            this.textBoxADContainer.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxADContainer.Enabled = false;
            this.textBoxADContainer.Location = new System.Drawing.Point(323, 260);
            this.textBoxADContainer.Name = "textBoxADContainer";
            this.textBoxADContainer.Size = new System.Drawing.Size(110, 20);
            this.textBoxADContainer.TabIndex = 57;
            // 
            // label10
            // 
            this.label10.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.label10.AutoSize = true;
            this.label10.Enabled = false;
            this.label10.Location = new System.Drawing.Point(296, 263);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(26, 13);
            this.label10.TabIndex = 56;
            this.label10.Text = "OU:";
            // 
            // checkBoxADAzure
            // 
            this.checkBoxADAzure.AutoSize = true;
            this.checkBoxADAzure.Checked = true;
            this.checkBoxADAzure.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxADAzure.Enabled = false;
            this.checkBoxADAzure.Location = new System.Drawing.Point(117, 237);
            this.checkBoxADAzure.Name = "checkBoxADAzure";
            this.checkBoxADAzure.Size = new System.Drawing.Size(178, 17);
            this.checkBoxADAzure.TabIndex = 55;
            this.checkBoxADAzure.Text = "Windows Azure Active Directory";
            this.checkBoxADAzure.UseVisualStyleBackColor = true;
            // 
            // labelUCState
            // 
            this.labelUCState.AutoSize = true;
            this.labelUCState.Location = new System.Drawing.Point(245, 56);
            this.labelUCState.Name = "labelUCState";
            this.labelUCState.Size = new System.Drawing.Size(68, 13);
            this.labelUCState.TabIndex = 21;
            this.labelUCState.Text = "State: (none)";
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Location = new System.Drawing.Point(329, 454);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(40, 13);
            this.label8.TabIndex = 54;
            this.label8.Text = "Result:";
            // 
            // textBoxTestResult
            // 
            this.textBoxTestResult.Location = new System.Drawing.Point(375, 451);
            this.textBoxTestResult.Multiline = true;
            this.textBoxTestResult.Name = "textBoxTestResult";
            this.textBoxTestResult.ReadOnly = true;
            this.textBoxTestResult.Size = new System.Drawing.Size(219, 43);
            this.textBoxTestResult.TabIndex = 53;
            // 
            // textBoxTestUser
            // 
            this.textBoxTestUser.Location = new System.Drawing.Point(237, 424);
            this.textBoxTestUser.Name = "textBoxTestUser";
            this.textBoxTestUser.Size = new System.Drawing.Size(129, 20);
            this.textBoxTestUser.TabIndex = 52;
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(114, 427);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(117, 13);
            this.label7.TabIndex = 51;
            this.label7.Text = "User id, email, or blank:";
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(320, 398);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(49, 13);
            this.label6.TabIndex = 50;
            this.label6.Text = "All users:";
            // 
            // buttonRefreshAvailability
            // 
            this.buttonRefreshAvailability.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonRefreshAvailability.Enabled = false;
            this.buttonRefreshAvailability.Location = new System.Drawing.Point(375, 422);
            this.buttonRefreshAvailability.Name = "buttonRefreshAvailability";
            this.buttonRefreshAvailability.Size = new System.Drawing.Size(106, 23);
            this.buttonRefreshAvailability.TabIndex = 49;
            this.buttonRefreshAvailability.Text = "Refresh availability";
            this.buttonRefreshAvailability.UseVisualStyleBackColor = true;
            this.buttonRefreshAvailability.Click += new System.EventHandler(this.buttonRefreshAvailability_Click);
            // 
            // buttonGetAppointments
            // 
            this.buttonGetAppointments.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonGetAppointments.Enabled = false;
            this.buttonGetAppointments.Location = new System.Drawing.Point(487, 422);
            this.buttonGetAppointments.Name = "buttonGetAppointments";
            this.buttonGetAppointments.Size = new System.Drawing.Size(107, 23);
            this.buttonGetAppointments.TabIndex = 47;
            this.buttonGetAppointments.Text = "Get appointments";
            this.buttonGetAppointments.UseVisualStyleBackColor = true;
            this.buttonGetAppointments.Click += new System.EventHandler(this.buttonGetAppointments_Click);
            // 
            // checkBoxSetADTel
            // 
            this.checkBoxSetADTel.AutoSize = true;
            this.checkBoxSetADTel.Enabled = false;
            this.checkBoxSetADTel.Location = new System.Drawing.Point(329, 338);
            this.checkBoxSetADTel.Name = "checkBoxSetADTel";
            this.checkBoxSetADTel.Size = new System.Drawing.Size(178, 17);
            this.checkBoxSetADTel.TabIndex = 46;
            this.checkBoxSetADTel.Text = "Set AD tel field to value from UC";
            this.checkBoxSetADTel.UseVisualStyleBackColor = true;
            // 
            // textBoxUCServer
            // 
            this.textBoxUCServer.Location = new System.Drawing.Point(129, 53);
            this.textBoxUCServer.Name = "textBoxUCServer";
            this.textBoxUCServer.Size = new System.Drawing.Size(110, 20);
            this.textBoxUCServer.TabIndex = 45;
            this.textBoxUCServer.Text = "127.0.0.1";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(64, 56);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(59, 13);
            this.label3.TabIndex = 44;
            this.label3.Text = "UC Server:";
            // 
            // checkBoxADUCDelete
            // 
            this.checkBoxADUCDelete.AutoSize = true;
            this.checkBoxADUCDelete.Checked = true;
            this.checkBoxADUCDelete.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxADUCDelete.Enabled = false;
            this.checkBoxADUCDelete.Location = new System.Drawing.Point(180, 338);
            this.checkBoxADUCDelete.Name = "checkBoxADUCDelete";
            this.checkBoxADUCDelete.Size = new System.Drawing.Size(143, 17);
            this.checkBoxADUCDelete.TabIndex = 43;
            this.checkBoxADUCDelete.Text = "UC users can be deleted";
            this.checkBoxADUCDelete.UseVisualStyleBackColor = true;
            // 
            // textBoxADPass
            // 
            this.textBoxADPass.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxADPass.Enabled = false;
            this.textBoxADPass.Location = new System.Drawing.Point(412, 286);
            this.textBoxADPass.Name = "textBoxADPass";
            this.textBoxADPass.Size = new System.Drawing.Size(182, 20);
            this.textBoxADPass.TabIndex = 42;
            this.textBoxADPass.UseSystemPasswordChar = true;
            // 
            // textBoxADUser
            // 
            this.textBoxADUser.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxADUser.Enabled = false;
            this.textBoxADUser.Location = new System.Drawing.Point(180, 286);
            this.textBoxADUser.Name = "textBoxADUser";
            this.textBoxADUser.Size = new System.Drawing.Size(226, 20);
            this.textBoxADUser.TabIndex = 41;
            // 
            // textBoxADDomain
            // 
            this.textBoxADDomain.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxADDomain.Enabled = false;
            this.textBoxADDomain.Location = new System.Drawing.Point(180, 260);
            this.textBoxADDomain.Name = "textBoxADDomain";
            this.textBoxADDomain.Size = new System.Drawing.Size(110, 20);
            this.textBoxADDomain.TabIndex = 40;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Enabled = false;
            this.label4.Location = new System.Drawing.Point(113, 289);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(36, 13);
            this.label4.TabIndex = 39;
            this.label4.Text = "Login:";
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Enabled = false;
            this.label5.Location = new System.Drawing.Point(113, 263);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(46, 13);
            this.label5.TabIndex = 38;
            this.label5.Text = "Domain:";
            // 
            // checkBoxEnableADSync
            // 
            this.checkBoxEnableADSync.AutoSize = true;
            this.checkBoxEnableADSync.Checked = true;
            this.checkBoxEnableADSync.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxEnableADSync.Enabled = false;
            this.checkBoxEnableADSync.Location = new System.Drawing.Point(96, 214);
            this.checkBoxEnableADSync.Name = "checkBoxEnableADSync";
            this.checkBoxEnableADSync.Size = new System.Drawing.Size(102, 17);
            this.checkBoxEnableADSync.TabIndex = 37;
            this.checkBoxEnableADSync.Text = "Enable AD sync";
            this.checkBoxEnableADSync.UseVisualStyleBackColor = true;
            this.checkBoxEnableADSync.CheckedChanged += new System.EventHandler(this.checkBoxEnableADSync_CheckedChanged);
            // 
            // checkBoxEnableAvailability
            // 
            this.checkBoxEnableAvailability.AutoSize = true;
            this.checkBoxEnableAvailability.Checked = true;
            this.checkBoxEnableAvailability.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxEnableAvailability.Enabled = false;
            this.checkBoxEnableAvailability.Location = new System.Drawing.Point(96, 125);
            this.checkBoxEnableAvailability.Name = "checkBoxEnableAvailability";
            this.checkBoxEnableAvailability.Size = new System.Drawing.Size(186, 17);
            this.checkBoxEnableAvailability.TabIndex = 36;
            this.checkBoxEnableAvailability.Text = "Enable Exchange availability sync";
            this.checkBoxEnableAvailability.UseVisualStyleBackColor = true;
            this.checkBoxEnableAvailability.CheckedChanged += new System.EventHandler(this.checkBoxEnableAvailability_CheckedChanged);
            // 
            // radioButtonManualConfig
            // 
            this.radioButtonManualConfig.AutoSize = true;
            this.radioButtonManualConfig.Location = new System.Drawing.Point(67, 102);
            this.radioButtonManualConfig.Name = "radioButtonManualConfig";
            this.radioButtonManualConfig.Size = new System.Drawing.Size(92, 17);
            this.radioButtonManualConfig.TabIndex = 33;
            this.radioButtonManualConfig.Text = "Manual config";
            this.radioButtonManualConfig.UseVisualStyleBackColor = true;
            this.radioButtonManualConfig.CheckedChanged += new System.EventHandler(this.radioButtonManualConfig_CheckedChanged);
            // 
            // radioButtonUCConfig
            // 
            this.radioButtonUCConfig.AutoSize = true;
            this.radioButtonUCConfig.Checked = true;
            this.radioButtonUCConfig.Location = new System.Drawing.Point(67, 79);
            this.radioButtonUCConfig.Name = "radioButtonUCConfig";
            this.radioButtonUCConfig.Size = new System.Drawing.Size(149, 17);
            this.radioButtonUCConfig.TabIndex = 21;
            this.radioButtonUCConfig.TabStop = true;
            this.radioButtonUCConfig.Text = "Get config from UC Server";
            this.radioButtonUCConfig.UseVisualStyleBackColor = true;
            this.radioButtonUCConfig.CheckedChanged += new System.EventHandler(this.radioButtonManualConfig_CheckedChanged);
            // 
            // buttonGetOofs
            // 
            this.buttonGetOofs.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonGetOofs.Enabled = false;
            this.buttonGetOofs.Location = new System.Drawing.Point(375, 393);
            this.buttonGetOofs.Name = "buttonGetOofs";
            this.buttonGetOofs.Size = new System.Drawing.Size(106, 23);
            this.buttonGetOofs.TabIndex = 32;
            this.buttonGetOofs.Text = "Refresh OOFs";
            this.buttonGetOofs.UseVisualStyleBackColor = true;
            this.buttonGetOofs.Click += new System.EventHandler(this.buttonGetOofs_Click);
            // 
            // buttonSyncUsers
            // 
            this.buttonSyncUsers.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonSyncUsers.Enabled = false;
            this.buttonSyncUsers.Location = new System.Drawing.Point(487, 393);
            this.buttonSyncUsers.Name = "buttonSyncUsers";
            this.buttonSyncUsers.Size = new System.Drawing.Size(107, 23);
            this.buttonSyncUsers.TabIndex = 31;
            this.buttonSyncUsers.Text = "Sync users";
            this.buttonSyncUsers.UseVisualStyleBackColor = true;
            this.buttonSyncUsers.Click += new System.EventHandler(this.buttonSyncUsers_Click);
            // 
            // textBoxEwsPassword
            // 
            this.textBoxEwsPassword.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxEwsPassword.Enabled = false;
            this.textBoxEwsPassword.Location = new System.Drawing.Point(412, 175);
            this.textBoxEwsPassword.Name = "textBoxEwsPassword";
            this.textBoxEwsPassword.Size = new System.Drawing.Size(182, 20);
            this.textBoxEwsPassword.TabIndex = 30;
            this.textBoxEwsPassword.UseSystemPasswordChar = true;
            // 
            // textBoxEwsUsername
            // 
            this.textBoxEwsUsername.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxEwsUsername.Enabled = false;
            this.textBoxEwsUsername.Location = new System.Drawing.Point(180, 175);
            this.textBoxEwsUsername.Name = "textBoxEwsUsername";
            this.textBoxEwsUsername.Size = new System.Drawing.Size(226, 20);
            this.textBoxEwsUsername.TabIndex = 29;
            // 
            // textBoxEws
            // 
            this.textBoxEws.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxEws.Enabled = false;
            this.textBoxEws.Location = new System.Drawing.Point(180, 149);
            this.textBoxEws.Name = "textBoxEws";
            this.textBoxEws.Size = new System.Drawing.Size(414, 20);
            this.textBoxEws.TabIndex = 28;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Enabled = false;
            this.label2.Location = new System.Drawing.Point(114, 178);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(36, 13);
            this.label2.TabIndex = 27;
            this.label2.Text = "Login:";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Enabled = false;
            this.label1.Location = new System.Drawing.Point(114, 152);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(60, 13);
            this.label1.TabIndex = 26;
            this.label1.Text = "EWS URL:";
            // 
            // buttonStart
            // 
            this.buttonStart.Location = new System.Drawing.Point(67, 365);
            this.buttonStart.Name = "buttonStart";
            this.buttonStart.Size = new System.Drawing.Size(75, 23);
            this.buttonStart.TabIndex = 25;
            this.buttonStart.Text = "Start";
            this.buttonStart.UseVisualStyleBackColor = true;
            this.buttonStart.Click += new System.EventHandler(this.buttonStart_Click);
            // 
            // tabSubscriptions
            // 
            this.tabSubscriptions.Controls.Add(this.listViewUsers);
            this.tabSubscriptions.Controls.Add(this.buttonAddUser);
            this.tabSubscriptions.Controls.Add(this.textBoxUser);
            this.tabSubscriptions.Controls.Add(this.buttonRemoveUser);
            this.tabSubscriptions.Location = new System.Drawing.Point(4, 22);
            this.tabSubscriptions.Name = "tabSubscriptions";
            this.tabSubscriptions.Padding = new System.Windows.Forms.Padding(3);
            this.tabSubscriptions.Size = new System.Drawing.Size(874, 518);
            this.tabSubscriptions.TabIndex = 1;
            this.tabSubscriptions.Text = "Subscriptions";
            this.tabSubscriptions.UseVisualStyleBackColor = true;
            // 
            // listViewUsers
            // 
            this.listViewUsers.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.listViewUsers.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.usersColumnHeaderUser,
            this.usersColumnHeaderFB,
            this.usersColumnHeaderMsg,
            this.usersCHFrom,
            this.usersCHUntil,
            this.usersCHNextFB,
            this.usersCHNextMsg,
            this.usersCHNextFrom,
            this.usersCHNextUntil});
            this.listViewUsers.Location = new System.Drawing.Point(6, 6);
            this.listViewUsers.Name = "listViewUsers";
            this.listViewUsers.Size = new System.Drawing.Size(845, 468);
            this.listViewUsers.TabIndex = 23;
            this.listViewUsers.UseCompatibleStateImageBehavior = false;
            this.listViewUsers.View = System.Windows.Forms.View.Details;
            this.listViewUsers.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listView_ColumnClick);
            // 
            // usersColumnHeaderUser
            // 
            this.usersColumnHeaderUser.Text = "User";
            // 
            // usersColumnHeaderFB
            // 
            this.usersColumnHeaderFB.Text = "State";
            // 
            // usersColumnHeaderMsg
            // 
            this.usersColumnHeaderMsg.Text = "Message";
            this.usersColumnHeaderMsg.Width = 100;
            // 
            // usersCHFrom
            // 
            this.usersCHFrom.Text = "From";
            this.usersCHFrom.Width = 115;
            // 
            // usersCHUntil
            // 
            this.usersCHUntil.Text = "Until";
            this.usersCHUntil.Width = 115;
            // 
            // usersCHNextFB
            // 
            this.usersCHNextFB.Text = "Next state";
            // 
            // usersCHNextMsg
            // 
            this.usersCHNextMsg.Text = "Next message";
            this.usersCHNextMsg.Width = 100;
            // 
            // usersCHNextFrom
            // 
            this.usersCHNextFrom.Text = "Next from";
            this.usersCHNextFrom.Width = 115;
            // 
            // usersCHNextUntil
            // 
            this.usersCHNextUntil.Text = "Next until";
            this.usersCHNextUntil.Width = 115;
            // 
            // buttonAddUser
            // 
            this.buttonAddUser.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonAddUser.Enabled = false;
            this.buttonAddUser.Location = new System.Drawing.Point(676, 479);
            this.buttonAddUser.Name = "buttonAddUser";
            this.buttonAddUser.Size = new System.Drawing.Size(75, 23);
            this.buttonAddUser.TabIndex = 22;
            this.buttonAddUser.Text = "Add";
            this.buttonAddUser.UseVisualStyleBackColor = true;
            this.buttonAddUser.Click += new System.EventHandler(this.buttonAddUser_Click);
            // 
            // textBoxUser
            // 
            this.textBoxUser.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxUser.Location = new System.Drawing.Point(6, 482);
            this.textBoxUser.Name = "textBoxUser";
            this.textBoxUser.Size = new System.Drawing.Size(664, 20);
            this.textBoxUser.TabIndex = 21;
            // 
            // buttonRemoveUser
            // 
            this.buttonRemoveUser.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonRemoveUser.Enabled = false;
            this.buttonRemoveUser.Location = new System.Drawing.Point(781, 480);
            this.buttonRemoveUser.Name = "buttonRemoveUser";
            this.buttonRemoveUser.Size = new System.Drawing.Size(75, 23);
            this.buttonRemoveUser.TabIndex = 20;
            this.buttonRemoveUser.Text = "Remove";
            this.buttonRemoveUser.UseVisualStyleBackColor = true;
            this.buttonRemoveUser.Click += new System.EventHandler(this.buttonRemoveUser_Click);
            // 
            // tabUsers
            // 
            this.tabUsers.Controls.Add(this.splitContainer3);
            this.tabUsers.Location = new System.Drawing.Point(4, 22);
            this.tabUsers.Name = "tabUsers";
            this.tabUsers.Size = new System.Drawing.Size(874, 518);
            this.tabUsers.TabIndex = 2;
            this.tabUsers.Text = "Users";
            this.tabUsers.UseVisualStyleBackColor = true;
            // 
            // splitContainer3
            // 
            this.splitContainer3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer3.Location = new System.Drawing.Point(0, 0);
            this.splitContainer3.Name = "splitContainer3";
            this.splitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer3.Panel1
            // 
            this.splitContainer3.Panel1.Controls.Add(this.listViewAD);
            // 
            // splitContainer3.Panel2
            // 
            this.splitContainer3.Panel2.Controls.Add(this.listViewUC);
            this.splitContainer3.Size = new System.Drawing.Size(874, 518);
            this.splitContainer3.SplitterDistance = 259;
            this.splitContainer3.TabIndex = 0;
            // 
            // listViewAD
            // 
            this.listViewAD.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeaderDisplayName,
            this.columnHeaderSam,
            this.columnHeaderUPN,
            this.columnHeaderEmail,
            this.columnHeaderDept,
            this.columnHeaderTel,
            this.columnHeaderTel2,
            this.columnHeaderIP,
            this.columnHeaderIP2,
            this.columnHeaderMob,
            this.columnHeaderMob2,
            this.columnHeaderDisabled,
            this.columnHeaderId,
            this.columnHeaderThumbnail});
            this.listViewAD.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listViewAD.FullRowSelect = true;
            this.listViewAD.Location = new System.Drawing.Point(0, 0);
            this.listViewAD.Name = "listViewAD";
            this.listViewAD.Size = new System.Drawing.Size(874, 259);
            this.listViewAD.TabIndex = 22;
            this.listViewAD.UseCompatibleStateImageBehavior = false;
            this.listViewAD.View = System.Windows.Forms.View.Details;
            this.listViewAD.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listView_ColumnClick);
            this.listViewAD.ItemMouseHover += new System.Windows.Forms.ListViewItemMouseHoverEventHandler(this.listViewAD_ItemMouseHover);
            // 
            // columnHeaderDisplayName
            // 
            this.columnHeaderDisplayName.Text = "Display Name";
            this.columnHeaderDisplayName.Width = 80;
            // 
            // columnHeaderSam
            // 
            this.columnHeaderSam.Text = "Sam Account Name";
            // 
            // columnHeaderUPN
            // 
            this.columnHeaderUPN.Text = "User Principal Name";
            // 
            // columnHeaderEmail
            // 
            this.columnHeaderEmail.Text = "Email";
            // 
            // columnHeaderDept
            // 
            this.columnHeaderDept.Text = "Department";
            // 
            // columnHeaderTel
            // 
            this.columnHeaderTel.Text = "Tel";
            // 
            // columnHeaderTel2
            // 
            this.columnHeaderTel2.Text = "Other Tel";
            // 
            // columnHeaderIP
            // 
            this.columnHeaderIP.Text = "IP Phone";
            // 
            // columnHeaderIP2
            // 
            this.columnHeaderIP2.Text = "Other IP Phone";
            // 
            // columnHeaderMob
            // 
            this.columnHeaderMob.Text = "Mobile";
            // 
            // columnHeaderMob2
            // 
            this.columnHeaderMob2.Text = "Other Mobile";
            // 
            // columnHeaderDisabled
            // 
            this.columnHeaderDisabled.Text = "Disabled";
            // 
            // columnHeaderId
            // 
            this.columnHeaderId.Text = "Id";
            // 
            // columnHeaderThumbnail
            // 
            this.columnHeaderThumbnail.Text = "Thumbnail Photo Bytes";
            // 
            // listViewUC
            // 
            this.listViewUC.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeaderName,
            this.columnHeaderShort,
            this.columnHeaderMail,
            this.columnHeaderDep,
            this.columnHeaderDeskDev,
            this.columnHeaderDDI,
            this.columnHeaderSoftDev,
            this.columnHeaderHome,
            this.columnHeaderMobDev,
            this.columnHeaderMobile,
            this.columnHeaderUseXchg,
            this.columnHeaderADSync,
            this.columnHeaderClass,
            this.columnHeaderAD,
            this.columnHeaderUCId,
            this.columnHeaderPhoto});
            this.listViewUC.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listViewUC.FullRowSelect = true;
            this.listViewUC.Location = new System.Drawing.Point(0, 0);
            this.listViewUC.Name = "listViewUC";
            this.listViewUC.Size = new System.Drawing.Size(874, 255);
            this.listViewUC.TabIndex = 23;
            this.listViewUC.UseCompatibleStateImageBehavior = false;
            this.listViewUC.View = System.Windows.Forms.View.Details;
            this.listViewUC.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listView_ColumnClick);
            this.listViewUC.ItemMouseHover += new System.Windows.Forms.ListViewItemMouseHoverEventHandler(this.listViewUC_ItemMouseHover);
            // 
            // columnHeaderName
            // 
            this.columnHeaderName.Text = "Name";
            // 
            // columnHeaderShort
            // 
            this.columnHeaderShort.Text = "Short Name";
            this.columnHeaderShort.Width = 80;
            // 
            // columnHeaderMail
            // 
            this.columnHeaderMail.Text = "Email Address";
            this.columnHeaderMail.Width = 120;
            // 
            // columnHeaderDep
            // 
            this.columnHeaderDep.Text = "Department";
            // 
            // columnHeaderDeskDev
            // 
            this.columnHeaderDeskDev.Text = "Desk Device";
            this.columnHeaderDeskDev.Width = 75;
            // 
            // columnHeaderDDI
            // 
            this.columnHeaderDDI.Text = "DDI";
            // 
            // columnHeaderSoftDev
            // 
            this.columnHeaderSoftDev.Text = "Soft Device";
            // 
            // columnHeaderHome
            // 
            this.columnHeaderHome.Text = "Home";
            // 
            // columnHeaderMobDev
            // 
            this.columnHeaderMobDev.Text = "Mobile Device";
            // 
            // columnHeaderMobile
            // 
            this.columnHeaderMobile.Text = "Mobile";
            // 
            // columnHeaderUseXchg
            // 
            this.columnHeaderUseXchg.Text = "Use Exchange Availability";
            // 
            // columnHeaderADSync
            // 
            this.columnHeaderADSync.Text = "AD Sync";
            // 
            // columnHeaderClass
            // 
            this.columnHeaderClass.Text = "Class Type";
            // 
            // columnHeaderAD
            // 
            this.columnHeaderAD.Text = "AD Key";
            // 
            // columnHeaderUCId
            // 
            this.columnHeaderUCId.Text = "Id";
            // 
            // columnHeaderPhoto
            // 
            this.columnHeaderPhoto.Text = "Photo";
            // 
            // tabAppointments
            // 
            this.tabAppointments.Controls.Add(this.listViewAppts);
            this.tabAppointments.Location = new System.Drawing.Point(4, 22);
            this.tabAppointments.Name = "tabAppointments";
            this.tabAppointments.Size = new System.Drawing.Size(874, 518);
            this.tabAppointments.TabIndex = 3;
            this.tabAppointments.Text = "Appointments";
            this.tabAppointments.UseVisualStyleBackColor = true;
            // 
            // listViewAppts
            // 
            this.listViewAppts.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeaderAppt,
            this.columnHeaderUser,
            this.columnHeaderStart,
            this.columnHeaderEnd,
            this.columnHeaderSubject,
            this.columnHeaderStatus});
            this.listViewAppts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listViewAppts.FullRowSelect = true;
            this.listViewAppts.Location = new System.Drawing.Point(0, 0);
            this.listViewAppts.Name = "listViewAppts";
            this.listViewAppts.Size = new System.Drawing.Size(874, 518);
            this.listViewAppts.TabIndex = 12;
            this.listViewAppts.UseCompatibleStateImageBehavior = false;
            this.listViewAppts.View = System.Windows.Forms.View.Details;
            this.listViewAppts.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listView_ColumnClick);
            // 
            // columnHeaderAppt
            // 
            this.columnHeaderAppt.Text = "Appointment";
            this.columnHeaderAppt.Width = 40;
            // 
            // columnHeaderUser
            // 
            this.columnHeaderUser.Text = "User";
            // 
            // columnHeaderStart
            // 
            this.columnHeaderStart.Text = "Start";
            this.columnHeaderStart.Width = 115;
            // 
            // columnHeaderEnd
            // 
            this.columnHeaderEnd.Text = "End";
            this.columnHeaderEnd.Width = 115;
            // 
            // columnHeaderSubject
            // 
            this.columnHeaderSubject.Text = "Subject";
            // 
            // columnHeaderStatus
            // 
            this.columnHeaderStatus.Text = "Status";
            // 
            // tabAvailability
            // 
            this.tabAvailability.Controls.Add(this.splitContainer1);
            this.tabAvailability.Location = new System.Drawing.Point(4, 22);
            this.tabAvailability.Name = "tabAvailability";
            this.tabAvailability.Size = new System.Drawing.Size(874, 518);
            this.tabAvailability.TabIndex = 4;
            this.tabAvailability.Text = "Availability Schedule";
            this.tabAvailability.UseVisualStyleBackColor = true;
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(0, 0);
            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.listViewAlerts);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.listViewScheduledEvents);
            this.splitContainer1.Size = new System.Drawing.Size(874, 518);
            this.splitContainer1.SplitterDistance = 235;
            this.splitContainer1.TabIndex = 0;
            // 
            // listViewAlerts
            // 
            this.listViewAlerts.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeaderWhen,
            this.columnHeaderEventUser,
            this.columnHeaderIsStart,
            this.columnHeaderSubj,
            this.columnHeaderState});
            this.listViewAlerts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listViewAlerts.FullRowSelect = true;
            this.listViewAlerts.Location = new System.Drawing.Point(0, 0);
            this.listViewAlerts.Name = "listViewAlerts";
            this.listViewAlerts.Size = new System.Drawing.Size(874, 235);
            this.listViewAlerts.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.listViewAlerts.TabIndex = 22;
            this.listViewAlerts.UseCompatibleStateImageBehavior = false;
            this.listViewAlerts.View = System.Windows.Forms.View.Details;
            this.listViewAlerts.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listView_ColumnClick);
            this.listViewAlerts.DoubleClick += new System.EventHandler(this.listViewAlerts_DoubleClick);
            // 
            // columnHeaderWhen
            // 
            this.columnHeaderWhen.Text = "When";
            this.columnHeaderWhen.Width = 115;
            // 
            // columnHeaderEventUser
            // 
            this.columnHeaderEventUser.Text = "User";
            // 
            // columnHeaderIsStart
            // 
            this.columnHeaderIsStart.Text = "Is Start?";
            // 
            // columnHeaderSubj
            // 
            this.columnHeaderSubj.Text = "Subject";
            // 
            // columnHeaderState
            // 
            this.columnHeaderState.Text = "Status";
            // 
            // listViewScheduledEvents
            // 
            this.listViewScheduledEvents.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeaderSchedWhen,
            this.columnHeaderSchedUser,
            this.columnHeaderSchedStart,
            this.columnHeaderSchedSubj,
            this.columnHeaderSchedState});
            this.listViewScheduledEvents.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listViewScheduledEvents.FullRowSelect = true;
            this.listViewScheduledEvents.Location = new System.Drawing.Point(0, 0);
            this.listViewScheduledEvents.Name = "listViewScheduledEvents";
            this.listViewScheduledEvents.Size = new System.Drawing.Size(874, 279);
            this.listViewScheduledEvents.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.listViewScheduledEvents.TabIndex = 23;
            this.listViewScheduledEvents.UseCompatibleStateImageBehavior = false;
            this.listViewScheduledEvents.View = System.Windows.Forms.View.Details;
            this.listViewScheduledEvents.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listView_ColumnClick);
            // 
            // columnHeaderSchedWhen
            // 
            this.columnHeaderSchedWhen.Text = "When";
            this.columnHeaderSchedWhen.Width = 115;
            // 
            // columnHeaderSchedUser
            // 
            this.columnHeaderSchedUser.Text = "User";
            // 
            // columnHeaderSchedStart
            // 
            this.columnHeaderSchedStart.Text = "Is Start?";
            this.columnHeaderSchedStart.Width = 90;
            // 
            // columnHeaderSchedSubj
            // 
            this.columnHeaderSchedSubj.Text = "Subject";
            // 
            // columnHeaderSchedState
            // 
            this.columnHeaderSchedState.Text = "Status";
            // 
            // tabUCEvents
            // 
            this.tabUCEvents.Controls.Add(this.listViewQueueUCEvents);
            this.tabUCEvents.Location = new System.Drawing.Point(4, 22);
            this.tabUCEvents.Name = "tabUCEvents";
            this.tabUCEvents.Size = new System.Drawing.Size(874, 518);
            this.tabUCEvents.TabIndex = 5;
            this.tabUCEvents.Text = "UC Event Queue";
            this.tabUCEvents.UseVisualStyleBackColor = true;
            // 
            // listViewQueueUCEvents
            // 
            this.listViewQueueUCEvents.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1});
            this.listViewQueueUCEvents.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listViewQueueUCEvents.Location = new System.Drawing.Point(0, 0);
            this.listViewQueueUCEvents.Name = "listViewQueueUCEvents";
            this.listViewQueueUCEvents.Size = new System.Drawing.Size(874, 518);
            this.listViewQueueUCEvents.TabIndex = 0;
            this.listViewQueueUCEvents.UseCompatibleStateImageBehavior = false;
            this.listViewQueueUCEvents.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Event";
            this.columnHeader1.Width = 650;
            // 
            // tabDebug
            // 
            this.tabDebug.Controls.Add(this.splitContainer2);
            this.tabDebug.Location = new System.Drawing.Point(4, 22);
            this.tabDebug.Name = "tabDebug";
            this.tabDebug.Size = new System.Drawing.Size(874, 518);
            this.tabDebug.TabIndex = 6;
            this.tabDebug.Text = "Debug Log";
            this.tabDebug.UseVisualStyleBackColor = true;
            // 
            // splitContainer2
            // 
            this.splitContainer2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer2.Location = new System.Drawing.Point(0, 0);
            this.splitContainer2.Name = "splitContainer2";
            this.splitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer2.Panel1
            // 
            this.splitContainer2.Panel1.Controls.Add(this.comboBoxDebugLevel);
            this.splitContainer2.Panel1.Controls.Add(this.label9);
            this.splitContainer2.Panel1.Controls.Add(this.listBoxEvents);
            // 
            // splitContainer2.Panel2
            // 
            this.splitContainer2.Panel2.Controls.Add(this.textBoxSearch);
            this.splitContainer2.Panel2.Controls.Add(this.textBoxEvent);
            this.splitContainer2.Size = new System.Drawing.Size(874, 518);
            this.splitContainer2.SplitterDistance = 353;
            this.splitContainer2.TabIndex = 1;
            // 
            // comboBoxDebugLevel
            // 
            this.comboBoxDebugLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxDebugLevel.FormattingEnabled = true;
            this.comboBoxDebugLevel.Items.AddRange(new object[] {
            "0 - Debug",
            "1 - Info",
            "2 - Changes",
            "3 - Unexpected events",
            "4 - Unhandled exceptions"});
            this.comboBoxDebugLevel.Location = new System.Drawing.Point(149, 3);
            this.comboBoxDebugLevel.Name = "comboBoxDebugLevel";
            this.comboBoxDebugLevel.Size = new System.Drawing.Size(149, 21);
            this.comboBoxDebugLevel.TabIndex = 4;
            this.comboBoxDebugLevel.SelectedIndexChanged += new System.EventHandler(this.comboBoxDebugLevel_SelectedIndexChanged);
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Location = new System.Drawing.Point(3, 6);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(140, 13);
            this.label9.TabIndex = 3;
            this.label9.Text = "Minimum log level to display:";
            // 
            // listBoxEvents
            // 
            this.listBoxEvents.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.listBoxEvents.FormattingEnabled = true;
            this.listBoxEvents.IntegralHeight = false;
            this.listBoxEvents.Location = new System.Drawing.Point(0, 30);
            this.listBoxEvents.Name = "listBoxEvents";
            this.listBoxEvents.Size = new System.Drawing.Size(874, 323);
            this.listBoxEvents.TabIndex = 2;
            this.listBoxEvents.SelectedIndexChanged += new System.EventHandler(this.listBoxEvents_SelectedIndexChanged);
            this.listBoxEvents.DoubleClick += new System.EventHandler(this.listBoxEvents_DoubleClick);
            // 
            // textBoxSearch
            // 
            this.textBoxSearch.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.textBoxSearch.Location = new System.Drawing.Point(0, 141);
            this.textBoxSearch.Name = "textBoxSearch";
            this.textBoxSearch.Size = new System.Drawing.Size(874, 20);
            this.textBoxSearch.TabIndex = 4;
            this.textBoxSearch.TextChanged += new System.EventHandler(this.textBoxSearch_TextChanged);
            this.textBoxSearch.KeyDown += new System.Windows.Forms.KeyEventHandler(this.textBoxSearch_KeyDown);
            // 
            // textBoxEvent
            // 
            this.textBoxEvent.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxEvent.Location = new System.Drawing.Point(0, 2);
            this.textBoxEvent.Multiline = true;
            this.textBoxEvent.Name = "textBoxEvent";
            this.textBoxEvent.Size = new System.Drawing.Size(874, 135);
            this.textBoxEvent.TabIndex = 3;
            // 
            // FormDebug
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(882, 544);
            this.Controls.Add(this.tabControl1);
            this.Name = "FormDebug";
            this.Text = "UC User Sync / Availability Service";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormDebug_FormClosing);
            this.Load += new System.EventHandler(this.FormDebug_Load);
            this.tabControl1.ResumeLayout(false);
            this.tabSettings.ResumeLayout(false);
            this.tabSettings.PerformLayout();
            this.tabSubscriptions.ResumeLayout(false);
            this.tabSubscriptions.PerformLayout();
            this.tabUsers.ResumeLayout(false);
            this.splitContainer3.Panel1.ResumeLayout(false);
            this.splitContainer3.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer3)).EndInit();
            this.splitContainer3.ResumeLayout(false);
            this.tabAppointments.ResumeLayout(false);
            this.tabAvailability.ResumeLayout(false);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.tabUCEvents.ResumeLayout(false);
            this.tabDebug.ResumeLayout(false);
            this.splitContainer2.Panel1.ResumeLayout(false);
            this.splitContainer2.Panel1.PerformLayout();
            this.splitContainer2.Panel2.ResumeLayout(false);
            this.splitContainer2.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer2)).EndInit();
            this.splitContainer2.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabSettings;
        private System.Windows.Forms.TextBox textBoxEwsPassword;
        private System.Windows.Forms.TextBox textBoxEwsUsername;
        private System.Windows.Forms.TextBox textBoxEws;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button buttonStart;
        private System.Windows.Forms.TabPage tabSubscriptions;
        private System.Windows.Forms.ListView listViewUsers;
        private System.Windows.Forms.ColumnHeader usersColumnHeaderUser;
        private System.Windows.Forms.ColumnHeader usersColumnHeaderFB;
        private System.Windows.Forms.Button buttonAddUser;
        private System.Windows.Forms.TextBox textBoxUser;
        private System.Windows.Forms.Button buttonRemoveUser;
        private System.Windows.Forms.TabPage tabUsers;
        private System.Windows.Forms.TabPage tabAppointments;
        private System.Windows.Forms.ListView listViewAppts;
        private System.Windows.Forms.ColumnHeader columnHeaderAppt;
        private System.Windows.Forms.ColumnHeader columnHeaderUser;
        private System.Windows.Forms.ColumnHeader columnHeaderStart;
        private System.Windows.Forms.ColumnHeader columnHeaderEnd;
        private System.Windows.Forms.ColumnHeader columnHeaderSubject;
        private System.Windows.Forms.ColumnHeader columnHeaderStatus;
        private System.Windows.Forms.TabPage tabAvailability;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.ListView listViewAlerts;
        private System.Windows.Forms.ColumnHeader columnHeaderWhen;
        private System.Windows.Forms.ColumnHeader columnHeaderEventUser;
        private System.Windows.Forms.ColumnHeader columnHeaderIsStart;
        private System.Windows.Forms.ColumnHeader columnHeaderSubj;
        private System.Windows.Forms.ColumnHeader columnHeaderState;
        private System.Windows.Forms.ListView listViewScheduledEvents;
        private System.Windows.Forms.ColumnHeader columnHeaderSchedWhen;
        private System.Windows.Forms.ColumnHeader columnHeaderSchedUser;
        private System.Windows.Forms.ColumnHeader columnHeaderSchedStart;
        private System.Windows.Forms.ColumnHeader columnHeaderSchedSubj;
        private System.Windows.Forms.ColumnHeader columnHeaderSchedState;
        private System.Windows.Forms.TabPage tabUCEvents;
        private System.Windows.Forms.TabPage tabDebug;
        private System.Windows.Forms.SplitContainer splitContainer2;
        private System.Windows.Forms.ListBox listBoxEvents;
        private System.Windows.Forms.TextBox textBoxEvent;
        private System.Windows.Forms.ListView listViewQueueUCEvents;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.SplitContainer splitContainer3;
        private System.Windows.Forms.ListView listViewAD;
        private System.Windows.Forms.ColumnHeader columnHeaderDisplayName;
        private System.Windows.Forms.ColumnHeader columnHeaderSam;
        private System.Windows.Forms.ColumnHeader columnHeaderEmail;
        private System.Windows.Forms.ColumnHeader columnHeaderTel;
        private System.Windows.Forms.ListView listViewUC;
        private System.Windows.Forms.ColumnHeader columnHeaderShort;
        private System.Windows.Forms.ColumnHeader columnHeaderName;
        private System.Windows.Forms.ColumnHeader columnHeaderMail;
        private System.Windows.Forms.ColumnHeader columnHeaderDeskDev;
        private System.Windows.Forms.ColumnHeader columnHeaderUPN;
        private System.Windows.Forms.Button buttonSyncUsers;
        private System.Windows.Forms.Button buttonGetOofs;
        private System.Windows.Forms.RadioButton radioButtonManualConfig;
        private System.Windows.Forms.RadioButton radioButtonUCConfig;
        private System.Windows.Forms.TextBox textBoxADPass;
        private System.Windows.Forms.TextBox textBoxADUser;
        private System.Windows.Forms.TextBox textBoxADDomain;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.CheckBox checkBoxEnableADSync;
        private System.Windows.Forms.CheckBox checkBoxEnableAvailability;
        private System.Windows.Forms.CheckBox checkBoxADUCDelete;
        private System.Windows.Forms.TextBox textBoxSearch;
        private System.Windows.Forms.TextBox textBoxUCServer;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ColumnHeader usersColumnHeaderMsg;
        private System.Windows.Forms.CheckBox checkBoxSetADTel;
        private System.Windows.Forms.Button buttonRefreshAvailability;
        private System.Windows.Forms.Button buttonGetAppointments;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.TextBox textBoxTestUser;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.TextBox textBoxTestResult;
        private System.Windows.Forms.Label labelUCState;
        private System.Windows.Forms.ColumnHeader columnHeaderId;
        private System.Windows.Forms.ColumnHeader columnHeaderDept;
        private System.Windows.Forms.ColumnHeader columnHeaderMob;
        private System.Windows.Forms.ColumnHeader columnHeaderMob2;
        private System.Windows.Forms.ColumnHeader columnHeaderIP;
        private System.Windows.Forms.ColumnHeader columnHeaderTel2;
        private System.Windows.Forms.ColumnHeader columnHeaderIP2;
        private System.Windows.Forms.ColumnHeader columnHeaderDisabled;
        private System.Windows.Forms.ColumnHeader columnHeaderDDI;
        private System.Windows.Forms.ColumnHeader columnHeaderSoftDev;
        private System.Windows.Forms.ColumnHeader columnHeaderHome;
        private System.Windows.Forms.ColumnHeader columnHeaderMobDev;
        private System.Windows.Forms.ColumnHeader columnHeaderMobile;
        private System.Windows.Forms.ColumnHeader columnHeaderAD;
        private System.Windows.Forms.ColumnHeader columnHeaderClass;
        private System.Windows.Forms.ColumnHeader columnHeaderDep;
        private System.Windows.Forms.ColumnHeader columnHeaderUCId;
        private System.Windows.Forms.ColumnHeader columnHeaderUseXchg;
        private System.Windows.Forms.ColumnHeader columnHeaderADSync;
        private System.Windows.Forms.ComboBox comboBoxDebugLevel;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.ColumnHeader usersCHFrom;
        private System.Windows.Forms.ColumnHeader usersCHUntil;
        private System.Windows.Forms.ColumnHeader usersCHNextFB;
        private System.Windows.Forms.ColumnHeader usersCHNextMsg;
        private System.Windows.Forms.ColumnHeader usersCHNextFrom;
        private System.Windows.Forms.ColumnHeader usersCHNextUntil;
        private System.Windows.Forms.CheckBox checkBoxADAzure;
        private System.Windows.Forms.TextBox textBoxADGroup;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.TextBox textBoxADContainer;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.CheckBox checkBoxPhotos;
        private System.Windows.Forms.TextBox textBoxADPhotoPath;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.ColumnHeader columnHeaderThumbnail;
        private System.Windows.Forms.ColumnHeader columnHeaderPhoto;
    }
}
