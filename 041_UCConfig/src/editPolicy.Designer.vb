<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class editPolicy
    Inherits UCConfig.frmEdit

    'Form overrides dispose to clean up the component list.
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmbTenantId = New System.Windows.Forms.ComboBox()
        Me.lcmbTenant = New System.Windows.Forms.Label()
        Me.chkOtherAvailability = New System.Windows.Forms.CheckBox()
        Me.chkAdministrator = New System.Windows.Forms.CheckBox()
        Me.chkHistory = New System.Windows.Forms.CheckBox()
        Me.chkUpgrades = New System.Windows.Forms.CheckBox()
        Me.chkTrials = New System.Windows.Forms.CheckBox()
        Me.chkEditAB = New System.Windows.Forms.CheckBox()
        Me.chkViewAB = New System.Windows.Forms.CheckBox()
        Me.chkMessaging = New System.Windows.Forms.CheckBox()
        Me.chkOtherHistory = New System.Windows.Forms.CheckBox()
        Me.chkCustomPresence = New System.Windows.Forms.CheckBox()
        Me.chkPresence = New System.Windows.Forms.CheckBox()
        Me.chkAvailability = New System.Windows.Forms.CheckBox()
        Me.chkAgent = New System.Windows.Forms.CheckBox()
        Me.chkPickup = New System.Windows.Forms.CheckBox()
        Me.chkEditOwn = New System.Windows.Forms.CheckBox()
        Me.chkForward = New System.Windows.Forms.CheckBox()
        Me.chkControl = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.cmbTenantId)
        Me.Panel1.Controls.Add(Me.lcmbTenant)
        Me.Panel1.Controls.Add(Me.chkOtherAvailability)
        Me.Panel1.Controls.Add(Me.chkAdministrator)
        Me.Panel1.Controls.Add(Me.chkHistory)
        Me.Panel1.Controls.Add(Me.chkUpgrades)
        Me.Panel1.Controls.Add(Me.chkTrials)
        Me.Panel1.Controls.Add(Me.chkEditAB)
        Me.Panel1.Controls.Add(Me.chkViewAB)
        Me.Panel1.Controls.Add(Me.chkMessaging)
        Me.Panel1.Controls.Add(Me.chkOtherHistory)
        Me.Panel1.Controls.Add(Me.chkCustomPresence)
        Me.Panel1.Controls.Add(Me.chkPresence)
        Me.Panel1.Controls.Add(Me.chkAvailability)
        Me.Panel1.Controls.Add(Me.chkAgent)
        Me.Panel1.Controls.Add(Me.chkPickup)
        Me.Panel1.Controls.Add(Me.chkEditOwn)
        Me.Panel1.Controls.Add(Me.chkForward)
        Me.Panel1.Controls.Add(Me.chkControl)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label30)
        Me.Panel1.Controls.Add(Me.txtName)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Location = New System.Drawing.Point(9, 33)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(466, 342)
        Me.Panel1.TabIndex = 4
        '
        'cmbTenantId
        '
        Me.cmbTenantId.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTenantId.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbTenantId.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbTenantId.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTenantId.FormattingEnabled = True
        Me.cmbTenantId.Location = New System.Drawing.Point(122, 76)
        Me.cmbTenantId.Name = "cmbTenantId"
        Me.cmbTenantId.Size = New System.Drawing.Size(329, 21)
        Me.cmbTenantId.TabIndex = 98
        Me.cmbTenantId.Visible = False
        '
        'lcmbTenant
        '
        Me.lcmbTenant.AutoSize = True
        Me.lcmbTenant.Location = New System.Drawing.Point(16, 79)
        Me.lcmbTenant.Name = "lcmbTenant"
        Me.lcmbTenant.Size = New System.Drawing.Size(44, 13)
        Me.lcmbTenant.TabIndex = 97
        Me.lcmbTenant.Text = "&Tenant:"
        Me.lcmbTenant.Visible = False
        '
        'chkOtherAvailability
        '
        Me.chkOtherAvailability.AutoSize = True
        Me.chkOtherAvailability.Location = New System.Drawing.Point(231, 258)
        Me.chkOtherAvailability.Name = "chkOtherAvailability"
        Me.chkOtherAvailability.Size = New System.Drawing.Size(149, 17)
        Me.chkOtherAvailability.TabIndex = 57
        Me.chkOtherAvailability.Text = "View others' appointments"
        Me.chkOtherAvailability.UseVisualStyleBackColor = True
        '
        'chkAdministrator
        '
        Me.chkAdministrator.AutoSize = True
        Me.chkAdministrator.Location = New System.Drawing.Point(231, 281)
        Me.chkAdministrator.Name = "chkAdministrator"
        Me.chkAdministrator.Size = New System.Drawing.Size(86, 17)
        Me.chkAdministrator.TabIndex = 59
        Me.chkAdministrator.Text = "Ad&ministrator"
        Me.chkAdministrator.UseVisualStyleBackColor = True
        '
        'chkHistory
        '
        Me.chkHistory.AutoSize = True
        Me.chkHistory.Location = New System.Drawing.Point(20, 212)
        Me.chkHistory.Name = "chkHistory"
        Me.chkHistory.Size = New System.Drawing.Size(76, 17)
        Me.chkHistory.TabIndex = 40
        Me.chkHistory.Text = "Call &history"
        Me.chkHistory.UseVisualStyleBackColor = True
        '
        'chkUpgrades
        '
        Me.chkUpgrades.AutoSize = True
        Me.chkUpgrades.Location = New System.Drawing.Point(110, 304)
        Me.chkUpgrades.Name = "chkUpgrades"
        Me.chkUpgrades.Size = New System.Drawing.Size(98, 17)
        Me.chkUpgrades.TabIndex = 56
        Me.chkUpgrades.Text = "Allow &upgrades"
        Me.chkUpgrades.UseVisualStyleBackColor = True
        Me.chkUpgrades.Visible = False
        '
        'chkTrials
        '
        Me.chkTrials.AutoSize = True
        Me.chkTrials.Location = New System.Drawing.Point(20, 304)
        Me.chkTrials.Name = "chkTrials"
        Me.chkTrials.Size = New System.Drawing.Size(75, 17)
        Me.chkTrials.TabIndex = 42
        Me.chkTrials.Text = "Allow &trials"
        Me.chkTrials.UseVisualStyleBackColor = True
        Me.chkTrials.Visible = False
        '
        'chkEditAB
        '
        Me.chkEditAB.AutoSize = True
        Me.chkEditAB.Location = New System.Drawing.Point(231, 235)
        Me.chkEditAB.Name = "chkEditAB"
        Me.chkEditAB.Size = New System.Drawing.Size(111, 17)
        Me.chkEditAB.TabIndex = 55
        Me.chkEditAB.Text = "Edit address boo&k"
        Me.chkEditAB.UseVisualStyleBackColor = True
        '
        'chkViewAB
        '
        Me.chkViewAB.AutoSize = True
        Me.chkViewAB.Location = New System.Drawing.Point(20, 235)
        Me.chkViewAB.Name = "chkViewAB"
        Me.chkViewAB.Size = New System.Drawing.Size(91, 17)
        Me.chkViewAB.TabIndex = 41
        Me.chkViewAB.Text = "Address &book"
        Me.chkViewAB.UseVisualStyleBackColor = True
        '
        'chkMessaging
        '
        Me.chkMessaging.AutoSize = True
        Me.chkMessaging.Location = New System.Drawing.Point(231, 166)
        Me.chkMessaging.Name = "chkMessaging"
        Me.chkMessaging.Size = New System.Drawing.Size(77, 17)
        Me.chkMessaging.TabIndex = 51
        Me.chkMessaging.Text = "&Messaging"
        Me.chkMessaging.UseVisualStyleBackColor = True
        '
        'chkOtherHistory
        '
        Me.chkOtherHistory.AutoSize = True
        Me.chkOtherHistory.Location = New System.Drawing.Point(231, 212)
        Me.chkOtherHistory.Name = "chkOtherHistory"
        Me.chkOtherHistory.Size = New System.Drawing.Size(107, 17)
        Me.chkOtherHistory.TabIndex = 54
        Me.chkOtherHistory.Text = "&View others' calls"
        Me.chkOtherHistory.UseVisualStyleBackColor = True
        '
        'chkCustomPresence
        '
        Me.chkCustomPresence.AutoSize = True
        Me.chkCustomPresence.Location = New System.Drawing.Point(231, 189)
        Me.chkCustomPresence.Name = "chkCustomPresence"
        Me.chkCustomPresence.Size = New System.Drawing.Size(108, 17)
        Me.chkCustomPresence.TabIndex = 53
        Me.chkCustomPresence.Text = "Custo&m presence"
        Me.chkCustomPresence.UseVisualStyleBackColor = True
        '
        'chkPresence
        '
        Me.chkPresence.AutoSize = True
        Me.chkPresence.Location = New System.Drawing.Point(20, 189)
        Me.chkPresence.Name = "chkPresence"
        Me.chkPresence.Size = New System.Drawing.Size(71, 17)
        Me.chkPresence.TabIndex = 39
        Me.chkPresence.Text = "&Presence"
        Me.chkPresence.UseVisualStyleBackColor = True
        '
        'chkAvailability
        '
        Me.chkAvailability.AutoSize = True
        Me.chkAvailability.Location = New System.Drawing.Point(20, 258)
        Me.chkAvailability.Name = "chkAvailability"
        Me.chkAvailability.Size = New System.Drawing.Size(75, 17)
        Me.chkAvailability.TabIndex = 42
        Me.chkAvailability.Text = "&Availability"
        Me.chkAvailability.UseVisualStyleBackColor = True
        '
        'chkAgent
        '
        Me.chkAgent.AutoSize = True
        Me.chkAgent.Location = New System.Drawing.Point(231, 304)
        Me.chkAgent.Name = "chkAgent"
        Me.chkAgent.Size = New System.Drawing.Size(113, 17)
        Me.chkAgent.TabIndex = 51
        Me.chkAgent.Text = "Agent &login/logout"
        Me.chkAgent.UseVisualStyleBackColor = True
        Me.chkAgent.Visible = False
        '
        'chkPickup
        '
        Me.chkPickup.AutoSize = True
        Me.chkPickup.Location = New System.Drawing.Point(231, 143)
        Me.chkPickup.Name = "chkPickup"
        Me.chkPickup.Size = New System.Drawing.Size(83, 17)
        Me.chkPickup.TabIndex = 50
        Me.chkPickup.Text = "&Pickup calls"
        Me.chkPickup.UseVisualStyleBackColor = True
        '
        'chkEditOwn
        '
        Me.chkEditOwn.AutoSize = True
        Me.chkEditOwn.Location = New System.Drawing.Point(20, 281)
        Me.chkEditOwn.Name = "chkEditOwn"
        Me.chkEditOwn.Size = New System.Drawing.Size(100, 17)
        Me.chkEditOwn.TabIndex = 43
        Me.chkEditOwn.Text = "&Edit own details"
        Me.chkEditOwn.UseVisualStyleBackColor = True
        '
        'chkForward
        '
        Me.chkForward.AutoSize = True
        Me.chkForward.Location = New System.Drawing.Point(20, 166)
        Me.chkForward.Name = "chkForward"
        Me.chkForward.Size = New System.Drawing.Size(93, 17)
        Me.chkForward.TabIndex = 37
        Me.chkForward.Text = "&DND/Forward"
        Me.chkForward.UseVisualStyleBackColor = True
        '
        'chkControl
        '
        Me.chkControl.AutoSize = True
        Me.chkControl.Location = New System.Drawing.Point(20, 143)
        Me.chkControl.Name = "chkControl"
        Me.chkControl.Size = New System.Drawing.Size(78, 17)
        Me.chkControl.TabIndex = 36
        Me.chkControl.Text = "&Call control"
        Me.chkControl.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(17, 122)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(50, 13)
        Me.Label4.TabIndex = 43
        Me.Label4.Text = "Options"
        '
        'Label30
        '
        Me.Label30.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label30.Image = My.Resources.Resources.Policy32
        Me.Label30.Location = New System.Drawing.Point(419, 9)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(32, 32)
        Me.Label30.TabIndex = 35
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(122, 50)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(329, 20)
        Me.txtName.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(17, 53)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "&Name:"
        '
        'editPolicy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 422)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "editPolicy"
        Me.Text = "Policy"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents chkPresence As System.Windows.Forms.CheckBox
    Friend WithEvents chkAvailability As System.Windows.Forms.CheckBox
    Friend WithEvents chkAgent As System.Windows.Forms.CheckBox
    Friend WithEvents chkPickup As System.Windows.Forms.CheckBox
    Friend WithEvents chkEditOwn As System.Windows.Forms.CheckBox
    Friend WithEvents chkForward As System.Windows.Forms.CheckBox
    Friend WithEvents chkControl As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkUpgrades As System.Windows.Forms.CheckBox
    Friend WithEvents chkTrials As System.Windows.Forms.CheckBox
    Friend WithEvents chkEditAB As System.Windows.Forms.CheckBox
    Friend WithEvents chkViewAB As System.Windows.Forms.CheckBox
    Friend WithEvents chkMessaging As System.Windows.Forms.CheckBox
    Friend WithEvents chkOtherHistory As System.Windows.Forms.CheckBox
    Friend WithEvents chkCustomPresence As System.Windows.Forms.CheckBox
    Friend WithEvents chkHistory As System.Windows.Forms.CheckBox
    Friend WithEvents chkAdministrator As System.Windows.Forms.CheckBox
    Friend WithEvents chkOtherAvailability As System.Windows.Forms.CheckBox
    Friend WithEvents cmbTenantId As System.Windows.Forms.ComboBox
    Friend WithEvents lcmbTenant As System.Windows.Forms.Label
End Class
