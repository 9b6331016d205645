<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SessionStatus
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtMessage = New System.Windows.Forms.TextBox()
        Me.mnuForward = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsProfile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsProfileAvailable = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsProfileBusy = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsProfileAway = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsProfileUnavailable = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsProfileNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsAgent = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsAgentLogin = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsAgentLogout = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsForward = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsForwardDest = New System.Windows.Forms.ToolStripTextBox()
        Me.tsDND = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsForwardCancel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.picVM = New System.Windows.Forms.Label()
        Me.picForward = New System.Windows.Forms.Label()
        Me.picStatus = New System.Windows.Forms.Label()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.cmbDevice = New DialDevice()
        Me.mnuForward.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblName
        '
        Me.lblName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblName.AutoEllipsis = True
        Me.lblName.BackColor = System.Drawing.Color.Transparent
        Me.lblName.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.Location = New System.Drawing.Point(36, 8)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(317, 21)
        Me.lblName.TabIndex = 1
        Me.lblName.Text = "Name (status)"
        '
        'txtMessage
        '
        Me.txtMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMessage.BackColor = System.Drawing.Color.White
        Me.txtMessage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMessage.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.txtMessage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtMessage.Location = New System.Drawing.Point(40, 35)
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.Size = New System.Drawing.Size(315, 22)
        Me.txtMessage.TabIndex = 2
        Me.txtMessage.Text = "Message"
        Me.txtMessage.Visible = False
        '
        'mnuForward
        '
        Me.mnuForward.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsProfile, Me.ToolStripSeparator1, Me.tsAgent, Me.ToolStripSeparator2, Me.tsForward, Me.tsDND, Me.tsForwardCancel})
        Me.mnuForward.Name = "ContextMenu"
        Me.mnuForward.Size = New System.Drawing.Size(173, 126)
        '
        'tsProfile
        '
        Me.tsProfile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsProfileAvailable, Me.tsProfileBusy, Me.tsProfileAway, Me.tsProfileUnavailable, Me.tsProfileNone})
        Me.tsProfile.Image = My.Resources.Resources.Profile16
        Me.tsProfile.Name = "tsProfile"
        Me.tsProfile.Size = New System.Drawing.Size(172, 22)
        Me.tsProfile.Text = "&Availability"
        '
        'tsProfileAvailable
        '
        Me.tsProfileAvailable.Image = My.Resources.Resources.AvailabilityAvailable16
        Me.tsProfileAvailable.Name = "tsProfileAvailable"
        Me.tsProfileAvailable.Size = New System.Drawing.Size(141, 22)
        Me.tsProfileAvailable.Text = "&Available"
        '
        'tsProfileBusy
        '
        Me.tsProfileBusy.Image = My.Resources.Resources.AvailabilityBusy16
        Me.tsProfileBusy.Name = "tsProfileBusy"
        Me.tsProfileBusy.Size = New System.Drawing.Size(141, 22)
        Me.tsProfileBusy.Text = "&Meeting"
        '
        'tsProfileAway
        '
        Me.tsProfileAway.Image = My.Resources.Resources.AvailabilityAway16
        Me.tsProfileAway.Name = "tsProfileAway"
        Me.tsProfileAway.Size = New System.Drawing.Size(141, 22)
        Me.tsProfileAway.Text = "&Out of office"
        '
        'tsProfileUnavailable
        '
        Me.tsProfileUnavailable.Image = My.Resources.Resources.AvailabilityUnavailable16
        Me.tsProfileUnavailable.Name = "tsProfileUnavailable"
        Me.tsProfileUnavailable.Size = New System.Drawing.Size(141, 22)
        Me.tsProfileUnavailable.Text = "&Unavailable"
        Me.tsProfileUnavailable.Visible = False
        '
        'tsProfileNone
        '
        Me.tsProfileNone.Name = "tsProfileNone"
        Me.tsProfileNone.Size = New System.Drawing.Size(141, 22)
        Me.tsProfileNone.Text = "&None"
        Me.tsProfileNone.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(169, 6)
        '
        'tsAgent
        '
        Me.tsAgent.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsAgentLogin, Me.tsAgentLogout})
        Me.tsAgent.Image = My.Resources.Resources.Available32
        Me.tsAgent.Name = "tsAgent"
        Me.tsAgent.Size = New System.Drawing.Size(172, 22)
        Me.tsAgent.Text = "&Agent"
        '
        'tsAgentLogin
        '
        Me.tsAgentLogin.Image = My.Resources.Resources.Available32
        Me.tsAgentLogin.Name = "tsAgentLogin"
        Me.tsAgentLogin.Size = New System.Drawing.Size(115, 22)
        Me.tsAgentLogin.Text = "&Log in"
        '
        'tsAgentLogout
        '
        Me.tsAgentLogout.Image = My.Resources.Resources.LoggedOut32
        Me.tsAgentLogout.Name = "tsAgentLogout"
        Me.tsAgentLogout.Size = New System.Drawing.Size(115, 22)
        Me.tsAgentLogout.Text = "Log &out"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(169, 6)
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
        'picVM
        '
        Me.picVM.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picVM.BackColor = System.Drawing.Color.Transparent
        Me.picVM.Image = My.Resources.Resources.Blank1
        Me.picVM.Location = New System.Drawing.Point(341, 8)
        Me.picVM.Name = "picVM"
        Me.picVM.Size = New System.Drawing.Size(19, 18)
        Me.picVM.TabIndex = 5
        '
        'picForward
        '
        Me.picForward.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picForward.BackColor = System.Drawing.Color.Transparent
        Me.picForward.Image = My.Resources.Resources.ForwardNone16
        Me.picForward.Location = New System.Drawing.Point(10, 37)
        Me.picForward.Name = "picForward"
        Me.picForward.Size = New System.Drawing.Size(19, 18)
        Me.picForward.TabIndex = 4
        '
        'picStatus
        '
        Me.picStatus.BackColor = System.Drawing.Color.Transparent
        Me.picStatus.Image = My.Resources.Resources.SquareTrans
        Me.picStatus.Location = New System.Drawing.Point(4, 7)
        Me.picStatus.Name = "picStatus"
        Me.picStatus.Size = New System.Drawing.Size(32, 23)
        Me.picStatus.TabIndex = 0
        '
        'lblMessage
        '
        Me.lblMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.AutoEllipsis = True
        Me.lblMessage.BackColor = System.Drawing.Color.Transparent
        Me.lblMessage.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(38, 37)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(315, 17)
        Me.lblMessage.TabIndex = 6
        Me.lblMessage.UseMnemonic = False
        '
        'cmbDevice
        '
        Me.cmbDevice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDevice.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDevice.FormattingEnabled = True
        Me.cmbDevice.Items.AddRange(New Object() {"Name (status)"})
        Me.cmbDevice.Location = New System.Drawing.Point(35, 4)
        Me.cmbDevice.Name = "cmbDevice"
        Me.cmbDevice.Size = New System.Drawing.Size(300, 25)
        Me.cmbDevice.TabIndex = 7
        Me.cmbDevice.Visible = False
        '
        'SessionStatus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImage = My.Resources.Resources.PresenceBG
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Controls.Add(Me.txtMessage)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.cmbDevice)
        Me.Controls.Add(Me.picVM)
        Me.Controls.Add(Me.picForward)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.picStatus)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "SessionStatus"
        Me.Size = New System.Drawing.Size(365, 59)
        Me.mnuForward.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picStatus As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    Friend WithEvents picForward As System.Windows.Forms.Label
    Friend WithEvents mnuForward As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsForward As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsDND As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsForwardDest As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents tsForwardCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents picVM As System.Windows.Forms.Label
    Friend WithEvents tsAgent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsAgentLogin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsAgentLogout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsProfile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsProfileAvailable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsProfileBusy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsProfileAway As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmbDevice As DialDevice
    Friend WithEvents tsProfileUnavailable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsProfileNone As System.Windows.Forms.ToolStripMenuItem

End Class
