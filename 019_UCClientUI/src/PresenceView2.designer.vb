Partial Class PresenceView2
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PresenceView2))
        Me.Toolbar = New System.Windows.Forms.ToolStrip()
        Me.tsAll = New System.Windows.Forms.ToolStripButton()
        Me.tsUsers = New System.Windows.Forms.ToolStripButton()
        Me.tsBlank = New System.Windows.Forms.ToolStripLabel()
        Me.tsSearch = New System.Windows.Forms.ToolStripTextBox()
        Me.tsMenu = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsPage = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.SortToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSortShortName = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSortName = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGroupDept = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGroupLocation = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGroupEquipment = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGroupNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.StyleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStyleTiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStyleList = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStyleLarge = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStyleSmall = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.colTel = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colDepartment = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colEquipment = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colLocation = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colState = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colDirectionState = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colAvailability = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colAgentState = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colDND = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colForward = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colMessageState = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.mnuContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuDeflect = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMakeCall = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTransfer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVM = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHistory = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSendMsg = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSendEmail = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowMap = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCalendar = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsProfile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsEditDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsForward = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsForwardDest = New System.Windows.Forms.ToolStripTextBox()
        Me.tsDND = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsForwardCancel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAddPage = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNewPage = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.Toolbar.SuspendLayout()
        Me.mnuContext.SuspendLayout()
        Me.SuspendLayout()
        '
        'Toolbar
        '
        Me.Toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsAll, Me.tsUsers, Me.tsBlank, Me.tsSearch, Me.tsMenu})
        Me.Toolbar.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.Toolbar.Location = New System.Drawing.Point(0, 0)
        Me.Toolbar.Name = "Toolbar"
        Me.Toolbar.Size = New System.Drawing.Size(425, 23)
        Me.Toolbar.TabIndex = 13
        '
        'tsAll
        '
        Me.tsAll.BackColor = System.Drawing.Color.FromArgb(CType(CType(194, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tsAll.DoubleClickEnabled = True
        Me.tsAll.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsAll.Name = "tsAll"
        Me.tsAll.Size = New System.Drawing.Size(83, 19)
        Me.tsAll.Text = "All extensions"
        Me.tsAll.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsAll.ToolTipText = "All extensions"
        '
        'tsUsers
        '
        Me.tsUsers.DoubleClickEnabled = True
        Me.tsUsers.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsUsers.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsUsers.Name = "tsUsers"
        Me.tsUsers.Size = New System.Drawing.Size(55, 19)
        Me.tsUsers.Text = "All users"
        Me.tsUsers.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsUsers.ToolTipText = "All users"
        Me.tsUsers.Visible = False
        '
        'tsBlank
        '
        Me.tsBlank.AutoSize = False
        Me.tsBlank.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsBlank.Name = "tsBlank"
        Me.tsBlank.Size = New System.Drawing.Size(0, 0)
        '
        'tsSearch
        '
        Me.tsSearch.AutoSize = False
        Me.tsSearch.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsSearch.ForeColor = System.Drawing.Color.LightGray
        Me.tsSearch.Name = "tsSearch"
        Me.tsSearch.Size = New System.Drawing.Size(120, 19)
        Me.tsSearch.Text = "(Enter search text or number to dial)"
        '
        'tsMenu
        '
        Me.tsMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsPage, Me.SortToolStripMenuItem, Me.GroupToolStripMenuItem, Me.StyleToolStripMenuItem})
        Me.tsMenu.Image = My.Resources.Resources.PresenceView16
        Me.tsMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsMenu.Name = "tsMenu"
        Me.tsMenu.Size = New System.Drawing.Size(29, 20)
        '
        'tsPage
        '
        Me.tsPage.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsAdd, Me.tsEdit, Me.tsRemove})
        Me.tsPage.Name = "tsPage"
        Me.tsPage.Size = New System.Drawing.Size(111, 22)
        Me.tsPage.Text = "&Page"
        '
        'tsAdd
        '
        Me.tsAdd.Name = "tsAdd"
        Me.tsAdd.Size = New System.Drawing.Size(117, 22)
        Me.tsAdd.Text = "&Add"
        '
        'tsEdit
        '
        Me.tsEdit.Name = "tsEdit"
        Me.tsEdit.Size = New System.Drawing.Size(117, 22)
        Me.tsEdit.Text = "&Edit"
        '
        'tsRemove
        '
        Me.tsRemove.Enabled = False
        Me.tsRemove.Name = "tsRemove"
        Me.tsRemove.Size = New System.Drawing.Size(117, 22)
        Me.tsRemove.Text = "&Remove"
        '
        'SortToolStripMenuItem
        '
        Me.SortToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSortShortName, Me.mnuSortName})
        Me.SortToolStripMenuItem.Name = "SortToolStripMenuItem"
        Me.SortToolStripMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.SortToolStripMenuItem.Text = "&Sort by"
        '
        'mnuSortShortName
        '
        Me.mnuSortShortName.Name = "mnuSortShortName"
        Me.mnuSortShortName.Size = New System.Drawing.Size(118, 22)
        Me.mnuSortShortName.Tag = "SHORTNAME"
        Me.mnuSortShortName.Text = "&Number"
        '
        'mnuSortName
        '
        Me.mnuSortName.Name = "mnuSortName"
        Me.mnuSortName.Size = New System.Drawing.Size(118, 22)
        Me.mnuSortName.Tag = "NAME"
        Me.mnuSortName.Text = "Na&me"
        '
        'GroupToolStripMenuItem
        '
        Me.GroupToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuGroupDept, Me.mnuGroupLocation, Me.mnuGroupEquipment, Me.mnuGroupNone})
        Me.GroupToolStripMenuItem.Name = "GroupToolStripMenuItem"
        Me.GroupToolStripMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.GroupToolStripMenuItem.Text = "&Group"
        '
        'mnuGroupDept
        '
        Me.mnuGroupDept.Name = "mnuGroupDept"
        Me.mnuGroupDept.Size = New System.Drawing.Size(137, 22)
        Me.mnuGroupDept.Tag = "DEPARTMENT"
        Me.mnuGroupDept.Text = "&Department"
        '
        'mnuGroupLocation
        '
        Me.mnuGroupLocation.Name = "mnuGroupLocation"
        Me.mnuGroupLocation.Size = New System.Drawing.Size(137, 22)
        Me.mnuGroupLocation.Tag = "LOCATION"
        Me.mnuGroupLocation.Text = "&Location"
        '
        'mnuGroupEquipment
        '
        Me.mnuGroupEquipment.Name = "mnuGroupEquipment"
        Me.mnuGroupEquipment.Size = New System.Drawing.Size(137, 22)
        Me.mnuGroupEquipment.Tag = "Equipment"
        Me.mnuGroupEquipment.Text = "&Site"
        '
        'mnuGroupNone
        '
        Me.mnuGroupNone.Name = "mnuGroupNone"
        Me.mnuGroupNone.Size = New System.Drawing.Size(137, 22)
        Me.mnuGroupNone.Text = "&None"
        '
        'StyleToolStripMenuItem
        '
        Me.StyleToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuStyleTiles, Me.mnuStyleList, Me.mnuStyleLarge, Me.mnuStyleSmall})
        Me.StyleToolStripMenuItem.Name = "StyleToolStripMenuItem"
        Me.StyleToolStripMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.StyleToolStripMenuItem.Text = "&Style"
        Me.StyleToolStripMenuItem.Visible = False
        '
        'mnuStyleTiles
        '
        Me.mnuStyleTiles.Name = "mnuStyleTiles"
        Me.mnuStyleTiles.Size = New System.Drawing.Size(134, 22)
        Me.mnuStyleTiles.Text = "&Tiles"
        '
        'mnuStyleList
        '
        Me.mnuStyleList.Name = "mnuStyleList"
        Me.mnuStyleList.Size = New System.Drawing.Size(134, 22)
        Me.mnuStyleList.Text = "&List"
        '
        'mnuStyleLarge
        '
        Me.mnuStyleLarge.Name = "mnuStyleLarge"
        Me.mnuStyleLarge.Size = New System.Drawing.Size(134, 22)
        Me.mnuStyleLarge.Text = "&Large icons"
        '
        'mnuStyleSmall
        '
        Me.mnuStyleSmall.Name = "mnuStyleSmall"
        Me.mnuStyleSmall.Size = New System.Drawing.Size(134, 22)
        Me.mnuStyleSmall.Text = "&Small icons"
        '
        'ListView1
        '
        Me.ListView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colTel, Me.colName, Me.colDepartment, Me.colEquipment, Me.colLocation, Me.colState, Me.colDirectionState, Me.colAvailability, Me.colAgentState, Me.colDND, Me.colForward, Me.colMessageState})
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.Location = New System.Drawing.Point(0, 23)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.OwnerDraw = True
        Me.ListView1.ShowItemToolTips = True
        Me.ListView1.Size = New System.Drawing.Size(425, 315)
        Me.ListView1.TabIndex = 14
        Me.ListView1.UseCompatibleStateImageBehavior = False
        '
        'colTel
        '
        Me.colTel.Tag = "Tel"
        Me.colTel.Text = "Tel"
        Me.colTel.Width = 80
        '
        'colName
        '
        Me.colName.Tag = "Name"
        Me.colName.Text = "Name"
        Me.colName.Width = 150
        '
        'colDepartment
        '
        Me.colDepartment.Tag = "Department"
        Me.colDepartment.Text = "Department"
        Me.colDepartment.Width = 150
        '
        'colEquipment
        '
        Me.colEquipment.Tag = "Equipment"
        Me.colEquipment.Text = "Site"
        '
        'colLocation
        '
        Me.colLocation.Tag = "Location"
        Me.colLocation.Text = "Location"
        '
        'colState
        '
        Me.colState.Text = "State"
        '
        'colDirectionState
        '
        Me.colDirectionState.Text = "Direction"
        '
        'colAvailability
        '
        Me.colAvailability.Text = "Availability"
        '
        'colAgentState
        '
        Me.colAgentState.Text = "Agent state"
        '
        'colDND
        '
        Me.colDND.Text = "DND"
        '
        'colForward
        '
        Me.colForward.Text = "Forward"
        '
        'colMessageState
        '
        Me.colMessageState.Text = "Voice mail"
        '
        'mnuContext
        '
        Me.mnuContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDeflect, Me.mnuMakeCall, Me.mnuTransfer, Me.mnuVM, Me.mnuHistory, Me.mnuSendMsg, Me.mnuSendEmail, Me.mnuShowMap, Me.mnuCalendar, Me.ToolStripSeparator1, Me.mnuEdit, Me.ToolStripSeparator2, Me.mnuAddPage, Me.mnuRemove})
        Me.mnuContext.Name = "mnuContext"
        Me.mnuContext.Size = New System.Drawing.Size(176, 280)
        '
        'mnuDeflect
        '
        Me.mnuDeflect.Image = My.Resources.Resources.Deflect16
        Me.mnuDeflect.Name = "mnuDeflect"
        Me.mnuDeflect.Size = New System.Drawing.Size(175, 22)
        Me.mnuDeflect.Text = "Deflect"
        '
        'mnuMakeCall
        '
        Me.mnuMakeCall.Image = My.Resources.Resources.MakeCall16
        Me.mnuMakeCall.Name = "mnuMakeCall"
        Me.mnuMakeCall.Size = New System.Drawing.Size(175, 22)
        Me.mnuMakeCall.Text = "Make call"
        '
        'mnuTransfer
        '
        Me.mnuTransfer.Image = My.Resources.Resources.Transfer16
        Me.mnuTransfer.Name = "mnuTransfer"
        Me.mnuTransfer.Size = New System.Drawing.Size(175, 22)
        Me.mnuTransfer.Text = "Transfer"
        '
        'mnuVM
        '
        Me.mnuVM.Image = CType(resources.GetObject("mnuVM.Image"), System.Drawing.Image)
        Me.mnuVM.Name = "mnuVM"
        Me.mnuVM.Size = New System.Drawing.Size(175, 22)
        Me.mnuVM.Tag = "VM"
        Me.mnuVM.Text = "Voice mail transfer"
        '
        'mnuHistory
        '
        Me.mnuHistory.Image = My.Resources.Resources.CallHistory16
        Me.mnuHistory.Name = "mnuHistory"
        Me.mnuHistory.Size = New System.Drawing.Size(175, 22)
        Me.mnuHistory.Text = "Call History"
        Me.mnuHistory.Visible = False
        '
        'mnuSendMsg
        '
        Me.mnuSendMsg.Image = My.Resources.Resources.Message16
        Me.mnuSendMsg.Name = "mnuSendMsg"
        Me.mnuSendMsg.Size = New System.Drawing.Size(175, 22)
        Me.mnuSendMsg.Text = "Send Message"
        Me.mnuSendMsg.Visible = False
        '
        'mnuSendEmail
        '
        Me.mnuSendEmail.Image = My.Resources.Resources.Email16
        Me.mnuSendEmail.Name = "mnuSendEmail"
        Me.mnuSendEmail.Size = New System.Drawing.Size(175, 22)
        Me.mnuSendEmail.Text = "Send Email"
        Me.mnuSendEmail.Visible = False
        '
        'mnuShowMap
        '
        Me.mnuShowMap.Image = My.Resources.Resources.Locate16
        Me.mnuShowMap.Name = "mnuShowMap"
        Me.mnuShowMap.Size = New System.Drawing.Size(175, 22)
        Me.mnuShowMap.Tag = "MAP"
        Me.mnuShowMap.Text = "Show on &map"
        Me.mnuShowMap.Visible = False
        '
        'mnuCalendar
        '
        Me.mnuCalendar.Image = My.Resources.Resources.calendar
        Me.mnuCalendar.Name = "mnuCalendar"
        Me.mnuCalendar.Size = New System.Drawing.Size(175, 22)
        Me.mnuCalendar.Tag = "CALENDAR"
        Me.mnuCalendar.Text = "&Calendar"
        Me.mnuCalendar.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(172, 6)
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsProfile, Me.tsEditDetails, Me.tsForward, Me.tsDND, Me.tsForwardCancel})
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Size = New System.Drawing.Size(175, 22)
        Me.mnuEdit.Text = "&Edit"
        '
        'tsProfile
        '
        Me.tsProfile.Image = My.Resources.Resources.Profile16
        Me.tsProfile.Name = "tsProfile"
        Me.tsProfile.Size = New System.Drawing.Size(172, 22)
        Me.tsProfile.Text = "&Availability"
        Me.tsProfile.Visible = False
        '
        'tsEditDetails
        '
        Me.tsEditDetails.Image = My.Resources.Resources.Edit16
        Me.tsEditDetails.Name = "tsEditDetails"
        Me.tsEditDetails.Size = New System.Drawing.Size(172, 22)
        Me.tsEditDetails.Tag = "EDIT"
        Me.tsEditDetails.Text = "&Edit details"
        '
        'tsForward
        '
        Me.tsForward.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsForwardDest})
        Me.tsForward.Image = My.Resources.Resources.ForwardAll16
        Me.tsForward.Name = "tsForward"
        Me.tsForward.Size = New System.Drawing.Size(172, 22)
        Me.tsForward.Text = "Set Forward &All"
        '
        'tsForwardDest
        '
        Me.tsForwardDest.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsForwardDest.ForeColor = System.Drawing.Color.Gray
        Me.tsForwardDest.Name = "tsForwardDest"
        Me.tsForwardDest.Size = New System.Drawing.Size(120, 23)
        Me.tsForwardDest.Text = "(Enter destination)"
        '
        'tsDND
        '
        Me.tsDND.Image = My.Resources.Resources.Dnd16
        Me.tsDND.Name = "tsDND"
        Me.tsDND.Size = New System.Drawing.Size(172, 22)
        Me.tsDND.Text = "&Set Do Not Disturb"
        '
        'tsForwardCancel
        '
        Me.tsForwardCancel.Image = My.Resources.Resources.ForwardNone16
        Me.tsForwardCancel.Name = "tsForwardCancel"
        Me.tsForwardCancel.Size = New System.Drawing.Size(172, 22)
        Me.tsForwardCancel.Text = "&Cancel"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(172, 6)
        '
        'mnuAddPage
        '
        Me.mnuAddPage.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNewPage})
        Me.mnuAddPage.Image = My.Resources.Resources.Add16
        Me.mnuAddPage.Name = "mnuAddPage"
        Me.mnuAddPage.Size = New System.Drawing.Size(175, 22)
        Me.mnuAddPage.Text = "Add to page"
        '
        'mnuNewPage
        '
        Me.mnuNewPage.Name = "mnuNewPage"
        Me.mnuNewPage.Size = New System.Drawing.Size(135, 22)
        Me.mnuNewPage.Text = "(New page)"
        '
        'mnuRemove
        '
        Me.mnuRemove.Image = My.Resources.Resources.Remove16
        Me.mnuRemove.Name = "mnuRemove"
        Me.mnuRemove.Size = New System.Drawing.Size(175, 22)
        Me.mnuRemove.Text = "&Remove from page"
        Me.mnuRemove.Visible = False
        '
        'PresenceView2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Toolbar)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "PresenceView2"
        Me.Size = New System.Drawing.Size(425, 338)
        Me.Toolbar.ResumeLayout(False)
        Me.Toolbar.PerformLayout()
        Me.mnuContext.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Toolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents tsAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents ListView1 As System.Windows.Forms.ListView

    Friend WithEvents mnuContext As System.Windows.Forms.ContextMenuStrip

    Friend WithEvents mnuMakeCall As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTransfer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVM As System.Windows.Forms.ToolStripMenuItem

End Class
