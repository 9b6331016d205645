Partial Class PresenceView

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PresenceView))
        Me.colTel = New System.Windows.Forms.ColumnHeader()
        Me.colName = New System.Windows.Forms.ColumnHeader()
        Me.colDepartment = New System.Windows.Forms.ColumnHeader()
        Me.colLastChange = New System.Windows.Forms.ColumnHeader()
        Me.mnuContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuMakeCall = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTransfer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVM = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHistory = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSendMsg = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSendSms = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsProfile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsForward = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsForwardDest = New System.Windows.Forms.ToolStripTextBox()
        Me.tsDND = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsForwardCancel = New System.Windows.Forms.ToolStripMenuItem()
        Me.colTel = New System.Windows.Forms.ColumnHeader()
        Me.colName = New System.Windows.Forms.ColumnHeader()
        Me.colDepartment = New System.Windows.Forms.ColumnHeader()
        Me.colLastChange = New System.Windows.Forms.ColumnHeader()
        Me.colState = New System.Windows.Forms.ColumnHeader()
        Me.colDirectionState = New System.Windows.Forms.ColumnHeader()
        Me.colAvailability = New System.Windows.Forms.ColumnHeader()
        Me.colAgentState = New System.Windows.Forms.ColumnHeader()
        Me.colDND = New System.Windows.Forms.ColumnHeader()
        Me.colForward = New System.Windows.Forms.ColumnHeader()
        Me.colMessageState = New System.Windows.Forms.ColumnHeader()
        Me.mnuContext.SuspendLayout()
        Me.SuspendLayout()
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
        'colLastChange
        '
        Me.colLastChange.Tag = "LastChange"
        Me.colLastChange.Text = "Last changed"
        Me.colLastChange.Width = 120
        '
        'mnuContext
        '
        Me.mnuContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMakeCall, Me.mnuTransfer, Me.mnuVM, Me.mnuHistory, Me.mnuSendMsg, Me.mnuSendSms, Me.ToolStripSeparator2, Me.tsProfile, Me.tsForward, Me.tsDND, Me.tsForwardCancel})
        Me.mnuContext.Name = "mnuContext"
        Me.mnuContext.Size = New System.Drawing.Size(173, 230)
        '
        'mnuMakeCall
        '
        Me.mnuMakeCall.Image = My.Resources.MakeCall16
        Me.mnuMakeCall.Name = "mnuMakeCall"
        Me.mnuMakeCall.Size = New System.Drawing.Size(172, 22)
        Me.mnuMakeCall.Text = "Make call"
        '
        'mnuTransfer
        '
        Me.mnuTransfer.Image = My.Resources.Transfer16
        Me.mnuTransfer.Name = "mnuTransfer"
        Me.mnuTransfer.Size = New System.Drawing.Size(172, 22)
        Me.mnuTransfer.Text = "Transfer"
        '
        'mnuVM
        '
        Me.mnuVM.Image = CType(resources.GetObject("mnuVM.Image"), System.Drawing.Image)
        Me.mnuVM.Name = "mnuVM"
        Me.mnuVM.Size = New System.Drawing.Size(172, 22)
        Me.mnuVM.Tag = "VM"
        Me.mnuVM.Text = "Voice mail transfer"
        '
        'mnuHistory
        '
        Me.mnuHistory.Image = My.Resources.CallHistory16
        Me.mnuHistory.Name = "mnuHistory"
        Me.mnuHistory.Size = New System.Drawing.Size(172, 22)
        Me.mnuHistory.Text = "Call History"
        Me.mnuHistory.Visible = False
        '
        'mnuSendMsg
        '
        Me.mnuSendMsg.Image = My.Resources.Message16
        Me.mnuSendMsg.Name = "mnuSendMsg"
        Me.mnuSendMsg.Size = New System.Drawing.Size(172, 22)
        Me.mnuSendMsg.Text = "Send Message"
        Me.mnuSendMsg.Visible = False
        '
        'mnuSendSms
        '
        Me.mnuSendSms.Image = My.Resources.Message16
        Me.mnuSendSms.Name = "mnuSendSms"
        Me.mnuSendSms.Size = New System.Drawing.Size(172, 22)
        Me.mnuSendSms.Text = "Send SMS"
        Me.mnuSendSms.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(169, 6)
        '
        'tsProfile
        '
        Me.tsProfile.Image = My.Resources.Profile16
        Me.tsProfile.Name = "tsProfile"
        Me.tsProfile.Size = New System.Drawing.Size(172, 22)
        Me.tsProfile.Text = "&Availability"
        Me.tsProfile.Visible = False
        '
        'tsForward
        '
        Me.tsForward.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsForwardDest})
        Me.tsForward.Image = My.Resources.ForwardAll16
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
        Me.tsDND.Image = My.Resources.Dnd16
        Me.tsDND.Name = "tsDND"
        Me.tsDND.Size = New System.Drawing.Size(172, 22)
        Me.tsDND.Text = "&Set Do Not Disturb"
        '
        'tsForwardCancel
        '
        Me.tsForwardCancel.Image = My.Resources.ForwardNone16
        Me.tsForwardCancel.Name = "tsForwardCancel"
        Me.tsForwardCancel.Size = New System.Drawing.Size(172, 22)
        Me.tsForwardCancel.Text = "&Cancel"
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
        'PresenceView
        '
        Me.AllowDrop = True
        Me.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colTel, Me.colName, Me.colDepartment, Me.colState, Me.colDirectionState, Me.colAvailability, Me.colAgentState, Me.colDND, Me.colForward, Me.colMessageState, Me.colLastChange})
        Me.mnuContext.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents colTel As System.Windows.Forms.ColumnHeader
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDepartment As System.Windows.Forms.ColumnHeader
    Friend WithEvents colLastChange As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuContext As System.Windows.Forms.ContextMenuStrip
    Private components As System.ComponentModel.IContainer
    Friend WithEvents mnuMakeCall As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTransfer As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHistory As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSendMsg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSendSms As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsProfile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsForward As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsDND As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsForwardDest As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents tsForwardCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents colState As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDirectionState As System.Windows.Forms.ColumnHeader
    Friend WithEvents colAvailability As System.Windows.Forms.ColumnHeader
    Friend WithEvents colAgentState As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDND As System.Windows.Forms.ColumnHeader
    Friend WithEvents colForward As System.Windows.Forms.ColumnHeader
    Friend WithEvents colMessageState As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuVM As System.Windows.Forms.ToolStripMenuItem

End Class
