<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class editUser
    Inherits frmEdit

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
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.cmbPolicyId = New System.Windows.Forms.ComboBox()
        Me.cmbTenantId = New System.Windows.Forms.ComboBox()
        Me.cmbDepartment = New System.Windows.Forms.ComboBox()
        Me.cmbADSync = New System.Windows.Forms.ComboBox()
        Me.pnlImage = New System.Windows.Forms.Panel()
        Me.btnSelectImage = New System.Windows.Forms.LinkLabel()
        Me.picImage = New System.Windows.Forms.PictureBox()
        Me.lcmbTenant = New System.Windows.Forms.Label()
        Me.lcmbADSync = New System.Windows.Forms.Label()
        Me.chkCalendar = New System.Windows.Forms.CheckBox()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkDisabled = New System.Windows.Forms.CheckBox()
        Me.chkPrivacy = New System.Windows.Forms.CheckBox()
        Me.chkHide = New System.Windows.Forms.CheckBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtState = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.txtShortName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtHome = New System.Windows.Forms.TextBox()
        Me.chkSelSoftphone = New System.Windows.Forms.CheckBox()
        Me.txtDDI = New System.Windows.Forms.TextBox()
        Me.txtCurrentTel = New System.Windows.Forms.ComboBox()
        Me.txtMobile = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtDeskDevice = New System.Windows.Forms.TextBox()
        Me.chkSelDeskphone = New System.Windows.Forms.CheckBox()
        Me.pnlExtraTel = New System.Windows.Forms.Panel()
        Me.lSecondDevice = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtSecondDevice = New System.Windows.Forms.TextBox()
        Me.txtMobileDevice = New System.Windows.Forms.TextBox()
        Me.txtSoftPassword = New System.Windows.Forms.TextBox()
        Me.lSoftPassword = New System.Windows.Forms.Label()
        Me.chkSelMobile = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.dlg = New System.Windows.Forms.OpenFileDialog()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.pnlImage.SuspendLayout()
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.pnlExtraTel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.pnlImage)
        Me.Panel1.Controls.Add(Me.lcmbTenant)
        Me.Panel1.Controls.Add(Me.lcmbADSync)
        Me.Panel1.Controls.Add(Me.chkCalendar)
        Me.Panel1.Controls.Add(Me.txtEmail)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.chkDisabled)
        Me.Panel1.Controls.Add(Me.chkPrivacy)
        Me.Panel1.Controls.Add(Me.chkHide)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.Label30)
        Me.Panel1.Controls.Add(Me.txtState)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.txtName)
        Me.Panel1.Controls.Add(Me.txtShortName)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.txtPassword)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Location = New System.Drawing.Point(12, 35)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(453, 349)
        Me.Panel1.TabIndex = 2
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.Controls.Add(Me.cmbPolicyId)
        Me.Panel3.Controls.Add(Me.cmbTenantId)
        Me.Panel3.Controls.Add(Me.cmbDepartment)
        Me.Panel3.Controls.Add(Me.cmbADSync)
        Me.Panel3.Location = New System.Drawing.Point(122, 137)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(252, 100)
        Me.Panel3.TabIndex = 11
        '
        'cmbPolicyId
        '
        Me.cmbPolicyId.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbPolicyId.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPolicyId.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPolicyId.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPolicyId.FormattingEnabled = True
        Me.cmbPolicyId.Location = New System.Drawing.Point(0, 0)
        Me.cmbPolicyId.Name = "cmbPolicyId"
        Me.cmbPolicyId.Size = New System.Drawing.Size(252, 21)
        Me.cmbPolicyId.TabIndex = 11
        '
        'cmbTenantId
        '
        Me.cmbTenantId.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTenantId.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbTenantId.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbTenantId.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTenantId.FormattingEnabled = True
        Me.cmbTenantId.Location = New System.Drawing.Point(0, 79)
        Me.cmbTenantId.Name = "cmbTenantId"
        Me.cmbTenantId.Size = New System.Drawing.Size(252, 21)
        Me.cmbTenantId.TabIndex = 96
        Me.cmbTenantId.Visible = False
        '
        'cmbDepartment
        '
        Me.cmbDepartment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDepartment.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbDepartment.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbDepartment.FormattingEnabled = True
        Me.cmbDepartment.Location = New System.Drawing.Point(0, 26)
        Me.cmbDepartment.Name = "cmbDepartment"
        Me.cmbDepartment.Size = New System.Drawing.Size(252, 21)
        Me.cmbDepartment.Sorted = True
        Me.cmbDepartment.TabIndex = 13
        '
        'cmbADSync
        '
        Me.cmbADSync.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbADSync.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbADSync.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbADSync.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbADSync.FormattingEnabled = True
        Me.cmbADSync.Location = New System.Drawing.Point(0, 52)
        Me.cmbADSync.Name = "cmbADSync"
        Me.cmbADSync.Size = New System.Drawing.Size(252, 21)
        Me.cmbADSync.TabIndex = 15
        '
        'pnlImage
        '
        Me.pnlImage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlImage.Controls.Add(Me.btnSelectImage)
        Me.pnlImage.Controls.Add(Me.picImage)
        Me.pnlImage.Location = New System.Drawing.Point(373, 137)
        Me.pnlImage.Name = "pnlImage"
        Me.pnlImage.Size = New System.Drawing.Size(80, 100)
        Me.pnlImage.TabIndex = 102
        '
        'btnSelectImage
        '
        Me.btnSelectImage.ActiveLinkColor = System.Drawing.Color.Blue
        Me.btnSelectImage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelectImage.AutoEllipsis = True
        Me.btnSelectImage.LinkColor = System.Drawing.Color.Blue
        Me.btnSelectImage.Location = New System.Drawing.Point(3, 73)
        Me.btnSelectImage.Name = "btnSelectImage"
        Me.btnSelectImage.Size = New System.Drawing.Size(74, 28)
        Me.btnSelectImage.TabIndex = 1
        Me.btnSelectImage.TabStop = True
        Me.btnSelectImage.Text = "Select"
        Me.btnSelectImage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnSelectImage.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'picImage
        '
        Me.picImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picImage.Image = My.Resources.Resources.Contact96
        Me.picImage.Location = New System.Drawing.Point(6, 0)
        Me.picImage.Name = "picImage"
        Me.picImage.Size = New System.Drawing.Size(73, 73)
        Me.picImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picImage.TabIndex = 0
        Me.picImage.TabStop = False
        '
        'lcmbTenant
        '
        Me.lcmbTenant.AutoSize = True
        Me.lcmbTenant.Location = New System.Drawing.Point(16, 220)
        Me.lcmbTenant.Name = "lcmbTenant"
        Me.lcmbTenant.Size = New System.Drawing.Size(44, 13)
        Me.lcmbTenant.TabIndex = 95
        Me.lcmbTenant.Text = "&Tenant:"
        Me.lcmbTenant.Visible = False
        '
        'lcmbADSync
        '
        Me.lcmbADSync.AutoSize = True
        Me.lcmbADSync.Location = New System.Drawing.Point(16, 192)
        Me.lcmbADSync.Name = "lcmbADSync"
        Me.lcmbADSync.Size = New System.Drawing.Size(85, 13)
        Me.lcmbADSync.TabIndex = 14
        Me.lcmbADSync.Text = "Acti&ve Directory:"
        '
        'chkCalendar
        '
        Me.chkCalendar.AutoSize = True
        Me.chkCalendar.Location = New System.Drawing.Point(255, 283)
        Me.chkCalendar.Name = "chkCalendar"
        Me.chkCalendar.Size = New System.Drawing.Size(120, 17)
        Me.chkCalendar.TabIndex = 24
        Me.chkCalendar.Text = "&Calendar integration"
        Me.chkCalendar.UseVisualStyleBackColor = True
        '
        'txtEmail
        '
        Me.txtEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEmail.Location = New System.Drawing.Point(122, 87)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(331, 20)
        Me.txtEmail.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 90)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "&Email address:"
        '
        'chkDisabled
        '
        Me.chkDisabled.AutoSize = True
        Me.chkDisabled.Location = New System.Drawing.Point(255, 306)
        Me.chkDisabled.Name = "chkDisabled"
        Me.chkDisabled.Size = New System.Drawing.Size(67, 17)
        Me.chkDisabled.TabIndex = 25
        Me.chkDisabled.Text = "&Disabled"
        Me.chkDisabled.UseVisualStyleBackColor = True
        '
        'chkPrivacy
        '
        Me.chkPrivacy.AutoSize = True
        Me.chkPrivacy.Location = New System.Drawing.Point(19, 306)
        Me.chkPrivacy.Name = "chkPrivacy"
        Me.chkPrivacy.Size = New System.Drawing.Size(138, 17)
        Me.chkPrivacy.TabIndex = 22
        Me.chkPrivacy.Text = "Keep call details &private"
        Me.chkPrivacy.UseVisualStyleBackColor = True
        '
        'chkHide
        '
        Me.chkHide.AutoSize = True
        Me.chkHide.Location = New System.Drawing.Point(19, 283)
        Me.chkHide.Name = "chkHide"
        Me.chkHide.Size = New System.Drawing.Size(79, 17)
        Me.chkHide.TabIndex = 21
        Me.chkHide.Text = "&Hide status"
        Me.chkHide.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(16, 262)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(50, 13)
        Me.Label11.TabIndex = 94
        Me.Label11.Text = "Options"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(16, 166)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(65, 13)
        Me.Label10.TabIndex = 12
        Me.Label10.Text = "Depa&rtment:"
        '
        'Label30
        '
        Me.Label30.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label30.Image = My.Resources.Resources.User32
        Me.Label30.Location = New System.Drawing.Point(405, 13)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(32, 32)
        Me.Label30.TabIndex = 37
        '
        'txtState
        '
        Me.txtState.Enabled = False
        Me.txtState.Location = New System.Drawing.Point(122, 13)
        Me.txtState.Name = "txtState"
        Me.txtState.Size = New System.Drawing.Size(119, 20)
        Me.txtState.TabIndex = 91
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(16, 16)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(35, 13)
        Me.Label8.TabIndex = 90
        Me.Label8.Text = "State:"
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(122, 62)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(331, 20)
        Me.txtName.TabIndex = 5
        '
        'txtShortName
        '
        Me.txtShortName.Location = New System.Drawing.Point(122, 37)
        Me.txtShortName.Name = "txtShortName"
        Me.txtShortName.Size = New System.Drawing.Size(119, 20)
        Me.txtShortName.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 65)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "&Name:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "S&hort name:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(16, 141)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(38, 13)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Poli&cy:"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(122, 112)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(331, 20)
        Me.txtPassword.TabIndex = 9
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 114)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "&Password:"
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.Controls.Add(Me.txtHome)
        Me.Panel2.Controls.Add(Me.chkSelSoftphone)
        Me.Panel2.Controls.Add(Me.txtDDI)
        Me.Panel2.Controls.Add(Me.txtCurrentTel)
        Me.Panel2.Controls.Add(Me.txtMobile)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.Label13)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.Label14)
        Me.Panel2.Controls.Add(Me.Label12)
        Me.Panel2.Controls.Add(Me.GroupBox1)
        Me.Panel2.Controls.Add(Me.GroupBox2)
        Me.Panel2.Location = New System.Drawing.Point(12, 35)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(453, 302)
        Me.Panel2.TabIndex = 100
        '
        'txtHome
        '
        Me.txtHome.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHome.Location = New System.Drawing.Point(122, 203)
        Me.txtHome.Name = "txtHome"
        Me.txtHome.Size = New System.Drawing.Size(297, 20)
        Me.txtHome.TabIndex = 11
        '
        'chkSelSoftphone
        '
        Me.chkSelSoftphone.AutoSize = True
        Me.chkSelSoftphone.Location = New System.Drawing.Point(225, 100)
        Me.chkSelSoftphone.Name = "chkSelSoftphone"
        Me.chkSelSoftphone.Size = New System.Drawing.Size(60, 17)
        Me.chkSelSoftphone.TabIndex = 5
        Me.chkSelSoftphone.Text = "P&rimary"
        Me.chkSelSoftphone.UseVisualStyleBackColor = True
        Me.chkSelSoftphone.Visible = False
        '
        'txtDDI
        '
        Me.txtDDI.Location = New System.Drawing.Point(122, 178)
        Me.txtDDI.Name = "txtDDI"
        Me.txtDDI.Size = New System.Drawing.Size(297, 20)
        Me.txtDDI.TabIndex = 9
        '
        'txtCurrentTel
        '
        Me.txtCurrentTel.Location = New System.Drawing.Point(122, 22)
        Me.txtCurrentTel.Name = "txtCurrentTel"
        Me.txtCurrentTel.Size = New System.Drawing.Size(96, 21)
        Me.txtCurrentTel.TabIndex = 31
        '
        'txtMobile
        '
        Me.txtMobile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMobile.Location = New System.Drawing.Point(122, 228)
        Me.txtMobile.Name = "txtMobile"
        Me.txtMobile.Size = New System.Drawing.Size(297, 20)
        Me.txtMobile.TabIndex = 13
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 25)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(58, 13)
        Me.Label6.TabIndex = 30
        Me.Label6.Text = "Current &tel:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(16, 231)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(41, 13)
        Me.Label13.TabIndex = 12
        Me.Label13.Text = "&Mobile:"
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.Image = My.Resources.Resources.User32
        Me.Label7.Location = New System.Drawing.Point(405, 13)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(32, 32)
        Me.Label7.TabIndex = 37
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(16, 181)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(29, 13)
        Me.Label14.TabIndex = 8
        Me.Label14.Text = "&DDI:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(16, 206)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(38, 13)
        Me.Label12.TabIndex = 10
        Me.Label12.Text = "&Home:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.txtDeskDevice)
        Me.GroupBox1.Controls.Add(Me.chkSelDeskphone)
        Me.GroupBox1.Controls.Add(Me.pnlExtraTel)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 52)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(430, 102)
        Me.GroupBox1.TabIndex = 42
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Internal numbers"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(65, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Desk&phone:"
        '
        'txtDeskDevice
        '
        Me.txtDeskDevice.Location = New System.Drawing.Point(114, 21)
        Me.txtDeskDevice.Name = "txtDeskDevice"
        Me.txtDeskDevice.Size = New System.Drawing.Size(96, 20)
        Me.txtDeskDevice.TabIndex = 1
        '
        'chkSelDeskphone
        '
        Me.chkSelDeskphone.AutoSize = True
        Me.chkSelDeskphone.Location = New System.Drawing.Point(217, 23)
        Me.chkSelDeskphone.Name = "chkSelDeskphone"
        Me.chkSelDeskphone.Size = New System.Drawing.Size(60, 17)
        Me.chkSelDeskphone.TabIndex = 2
        Me.chkSelDeskphone.Text = "&Primary"
        Me.chkSelDeskphone.UseVisualStyleBackColor = True
        Me.chkSelDeskphone.Visible = False
        '
        'pnlExtraTel
        '
        Me.pnlExtraTel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlExtraTel.Controls.Add(Me.lSecondDevice)
        Me.pnlExtraTel.Controls.Add(Me.Label16)
        Me.pnlExtraTel.Controls.Add(Me.txtSecondDevice)
        Me.pnlExtraTel.Controls.Add(Me.txtMobileDevice)
        Me.pnlExtraTel.Controls.Add(Me.txtSoftPassword)
        Me.pnlExtraTel.Controls.Add(Me.lSoftPassword)
        Me.pnlExtraTel.Controls.Add(Me.chkSelMobile)
        Me.pnlExtraTel.Location = New System.Drawing.Point(3, 41)
        Me.pnlExtraTel.Name = "pnlExtraTel"
        Me.pnlExtraTel.Size = New System.Drawing.Size(426, 59)
        Me.pnlExtraTel.TabIndex = 2
        '
        'lSecondDevice
        '
        Me.lSecondDevice.AutoSize = True
        Me.lSecondDevice.Location = New System.Drawing.Point(5, 10)
        Me.lSecondDevice.Name = "lSecondDevice"
        Me.lSecondDevice.Size = New System.Drawing.Size(59, 13)
        Me.lSecondDevice.TabIndex = 3
        Me.lSecondDevice.Text = "Softphone:"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(5, 36)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(89, 13)
        Me.Label16.TabIndex = 5
        Me.Label16.Text = "Mo&bile extension:"
        '
        'txtSecondDevice
        '
        Me.txtSecondDevice.Location = New System.Drawing.Point(111, 7)
        Me.txtSecondDevice.Name = "txtSecondDevice"
        Me.txtSecondDevice.Size = New System.Drawing.Size(96, 20)
        Me.txtSecondDevice.TabIndex = 4
        '
        'txtMobileDevice
        '
        Me.txtMobileDevice.Location = New System.Drawing.Point(111, 33)
        Me.txtMobileDevice.Name = "txtMobileDevice"
        Me.txtMobileDevice.Size = New System.Drawing.Size(96, 20)
        Me.txtMobileDevice.TabIndex = 6
        '
        'txtSoftPassword
        '
        Me.txtSoftPassword.Location = New System.Drawing.Point(298, 7)
        Me.txtSoftPassword.Name = "txtSoftPassword"
        Me.txtSoftPassword.Size = New System.Drawing.Size(110, 20)
        Me.txtSoftPassword.TabIndex = 6
        Me.txtSoftPassword.UseSystemPasswordChar = True
        Me.txtSoftPassword.Visible = False
        '
        'lSoftPassword
        '
        Me.lSoftPassword.Location = New System.Drawing.Point(211, 5)
        Me.lSoftPassword.Name = "lSoftPassword"
        Me.lSoftPassword.Size = New System.Drawing.Size(78, 27)
        Me.lSoftPassword.TabIndex = 5
        Me.lSoftPassword.Text = "Pass&word:"
        Me.lSoftPassword.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lSoftPassword.Visible = False
        '
        'chkSelMobile
        '
        Me.chkSelMobile.AutoSize = True
        Me.chkSelMobile.Location = New System.Drawing.Point(214, 35)
        Me.chkSelMobile.Name = "chkSelMobile"
        Me.chkSelMobile.Size = New System.Drawing.Size(60, 17)
        Me.chkSelMobile.TabIndex = 8
        Me.chkSelMobile.Text = "Pr&imary"
        Me.chkSelMobile.UseVisualStyleBackColor = True
        Me.chkSelMobile.Visible = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 158)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(430, 102)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "External numbers"
        '
        'dlg
        '
        Me.dlg.Filter = "Package file|*.pkg"
        Me.dlg.Title = "Upload file"
        '
        'editUser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 428)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel2)
        Me.Name = "editUser"
        Me.Text = "User"
        Me.Controls.SetChildIndex(Me.Panel2, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.pnlImage.ResumeLayout(False)
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.pnlExtraTel.ResumeLayout(False)
        Me.pnlExtraTel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtState As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents cmbPolicyId As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbDepartment As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents chkHide As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrivacy As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisabled As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents txtDDI As System.Windows.Forms.TextBox
    Friend WithEvents txtCurrentTel As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtMobile As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDeskDevice As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtHome As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents chkCalendar As System.Windows.Forms.CheckBox
    Friend WithEvents txtSecondDevice As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtMobileDevice As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents cmbADSync As System.Windows.Forms.ComboBox
    Friend WithEvents lcmbADSync As System.Windows.Forms.Label
    Friend WithEvents chkSelMobile As System.Windows.Forms.CheckBox
    Friend WithEvents chkSelSoftphone As System.Windows.Forms.CheckBox
    Friend WithEvents chkSelDeskphone As System.Windows.Forms.CheckBox
    Friend WithEvents txtSoftPassword As System.Windows.Forms.TextBox
    Friend WithEvents lSoftPassword As System.Windows.Forms.Label
    Friend WithEvents lSecondDevice As System.Windows.Forms.Label
    Friend WithEvents pnlExtraTel As System.Windows.Forms.Panel
    Friend WithEvents cmbTenantId As System.Windows.Forms.ComboBox
    Friend WithEvents lcmbTenant As System.Windows.Forms.Label
    Public WithEvents txtShortName As System.Windows.Forms.TextBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents pnlImage As System.Windows.Forms.Panel
    Friend WithEvents picImage As System.Windows.Forms.PictureBox
    Friend WithEvents btnSelectImage As System.Windows.Forms.LinkLabel
    Friend WithEvents dlg As System.Windows.Forms.OpenFileDialog
End Class
