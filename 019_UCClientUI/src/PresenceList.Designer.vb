Partial Class PresenceList
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PresenceList))
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Grid = New System.Windows.Forms.DataGridView()
        Me.Toolbar = New System.Windows.Forms.ToolStrip()
        Me.tsLabel = New System.Windows.Forms.ToolStripLabel()
        Me.tsSearch = New System.Windows.Forms.ToolStripTextBox()
        Me.tsAdd = New System.Windows.Forms.ToolStripButton()
        Me.tsRemove = New System.Windows.Forms.ToolStripButton()
        Me.tsView = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewCombined = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewExts = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewUsers = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewCustom = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BottomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupByToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGroupDept = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGroupDirection = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGroupState = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGroupUserState = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGroupAvailability = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGroupAgentState = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGroupEquipment = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGroupLocation = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuGroupNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.SortByToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSortTel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSortName = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSortDept = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSortDirection = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSortState = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSortUserState = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSortAvailability = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSortLocation = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSortAgentState = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSortEquipment = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuMakeCall = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTransfer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHistory = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSendMsg = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSendEmail = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowMap = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlPeer = New System.Windows.Forms.Panel()
        Me.picVM = New System.Windows.Forms.Label()
        Me.lblForward = New System.Windows.Forms.Label()
        Me.picForward = New System.Windows.Forms.Label()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.lblBorder2 = New System.Windows.Forms.Label()
        Me.picDirection = New System.Windows.Forms.Label()
        Me.lblDept = New System.Windows.Forms.Label()
        Me.tsActions = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.tsMakeCall = New System.Windows.Forms.ToolStripButton()
        Me.tsTransfer = New System.Windows.Forms.ToolStripButton()
        Me.tsSendMsg = New System.Windows.Forms.ToolStripButton()
        Me.lblCurrentTel = New System.Windows.Forms.Label()
        Me.lblContact = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblBorder = New System.Windows.Forms.Label()
        Me.btnDial = New System.Windows.Forms.Button()
        Me.mnuColumns = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.pnlTransparent = New Global.UCClientUI.ctlTransparent()
        Me.colGroup = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPhoto = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colPicture = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colCurrentTel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDepartment = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDirection = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAvailability = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDDI = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMobile = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEmail = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUserState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAgentState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMessageState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDndState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colForwardState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colContactState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLocation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEquipment = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMessage = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Toolbar.SuspendLayout()
        Me.mnuContext.SuspendLayout()
        Me.pnlPeer.SuspendLayout()
        Me.tsActions.SuspendLayout()
        Me.SuspendLayout()
        '
        'Grid
        '
        Me.Grid.AllowUserToAddRows = False
        Me.Grid.AllowUserToDeleteRows = False
        Me.Grid.AllowUserToOrderColumns = True
        Me.Grid.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Grid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.Grid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Grid.BackgroundColor = System.Drawing.Color.White
        Me.Grid.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Grid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Grid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.Grid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.Grid.ColumnHeadersHeight = 25
        Me.Grid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colGroup, Me.colPhoto, Me.colPicture, Me.colCurrentTel, Me.colName, Me.colDepartment, Me.colState, Me.colDirection, Me.colAvailability, Me.colDDI, Me.colMobile, Me.colEmail, Me.colUserState, Me.colAgentState, Me.colMessageState, Me.colDndState, Me.colForwardState, Me.colContactState, Me.colLocation, Me.colEquipment, Me.colMessage})
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(245, Byte), Integer))
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Grid.DefaultCellStyle = DataGridViewCellStyle6
        Me.Grid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.Grid.Location = New System.Drawing.Point(0, 31)
        Me.Grid.MultiSelect = False
        Me.Grid.Name = "Grid"
        Me.Grid.ReadOnly = True
        Me.Grid.RowHeadersVisible = False
        Me.Grid.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Grid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Grid.ShowCellErrors = False
        Me.Grid.ShowRowErrors = False
        Me.Grid.Size = New System.Drawing.Size(458, 189)
        Me.Grid.StandardTab = True
        Me.Grid.TabIndex = 10
        '
        'Toolbar
        '
        Me.Toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsLabel, Me.tsSearch, Me.tsAdd, Me.tsRemove, Me.tsView})
        Me.Toolbar.Location = New System.Drawing.Point(0, 0)
        Me.Toolbar.Name = "Toolbar"
        Me.Toolbar.Size = New System.Drawing.Size(458, 27)
        Me.Toolbar.Stretch = True
        Me.Toolbar.TabIndex = 11
        '
        'tsLabel
        '
        Me.tsLabel.AutoSize = False
        Me.tsLabel.Name = "tsLabel"
        Me.tsLabel.Size = New System.Drawing.Size(2, 24)
        '
        'tsSearch
        '
        Me.tsSearch.AutoSize = False
        Me.tsSearch.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsSearch.ForeColor = System.Drawing.Color.LightGray
        Me.tsSearch.Name = "tsSearch"
        Me.tsSearch.Size = New System.Drawing.Size(328, 23)
        Me.tsSearch.Text = "(Enter search text or number to dial)"
        '
        'tsAdd
        '
        Me.tsAdd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsAdd.Image = My.Resources.Resources.PeerAdd16
        Me.tsAdd.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsAdd.Name = "tsAdd"
        Me.tsAdd.Size = New System.Drawing.Size(23, 24)
        Me.tsAdd.ToolTipText = "Add"
        '
        'tsRemove
        '
        Me.tsRemove.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsRemove.Image = My.Resources.Resources.PeerRemove16
        Me.tsRemove.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsRemove.Name = "tsRemove"
        Me.tsRemove.Size = New System.Drawing.Size(23, 24)
        Me.tsRemove.ToolTipText = "Remove"
        '
        'tsView
        '
        Me.tsView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuView, Me.GroupByToolStripMenuItem, Me.SortByToolStripMenuItem})
        Me.tsView.Image = My.Resources.Resources.PresenceView16
        Me.tsView.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsView.Name = "tsView"
        Me.tsView.Size = New System.Drawing.Size(29, 24)
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuViewCombined, Me.mnuViewExts, Me.mnuViewUsers, Me.mnuViewCustom, Me.ToolStripSeparator1, Me.BottomToolStripMenuItem})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(123, 22)
        Me.mnuView.Text = "&View"
        '
        'mnuViewCombined
        '
        Me.mnuViewCombined.Name = "mnuViewCombined"
        Me.mnuViewCombined.Size = New System.Drawing.Size(146, 22)
        Me.mnuViewCombined.Text = "Com&bined"
        Me.mnuViewCombined.Visible = False
        '
        'mnuViewExts
        '
        Me.mnuViewExts.Checked = True
        Me.mnuViewExts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewExts.Name = "mnuViewExts"
        Me.mnuViewExts.Size = New System.Drawing.Size(146, 22)
        Me.mnuViewExts.Text = "&Extensions"
        '
        'mnuViewUsers
        '
        Me.mnuViewUsers.Name = "mnuViewUsers"
        Me.mnuViewUsers.Size = New System.Drawing.Size(146, 22)
        Me.mnuViewUsers.Text = "&Users"
        '
        'mnuViewCustom
        '
        Me.mnuViewCustom.Name = "mnuViewCustom"
        Me.mnuViewCustom.Size = New System.Drawing.Size(146, 22)
        Me.mnuViewCustom.Text = "&Customized"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(143, 6)
        '
        'BottomToolStripMenuItem
        '
        Me.BottomToolStripMenuItem.Name = "BottomToolStripMenuItem"
        Me.BottomToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.BottomToolStripMenuItem.Text = "&Bottom panel"
        '
        'GroupByToolStripMenuItem
        '
        Me.GroupByToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuGroupDept, Me.mnuGroupDirection, Me.mnuGroupState, Me.mnuGroupUserState, Me.mnuGroupAvailability, Me.mnuGroupAgentState, Me.mnuGroupEquipment, Me.mnuGroupLocation, Me.ToolStripMenuItem1, Me.mnuGroupNone})
        Me.GroupByToolStripMenuItem.Name = "GroupByToolStripMenuItem"
        Me.GroupByToolStripMenuItem.Size = New System.Drawing.Size(123, 22)
        Me.GroupByToolStripMenuItem.Text = "&Group by"
        '
        'mnuGroupDept
        '
        Me.mnuGroupDept.Name = "mnuGroupDept"
        Me.mnuGroupDept.Size = New System.Drawing.Size(137, 22)
        Me.mnuGroupDept.Tag = "colDepartment"
        Me.mnuGroupDept.Text = "&Department"
        '
        'mnuGroupDirection
        '
        Me.mnuGroupDirection.Name = "mnuGroupDirection"
        Me.mnuGroupDirection.Size = New System.Drawing.Size(137, 22)
        Me.mnuGroupDirection.Tag = "colDirection"
        Me.mnuGroupDirection.Text = "Di&rection"
        '
        'mnuGroupState
        '
        Me.mnuGroupState.Name = "mnuGroupState"
        Me.mnuGroupState.Size = New System.Drawing.Size(137, 22)
        Me.mnuGroupState.Tag = "colState"
        Me.mnuGroupState.Text = "&State"
        '
        'mnuGroupUserState
        '
        Me.mnuGroupUserState.Name = "mnuGroupUserState"
        Me.mnuGroupUserState.Size = New System.Drawing.Size(137, 22)
        Me.mnuGroupUserState.Tag = "colUserState"
        Me.mnuGroupUserState.Text = "&User state"
        '
        'mnuGroupAvailability
        '
        Me.mnuGroupAvailability.Name = "mnuGroupAvailability"
        Me.mnuGroupAvailability.Size = New System.Drawing.Size(137, 22)
        Me.mnuGroupAvailability.Tag = "colAvailability"
        Me.mnuGroupAvailability.Text = "&Availability"
        '
        'mnuGroupAgentState
        '
        Me.mnuGroupAgentState.Name = "mnuGroupAgentState"
        Me.mnuGroupAgentState.Size = New System.Drawing.Size(137, 22)
        Me.mnuGroupAgentState.Tag = "colAgentState"
        Me.mnuGroupAgentState.Text = "&Agent state"
        '
        'mnuGroupLocation
        '
        Me.mnuGroupLocation.Name = "mnuGroupLocation"
        Me.mnuGroupLocation.Size = New System.Drawing.Size(137, 22)
        Me.mnuGroupLocation.Tag = "colLocation"
        Me.mnuGroupLocation.Text = "&Location"
        '
        'mnuGroupEquipment
        '
        Me.mnuGroupEquipment.Name = "mnuGroupEquipment"
        Me.mnuGroupEquipment.Size = New System.Drawing.Size(137, 22)
        Me.mnuGroupEquipment.Tag = "colEquipment"
        Me.mnuGroupEquipment.Text = "&Site"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(134, 6)
        '
        'mnuGroupNone
        '
        Me.mnuGroupNone.Checked = True
        Me.mnuGroupNone.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuGroupNone.Name = "mnuGroupNone"
        Me.mnuGroupNone.Size = New System.Drawing.Size(137, 22)
        Me.mnuGroupNone.Tag = "colNone"
        Me.mnuGroupNone.Text = "&None"
        '
        'SortByToolStripMenuItem
        '
        Me.SortByToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSortTel, Me.mnuSortName, Me.mnuSortDept, Me.mnuSortDirection, Me.mnuSortState, Me.mnuSortUserState, Me.mnuSortAvailability, Me.mnuSortLocation, Me.mnuSortAgentState, Me.mnuSortEquipment})
        Me.SortByToolStripMenuItem.Name = "SortByToolStripMenuItem"
        Me.SortByToolStripMenuItem.Size = New System.Drawing.Size(123, 22)
        Me.SortByToolStripMenuItem.Tag = "colSort"
        Me.SortByToolStripMenuItem.Text = "&Sort by"
        '
        'mnuSortTel
        '
        Me.mnuSortTel.Checked = True
        Me.mnuSortTel.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuSortTel.Name = "mnuSortTel"
        Me.mnuSortTel.Size = New System.Drawing.Size(137, 22)
        Me.mnuSortTel.Tag = "colCurrentTel"
        Me.mnuSortTel.Text = "&Telephone"
        '
        'mnuSortName
        '
        Me.mnuSortName.Name = "mnuSortName"
        Me.mnuSortName.Size = New System.Drawing.Size(137, 22)
        Me.mnuSortName.Tag = "colName"
        Me.mnuSortName.Text = "&Name"
        '
        'mnuSortDept
        '
        Me.mnuSortDept.Name = "mnuSortDept"
        Me.mnuSortDept.Size = New System.Drawing.Size(137, 22)
        Me.mnuSortDept.Tag = "colDepartment"
        Me.mnuSortDept.Text = "&Department"
        '
        'mnuSortDirection
        '
        Me.mnuSortDirection.Name = "mnuSortDirection"
        Me.mnuSortDirection.Size = New System.Drawing.Size(137, 22)
        Me.mnuSortDirection.Tag = "colDirection"
        Me.mnuSortDirection.Text = "Di&rection"
        '
        'mnuSortState
        '
        Me.mnuSortState.Name = "mnuSortState"
        Me.mnuSortState.Size = New System.Drawing.Size(137, 22)
        Me.mnuSortState.Tag = "colState"
        Me.mnuSortState.Text = "&State"
        '
        'mnuSortUserState
        '
        Me.mnuSortUserState.Name = "mnuSortUserState"
        Me.mnuSortUserState.Size = New System.Drawing.Size(137, 22)
        Me.mnuSortUserState.Tag = "colUserState"
        Me.mnuSortUserState.Text = "&User state"
        '
        'mnuSortAvailability
        '
        Me.mnuSortAvailability.Name = "mnuSortAvailability"
        Me.mnuSortAvailability.Size = New System.Drawing.Size(137, 22)
        Me.mnuSortAvailability.Tag = "colAvailability"
        Me.mnuSortAvailability.Text = "&Availability"
        '
        'mnuSortLocation
        '
        Me.mnuSortLocation.Name = "mnuSortLocation"
        Me.mnuSortLocation.Size = New System.Drawing.Size(137, 22)
        Me.mnuSortLocation.Tag = "colLocation"
        Me.mnuSortLocation.Text = "&Location"
        '
        'mnuSortAgentState
        '
        Me.mnuSortAgentState.Name = "mnuSortAgentState"
        Me.mnuSortAgentState.Size = New System.Drawing.Size(137, 22)
        Me.mnuSortAgentState.Tag = "colAgentState"
        Me.mnuSortAgentState.Text = "&Agent state"
        '
        'mnuSortEquipment
        '
        Me.mnuSortEquipment.Name = "mnuSortEquipment"
        Me.mnuSortEquipment.Size = New System.Drawing.Size(137, 22)
        Me.mnuSortEquipment.Tag = "colEquipment"
        Me.mnuSortEquipment.Text = "&Site"
        '
        'mnuContext
        '
        Me.mnuContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMakeCall, Me.mnuTransfer, Me.mnuHistory, Me.mnuSendMsg, Me.mnuSendEmail, Me.mnuShowMap})
        Me.mnuContext.Name = "mnuContext"
        Me.mnuContext.Size = New System.Drawing.Size(150, 136)
        '
        'mnuMakeCall
        '
        Me.mnuMakeCall.Image = My.Resources.Resources.MakeCall16
        Me.mnuMakeCall.Name = "mnuMakeCall"
        Me.mnuMakeCall.Size = New System.Drawing.Size(149, 22)
        Me.mnuMakeCall.Text = "Make call"
        '
        'mnuTransfer
        '
        Me.mnuTransfer.Image = My.Resources.Resources.Transfer16
        Me.mnuTransfer.Name = "mnuTransfer"
        Me.mnuTransfer.Size = New System.Drawing.Size(149, 22)
        Me.mnuTransfer.Text = "Transfer"
        '
        'mnuHistory
        '
        Me.mnuHistory.Image = My.Resources.Resources.CallHistory16
        Me.mnuHistory.Name = "mnuHistory"
        Me.mnuHistory.Size = New System.Drawing.Size(149, 22)
        Me.mnuHistory.Text = "Call History"
        Me.mnuHistory.Visible = False
        '
        'mnuSendMsg
        '
        Me.mnuSendMsg.Image = My.Resources.Resources.Message16
        Me.mnuSendMsg.Name = "mnuSendMsg"
        Me.mnuSendMsg.Size = New System.Drawing.Size(149, 22)
        Me.mnuSendMsg.Text = "Send Message"
        Me.mnuSendMsg.Visible = False
        '
        'mnuSendEmail
        '
        Me.mnuSendEmail.Image = My.Resources.Resources.Email16
        Me.mnuSendEmail.Name = "mnuSendEmail"
        Me.mnuSendEmail.Size = New System.Drawing.Size(149, 22)
        Me.mnuSendEmail.Text = "Send Email"
        '
        'mnuShowMap
        '
        Me.mnuShowMap.Image = My.Resources.Resources.Locate16
        Me.mnuShowMap.Name = "mnuShowMap"
        Me.mnuShowMap.Size = New System.Drawing.Size(149, 22)
        Me.mnuShowMap.Tag = "MAP"
        Me.mnuShowMap.Text = "Show on &map"
        Me.mnuShowMap.Visible = False
        '
        'pnlPeer
        '
        Me.pnlPeer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPeer.BackgroundImage = My.Resources.Resources.PresencePanel
        Me.pnlPeer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlPeer.Controls.Add(Me.picVM)
        Me.pnlPeer.Controls.Add(Me.lblForward)
        Me.pnlPeer.Controls.Add(Me.picForward)
        Me.pnlPeer.Controls.Add(Me.lblMessage)
        Me.pnlPeer.Controls.Add(Me.lblBorder2)
        Me.pnlPeer.Controls.Add(Me.picDirection)
        Me.pnlPeer.Controls.Add(Me.lblDept)
        Me.pnlPeer.Controls.Add(Me.tsActions)
        Me.pnlPeer.Controls.Add(Me.lblCurrentTel)
        Me.pnlPeer.Controls.Add(Me.lblContact)
        Me.pnlPeer.Controls.Add(Me.lblName)
        Me.pnlPeer.Controls.Add(Me.lblBorder)
        Me.pnlPeer.Location = New System.Drawing.Point(-1, 219)
        Me.pnlPeer.Name = "pnlPeer"
        Me.pnlPeer.Size = New System.Drawing.Size(461, 115)
        Me.pnlPeer.TabIndex = 12
        '
        'picVM
        '
        Me.picVM.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picVM.AutoEllipsis = True
        Me.picVM.BackColor = System.Drawing.Color.Transparent
        Me.picVM.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picVM.Image = My.Resources.Resources.MailOn
        Me.picVM.Location = New System.Drawing.Point(432, 8)
        Me.picVM.Name = "picVM"
        Me.picVM.Size = New System.Drawing.Size(19, 18)
        Me.picVM.TabIndex = 19
        Me.picVM.Visible = False
        '
        'lblForward
        '
        Me.lblForward.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblForward.AutoEllipsis = True
        Me.lblForward.AutoSize = True
        Me.lblForward.BackColor = System.Drawing.Color.Transparent
        Me.lblForward.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblForward.Location = New System.Drawing.Point(30, 51)
        Me.lblForward.Name = "lblForward"
        Me.lblForward.Size = New System.Drawing.Size(0, 15)
        Me.lblForward.TabIndex = 11
        '
        'picForward
        '
        Me.picForward.AutoEllipsis = True
        Me.picForward.BackColor = System.Drawing.Color.Transparent
        Me.picForward.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picForward.Location = New System.Drawing.Point(7, 51)
        Me.picForward.Name = "picForward"
        Me.picForward.Size = New System.Drawing.Size(19, 18)
        Me.picForward.TabIndex = 10
        '
        'lblMessage
        '
        Me.lblMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.AutoEllipsis = True
        Me.lblMessage.BackColor = System.Drawing.Color.Transparent
        Me.lblMessage.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(59, 51)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(381, 21)
        Me.lblMessage.TabIndex = 9
        '
        'lblBorder2
        '
        Me.lblBorder2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBorder2.AutoEllipsis = True
        Me.lblBorder2.BackColor = System.Drawing.Color.Gray
        Me.lblBorder2.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBorder2.Location = New System.Drawing.Point(456, 0)
        Me.lblBorder2.Name = "lblBorder2"
        Me.lblBorder2.Size = New System.Drawing.Size(1, 113)
        Me.lblBorder2.TabIndex = 8
        '
        'picDirection
        '
        Me.picDirection.AutoEllipsis = True
        Me.picDirection.BackColor = System.Drawing.Color.Transparent
        Me.picDirection.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picDirection.Location = New System.Drawing.Point(7, 30)
        Me.picDirection.Name = "picDirection"
        Me.picDirection.Size = New System.Drawing.Size(19, 18)
        Me.picDirection.TabIndex = 7
        '
        'lblDept
        '
        Me.lblDept.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDept.AutoEllipsis = True
        Me.lblDept.AutoSize = True
        Me.lblDept.BackColor = System.Drawing.Color.Transparent
        Me.lblDept.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDept.Location = New System.Drawing.Point(114, 9)
        Me.lblDept.Name = "lblDept"
        Me.lblDept.Size = New System.Drawing.Size(0, 15)
        Me.lblDept.TabIndex = 6
        '
        'tsActions
        '
        Me.tsActions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tsActions.AutoSize = False
        Me.tsActions.Dock = System.Windows.Forms.DockStyle.None
        Me.tsActions.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsActions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.tsMakeCall, Me.tsTransfer, Me.tsSendMsg})
        Me.tsActions.Location = New System.Drawing.Point(0, 78)
        Me.tsActions.Name = "tsActions"
        Me.tsActions.Size = New System.Drawing.Size(460, 29)
        Me.tsActions.Stretch = True
        Me.tsActions.TabIndex = 4
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.AutoSize = False
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(1, 22)
        '
        'tsMakeCall
        '
        Me.tsMakeCall.AutoSize = False
        Me.tsMakeCall.Image = My.Resources.Resources.MakeCall16
        Me.tsMakeCall.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsMakeCall.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsMakeCall.Name = "tsMakeCall"
        Me.tsMakeCall.Size = New System.Drawing.Size(80, 22)
        Me.tsMakeCall.Text = "Make call"
        '
        'tsTransfer
        '
        Me.tsTransfer.Image = My.Resources.Resources.Transfer16
        Me.tsTransfer.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsTransfer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsTransfer.Name = "tsTransfer"
        Me.tsTransfer.Size = New System.Drawing.Size(69, 26)
        Me.tsTransfer.Text = "Transfer"
        '
        'tsSendMsg
        '
        Me.tsSendMsg.Image = My.Resources.Resources.Message16
        Me.tsSendMsg.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsSendMsg.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsSendMsg.Name = "tsSendMsg"
        Me.tsSendMsg.Size = New System.Drawing.Size(102, 26)
        Me.tsSendMsg.Text = "Send message"
        Me.tsSendMsg.Visible = False
        '
        'lblCurrentTel
        '
        Me.lblCurrentTel.AutoSize = True
        Me.lblCurrentTel.BackColor = System.Drawing.Color.Transparent
        Me.lblCurrentTel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrentTel.Location = New System.Drawing.Point(7, 9)
        Me.lblCurrentTel.Name = "lblCurrentTel"
        Me.lblCurrentTel.Size = New System.Drawing.Size(0, 15)
        Me.lblCurrentTel.TabIndex = 2
        Me.lblCurrentTel.TabStop = True
        '
        'lblContact
        '
        Me.lblContact.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblContact.AutoEllipsis = True
        Me.lblContact.BackColor = System.Drawing.Color.Transparent
        Me.lblContact.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblContact.Location = New System.Drawing.Point(30, 30)
        Me.lblContact.Name = "lblContact"
        Me.lblContact.Size = New System.Drawing.Size(411, 21)
        Me.lblContact.TabIndex = 1
        '
        'lblName
        '
        Me.lblName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblName.AutoEllipsis = True
        Me.lblName.AutoSize = True
        Me.lblName.BackColor = System.Drawing.Color.Transparent
        Me.lblName.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.Location = New System.Drawing.Point(56, 9)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(0, 15)
        Me.lblName.TabIndex = 0
        '
        'lblBorder
        '
        Me.lblBorder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBorder.AutoEllipsis = True
        Me.lblBorder.BackColor = System.Drawing.Color.Gray
        Me.lblBorder.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBorder.Location = New System.Drawing.Point(0, 77)
        Me.lblBorder.Name = "lblBorder"
        Me.lblBorder.Size = New System.Drawing.Size(460, 1)
        Me.lblBorder.TabIndex = 5
        '
        'btnDial
        '
        Me.btnDial.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnDial.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDial.Image = My.Resources.Resources.Dial16
        Me.btnDial.Location = New System.Drawing.Point(309, 3)
        Me.btnDial.Name = "btnDial"
        Me.btnDial.Size = New System.Drawing.Size(21, 21)
        Me.btnDial.TabIndex = 19
        Me.btnDial.UseVisualStyleBackColor = True
        Me.btnDial.Visible = False
        '
        'mnuColumns
        '
        Me.mnuColumns.Name = "mnuContext"
        Me.mnuColumns.Size = New System.Drawing.Size(61, 4)
        '
        'pnlTransparent
        '
        Me.pnlTransparent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTransparent.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(234, Byte), Integer))
        Me.pnlTransparent.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.pnlTransparent.ForeColor = System.Drawing.Color.Black
        Me.pnlTransparent.Location = New System.Drawing.Point(1, 233)
        Me.pnlTransparent.Name = "pnlTransparent"
        Me.pnlTransparent.ShowLine = False
        Me.pnlTransparent.Size = New System.Drawing.Size(456, 67)
        Me.pnlTransparent.TabIndex = 18
        Me.pnlTransparent.Visible = False
        '
        'colGroup
        '
        Me.colGroup.HeaderText = ""
        Me.colGroup.Name = "colGroup"
        Me.colGroup.ReadOnly = True
        Me.colGroup.Visible = False
        '
        'colPhoto
        '
        Me.colPhoto.DataPropertyName = "Photo"
        Me.colPhoto.HeaderText = ""
        Me.colPhoto.Name = "colPhoto"
        Me.colPhoto.ReadOnly = True
        Me.colPhoto.Visible = False
        Me.colPhoto.Width = 40
        '
        'colPicture
        '
        Me.colPicture.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colPicture.DataPropertyName = "Picture"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.BottomLeft
        DataGridViewCellStyle2.NullValue = resources.GetObject("DataGridViewCellStyle2.NullValue")
        Me.colPicture.DefaultCellStyle = DataGridViewCellStyle2
        Me.colPicture.HeaderText = ""
        Me.colPicture.Name = "colPicture"
        Me.colPicture.ReadOnly = True
        Me.colPicture.Width = 32
        '
        'colCurrentTel
        '
        Me.colCurrentTel.DataPropertyName = "CurrentTel"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.colCurrentTel.DefaultCellStyle = DataGridViewCellStyle3
        Me.colCurrentTel.HeaderText = "Telephone"
        Me.colCurrentTel.Name = "colCurrentTel"
        Me.colCurrentTel.ReadOnly = True
        Me.colCurrentTel.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colCurrentTel.Width = 65
        '
        'colName
        '
        Me.colName.DataPropertyName = "Name"
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        Me.colName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colName.Width = 110
        '
        'colDepartment
        '
        Me.colDepartment.DataPropertyName = "Department"
        Me.colDepartment.HeaderText = "Department"
        Me.colDepartment.Name = "colDepartment"
        Me.colDepartment.ReadOnly = True
        Me.colDepartment.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colDepartment.Width = 80
        '
        'colState
        '
        Me.colState.DataPropertyName = "State"
        Me.colState.HeaderText = "State"
        Me.colState.Name = "colState"
        Me.colState.ReadOnly = True
        Me.colState.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colState.Width = 60
        '
        'colDirection
        '
        Me.colDirection.DataPropertyName = "DirectionState"
        Me.colDirection.HeaderText = "Direction"
        Me.colDirection.Name = "colDirection"
        Me.colDirection.ReadOnly = True
        Me.colDirection.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colDirection.Width = 60
        '
        'colAvailability
        '
        Me.colAvailability.DataPropertyName = "Availability"
        Me.colAvailability.HeaderText = "Availability"
        Me.colAvailability.Name = "colAvailability"
        Me.colAvailability.ReadOnly = True
        Me.colAvailability.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'colDDI
        '
        Me.colDDI.DataPropertyName = "DDI"
        Me.colDDI.HeaderText = "DDI"
        Me.colDDI.Name = "colDDI"
        Me.colDDI.ReadOnly = True
        Me.colDDI.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'colMobile
        '
        Me.colMobile.DataPropertyName = "Mobile"
        Me.colMobile.HeaderText = "Mobile"
        Me.colMobile.Name = "colMobile"
        Me.colMobile.ReadOnly = True
        Me.colMobile.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'colEmail
        '
        Me.colEmail.DataPropertyName = "Email"
        Me.colEmail.HeaderText = "Email"
        Me.colEmail.Name = "colEmail"
        Me.colEmail.ReadOnly = True
        Me.colEmail.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'colUserState
        '
        Me.colUserState.DataPropertyName = "UserState"
        Me.colUserState.HeaderText = "User state"
        Me.colUserState.Name = "colUserState"
        Me.colUserState.ReadOnly = True
        Me.colUserState.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'colAgentState
        '
        Me.colAgentState.DataPropertyName = "AgentState"
        Me.colAgentState.HeaderText = "Agent state"
        Me.colAgentState.Name = "colAgentState"
        Me.colAgentState.ReadOnly = True
        Me.colAgentState.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'colMessageState
        '
        Me.colMessageState.DataPropertyName = "MessageState"
        Me.colMessageState.HeaderText = "Voice mail"
        Me.colMessageState.Name = "colMessageState"
        Me.colMessageState.ReadOnly = True
        Me.colMessageState.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'colDndState
        '
        Me.colDndState.DataPropertyName = "DndState"
        Me.colDndState.HeaderText = "DND"
        Me.colDndState.Name = "colDndState"
        Me.colDndState.ReadOnly = True
        Me.colDndState.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'colForwardState
        '
        Me.colForwardState.DataPropertyName = "ForwardState"
        Me.colForwardState.HeaderText = "Forward"
        Me.colForwardState.Name = "colForwardState"
        Me.colForwardState.ReadOnly = True
        '
        'colContactState
        '
        Me.colContactState.DataPropertyName = "ContactState"
        Me.colContactState.HeaderText = "Contact"
        Me.colContactState.Name = "colContactState"
        Me.colContactState.ReadOnly = True
        Me.colContactState.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colContactState.Width = 140
        '
        'colLocation
        '
        Me.colLocation.DataPropertyName = "Location"
        Me.colLocation.HeaderText = "Location"
        Me.colLocation.Name = "colLocation"
        Me.colLocation.ReadOnly = True
        Me.colLocation.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colLocation.Width = 250
        '
        'colEquipment
        '
        Me.colEquipment.DataPropertyName = "Equipment"
        Me.colEquipment.HeaderText = "Site"
        Me.colEquipment.Name = "colEquipment"
        Me.colEquipment.ReadOnly = True
        Me.colEquipment.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'colMessage
        '
        Me.colMessage.DataPropertyName = "Message"
        Me.colMessage.HeaderText = "Message"
        Me.colMessage.Name = "colMessage"
        Me.colMessage.ReadOnly = True
        Me.colMessage.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colMessage.Width = 250
        '
        'PresenceList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Controls.Add(Me.btnDial)
        Me.Controls.Add(Me.pnlTransparent)
        Me.Controls.Add(Me.pnlPeer)
        Me.Controls.Add(Me.Toolbar)
        Me.Controls.Add(Me.Grid)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "PresenceList"
        Me.Size = New System.Drawing.Size(458, 300)
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Toolbar.ResumeLayout(False)
        Me.Toolbar.PerformLayout()
        Me.mnuContext.ResumeLayout(False)
        Me.pnlPeer.ResumeLayout(False)
        Me.pnlPeer.PerformLayout()
        Me.tsActions.ResumeLayout(False)
        Me.tsActions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
