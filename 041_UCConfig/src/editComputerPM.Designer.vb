<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class editComputerPM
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
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPaired_DeviceDesk = New System.Windows.Forms.TextBox()
        Me.btnSelectDeviceDesk = New System.Windows.Forms.Button()
        Me.Label96 = New System.Windows.Forms.Label()
        Me.txtPaired_DeviceMob = New System.Windows.Forms.TextBox()
        Me.btnSelectDeviceMob = New System.Windows.Forms.Button()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtScreen_Size = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtOS_Culture = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtOS_Name = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtMemory_TotalPhysical = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtDrive_TotalSpace = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.txtShortName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtPaired_User = New System.Windows.Forms.TextBox()
        Me.btnSelectUser = New System.Windows.Forms.Button()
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
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.txtPaired_DeviceDesk)
        Me.Panel1.Controls.Add(Me.btnSelectDeviceDesk)
        Me.Panel1.Controls.Add(Me.Label96)
        Me.Panel1.Controls.Add(Me.txtPaired_DeviceMob)
        Me.Panel1.Controls.Add(Me.btnSelectDeviceMob)
        Me.Panel1.Controls.Add(Me.Label30)
        Me.Panel1.Controls.Add(Me.txtScreen_Size)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.txtOS_Culture)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.txtOS_Name)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.txtMemory_TotalPhysical)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.txtDrive_TotalSpace)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.txtName)
        Me.Panel1.Controls.Add(Me.txtShortName)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.txtPaired_User)
        Me.Panel1.Controls.Add(Me.btnSelectUser)
        Me.Panel1.Location = New System.Drawing.Point(8, 33)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(468, 342)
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
        Me.cmbTenantId.Location = New System.Drawing.Point(130, 72)
        Me.cmbTenantId.Name = "cmbTenantId"
        Me.cmbTenantId.Size = New System.Drawing.Size(322, 21)
        Me.cmbTenantId.TabIndex = 45
        Me.cmbTenantId.Visible = False
        '
        'lcmbTenant
        '
        Me.lcmbTenant.AutoSize = True
        Me.lcmbTenant.Location = New System.Drawing.Point(16, 75)
        Me.lcmbTenant.Name = "lcmbTenant"
        Me.lcmbTenant.Size = New System.Drawing.Size(44, 13)
        Me.lcmbTenant.TabIndex = 44
        Me.lcmbTenant.Text = "&Tenant:"
        Me.lcmbTenant.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(17, 299)
        Me.Label5.Name = "Label5"
        Me.Label5.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label5.Size = New System.Drawing.Size(70, 16)
        Me.Label5.TabIndex = 41
        Me.Label5.Text = "&Desk device:"
        Me.Label5.Visible = False
        '
        'txtPaired_DeviceDesk
        '
        Me.txtPaired_DeviceDesk.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPaired_DeviceDesk.Location = New System.Drawing.Point(130, 296)
        Me.txtPaired_DeviceDesk.Name = "txtPaired_DeviceDesk"
        Me.txtPaired_DeviceDesk.ReadOnly = True
        Me.txtPaired_DeviceDesk.Size = New System.Drawing.Size(226, 20)
        Me.txtPaired_DeviceDesk.TabIndex = 42
        Me.txtPaired_DeviceDesk.Visible = False
        '
        'btnSelectDeviceDesk
        '
        Me.btnSelectDeviceDesk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelectDeviceDesk.Image = Global.UCConfig.My.Resources.Resources.DeviceDE16
        Me.btnSelectDeviceDesk.Location = New System.Drawing.Point(362, 293)
        Me.btnSelectDeviceDesk.Name = "btnSelectDeviceDesk"
        Me.btnSelectDeviceDesk.Size = New System.Drawing.Size(90, 25)
        Me.btnSelectDeviceDesk.TabIndex = 43
        Me.btnSelectDeviceDesk.Text = "Se&lect"
        Me.btnSelectDeviceDesk.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSelectDeviceDesk.UseVisualStyleBackColor = True
        Me.btnSelectDeviceDesk.Visible = False
        '
        'Label96
        '
        Me.Label96.AutoSize = True
        Me.Label96.Location = New System.Drawing.Point(17, 274)
        Me.Label96.Name = "Label96"
        Me.Label96.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label96.Size = New System.Drawing.Size(76, 16)
        Me.Label96.TabIndex = 35
        Me.Label96.Text = "&Mobile device:"
        Me.Label96.Visible = False
        '
        'txtPaired_DeviceMob
        '
        Me.txtPaired_DeviceMob.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPaired_DeviceMob.Location = New System.Drawing.Point(130, 271)
        Me.txtPaired_DeviceMob.Name = "txtPaired_DeviceMob"
        Me.txtPaired_DeviceMob.ReadOnly = True
        Me.txtPaired_DeviceMob.Size = New System.Drawing.Size(226, 20)
        Me.txtPaired_DeviceMob.TabIndex = 36
        Me.txtPaired_DeviceMob.Visible = False
        '
        'btnSelectDeviceMob
        '
        Me.btnSelectDeviceMob.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelectDeviceMob.Image = Global.UCConfig.My.Resources.Resources.DeviceDE16
        Me.btnSelectDeviceMob.Location = New System.Drawing.Point(362, 268)
        Me.btnSelectDeviceMob.Name = "btnSelectDeviceMob"
        Me.btnSelectDeviceMob.Size = New System.Drawing.Size(90, 25)
        Me.btnSelectDeviceMob.TabIndex = 37
        Me.btnSelectDeviceMob.Text = "Se&lect"
        Me.btnSelectDeviceMob.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSelectDeviceMob.UseVisualStyleBackColor = True
        Me.btnSelectDeviceMob.Visible = False
        '
        'Label30
        '
        Me.Label30.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label30.Image = Global.UCConfig.My.Resources.Resources.Mobile32
        Me.Label30.Location = New System.Drawing.Point(420, 5)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(32, 32)
        Me.Label30.TabIndex = 34
        '
        'txtScreen_Size
        '
        Me.txtScreen_Size.Location = New System.Drawing.Point(130, 228)
        Me.txtScreen_Size.Name = "txtScreen_Size"
        Me.txtScreen_Size.ReadOnly = True
        Me.txtScreen_Size.Size = New System.Drawing.Size(133, 20)
        Me.txtScreen_Size.TabIndex = 33
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(17, 231)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(65, 13)
        Me.Label10.TabIndex = 32
        Me.Label10.Text = "Screen size:"
        '
        'txtOS_Culture
        '
        Me.txtOS_Culture.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOS_Culture.Location = New System.Drawing.Point(130, 204)
        Me.txtOS_Culture.Name = "txtOS_Culture"
        Me.txtOS_Culture.ReadOnly = True
        Me.txtOS_Culture.Size = New System.Drawing.Size(322, 20)
        Me.txtOS_Culture.TabIndex = 29
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(17, 207)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(60, 13)
        Me.Label8.TabIndex = 28
        Me.Label8.Text = "OS culture:"
        '
        'txtOS_Name
        '
        Me.txtOS_Name.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOS_Name.Location = New System.Drawing.Point(130, 178)
        Me.txtOS_Name.Name = "txtOS_Name"
        Me.txtOS_Name.ReadOnly = True
        Me.txtOS_Name.Size = New System.Drawing.Size(322, 20)
        Me.txtOS_Name.TabIndex = 27
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(17, 181)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(54, 13)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "OS name:"
        '
        'txtMemory_TotalPhysical
        '
        Me.txtMemory_TotalPhysical.Location = New System.Drawing.Point(130, 152)
        Me.txtMemory_TotalPhysical.Name = "txtMemory_TotalPhysical"
        Me.txtMemory_TotalPhysical.ReadOnly = True
        Me.txtMemory_TotalPhysical.Size = New System.Drawing.Size(133, 20)
        Me.txtMemory_TotalPhysical.TabIndex = 23
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(17, 155)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(70, 13)
        Me.Label6.TabIndex = 22
        Me.Label6.Text = "Memory total:"
        '
        'txtDrive_TotalSpace
        '
        Me.txtDrive_TotalSpace.Location = New System.Drawing.Point(130, 126)
        Me.txtDrive_TotalSpace.Name = "txtDrive_TotalSpace"
        Me.txtDrive_TotalSpace.ReadOnly = True
        Me.txtDrive_TotalSpace.Size = New System.Drawing.Size(133, 20)
        Me.txtDrive_TotalSpace.TabIndex = 19
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 129)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Disk space:"
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(130, 46)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(322, 20)
        Me.txtName.TabIndex = 3
        '
        'txtShortName
        '
        Me.txtShortName.BackColor = System.Drawing.Color.White
        Me.txtShortName.Location = New System.Drawing.Point(130, 21)
        Me.txtShortName.Name = "txtShortName"
        Me.txtShortName.Size = New System.Drawing.Size(133, 20)
        Me.txtShortName.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 49)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "&Name:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "&Short name:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(17, 103)
        Me.Label4.Name = "Label4"
        Me.Label4.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label4.Size = New System.Drawing.Size(32, 16)
        Me.Label4.TabIndex = 38
        Me.Label4.Text = "&User:"
        '
        'txtPaired_User
        '
        Me.txtPaired_User.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPaired_User.Location = New System.Drawing.Point(130, 100)
        Me.txtPaired_User.Name = "txtPaired_User"
        Me.txtPaired_User.ReadOnly = True
        Me.txtPaired_User.Size = New System.Drawing.Size(226, 20)
        Me.txtPaired_User.TabIndex = 39
        '
        'btnSelectUser
        '
        Me.btnSelectUser.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelectUser.Image = Global.UCConfig.My.Resources.Resources.User16
        Me.btnSelectUser.Location = New System.Drawing.Point(362, 97)
        Me.btnSelectUser.Name = "btnSelectUser"
        Me.btnSelectUser.Size = New System.Drawing.Size(90, 25)
        Me.btnSelectUser.TabIndex = 40
        Me.btnSelectUser.Text = "Se&lect"
        Me.btnSelectUser.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSelectUser.UseVisualStyleBackColor = True
        '
        'editComputerPM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 422)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "editComputerPM"
        Me.Text = "Mobile handset"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtDrive_TotalSpace As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtOS_Culture As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtOS_Name As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtMemory_TotalPhysical As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtScreen_Size As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPaired_User As System.Windows.Forms.TextBox
    Friend WithEvents btnSelectUser As System.Windows.Forms.Button
    Friend WithEvents Label96 As System.Windows.Forms.Label
    Friend WithEvents txtPaired_DeviceMob As System.Windows.Forms.TextBox
    Friend WithEvents btnSelectDeviceMob As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtPaired_DeviceDesk As System.Windows.Forms.TextBox
    Friend WithEvents btnSelectDeviceDesk As System.Windows.Forms.Button
    Public WithEvents txtShortName As System.Windows.Forms.TextBox
    Friend WithEvents cmbTenantId As System.Windows.Forms.ComboBox
    Friend WithEvents lcmbTenant As System.Windows.Forms.Label
End Class
