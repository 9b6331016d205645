<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmContact_Deprecated
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmContact_Deprecated))
        Me.tabs = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.pnEmail = New System.Windows.Forms.Panel()
        Me.btnEmail = New System.Windows.Forms.Button()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.pnlWeb = New System.Windows.Forms.Panel()
        Me.btnWeb = New System.Windows.Forms.Button()
        Me.txtWeb = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.btnZip = New System.Windows.Forms.Button()
        Me.txtZip = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.txtTown = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.btnDial3 = New System.Windows.Forms.Button()
        Me.txtPhone3 = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnDial2 = New System.Windows.Forms.Button()
        Me.txtPhone2 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnDial1 = New System.Windows.Forms.Button()
        Me.txtPhone1 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.pnlCompany = New System.Windows.Forms.Panel()
        Me.btlSelCompany = New System.Windows.Forms.Button()
        Me.txtCompany = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.pnlName = New System.Windows.Forms.Panel()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pnlType = New System.Windows.Forms.Panel()
        Me.inType = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.inpTel = New Global.UCClientUI.ctlInput()
        Me.inpType = New Global.UCClientUI.ctlInput()
        Me.inpCompany = New Global.UCClientUI.ctlInput()
        Me.inpName = New Global.UCClientUI.ctlInput()
        Me.pnlPicture = New System.Windows.Forms.Panel()
        Me.calPicture = New System.Windows.Forms.PictureBox()
        Me.pnlOuter = New System.Windows.Forms.Panel()
        Me.pnlNotes = New Global.UCClientUI.ctlConfigPanel()
        Me.inpNotes = New Global.UCClientUI.ctlInput()
        Me.pnlAddress = New Global.UCClientUI.ctlConfigPanel()
        Me.addAddress = New Global.UCClientUI.ctlInput()
        Me.pnlEmail = New Global.UCClientUI.ctlConfigPanel()
        Me.addEmail = New Global.UCClientUI.ctlInput()
        Me.pnlTelephone = New Global.UCClientUI.ctlConfigPanel()
        Me.addTel = New Global.UCClientUI.ctlInput()
        Me.pnlLocation = New Global.UCClientUI.ctlConfigPanel()
        Me.tabs.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.pnEmail.SuspendLayout()
        Me.pnlWeb.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlCompany.SuspendLayout()
        Me.pnlName.SuspendLayout()
        Me.pnlType.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.pnlPicture.SuspendLayout()
        CType(Me.calPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlOuter.SuspendLayout()
        Me.pnlNotes.SuspendLayout()
        Me.pnlAddress.SuspendLayout()
        Me.pnlEmail.SuspendLayout()
        Me.pnlTelephone.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabs
        '
        Me.tabs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabs.Controls.Add(Me.TabPage1)
        Me.tabs.Controls.Add(Me.TabPage3)
        Me.tabs.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.tabs.ItemSize = New System.Drawing.Size(120, 24)
        Me.tabs.Location = New System.Drawing.Point(423, 12)
        Me.tabs.Multiline = True
        Me.tabs.Name = "tabs"
        Me.tabs.SelectedIndex = 0
        Me.tabs.Size = New System.Drawing.Size(318, 409)
        Me.tabs.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tabs.TabIndex = 0
        Me.tabs.Tag = ""
        '
        'TabPage1
        '
        Me.TabPage1.AutoScroll = True
        Me.TabPage1.Controls.Add(Me.pnEmail)
        Me.TabPage1.Controls.Add(Me.pnlWeb)
        Me.TabPage1.Controls.Add(Me.Panel7)
        Me.TabPage1.Controls.Add(Me.Panel6)
        Me.TabPage1.Controls.Add(Me.Panel1)
        Me.TabPage1.Controls.Add(Me.Panel4)
        Me.TabPage1.Controls.Add(Me.Panel3)
        Me.TabPage1.Controls.Add(Me.Panel2)
        Me.TabPage1.Controls.Add(Me.pnlCompany)
        Me.TabPage1.Controls.Add(Me.pnlName)
        Me.TabPage1.Controls.Add(Me.pnlType)
        Me.TabPage1.Location = New System.Drawing.Point(4, 28)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(310, 377)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Tag = "Contact16"
        Me.TabPage1.Text = "General"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'pnEmail
        '
        Me.pnEmail.Controls.Add(Me.btnEmail)
        Me.pnEmail.Controls.Add(Me.txtEmail)
        Me.pnEmail.Controls.Add(Me.Label9)
        Me.pnEmail.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnEmail.Location = New System.Drawing.Point(3, 301)
        Me.pnEmail.Name = "pnEmail"
        Me.pnEmail.Size = New System.Drawing.Size(304, 28)
        Me.pnEmail.TabIndex = 27
        '
        'btnEmail
        '
        Me.btnEmail.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEmail.Image = My.Resources.Resources.Email16
        Me.btnEmail.Location = New System.Drawing.Point(322, 4)
        Me.btnEmail.Name = "btnEmail"
        Me.btnEmail.Size = New System.Drawing.Size(25, 25)
        Me.btnEmail.TabIndex = 29
        Me.btnEmail.UseVisualStyleBackColor = True
        '
        'txtEmail
        '
        Me.txtEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEmail.Location = New System.Drawing.Point(117, 5)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(199, 23)
        Me.txtEmail.TabIndex = 28
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 8)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(39, 15)
        Me.Label9.TabIndex = 27
        Me.Label9.Text = "&Email:"
        '
        'pnlWeb
        '
        Me.pnlWeb.Controls.Add(Me.btnWeb)
        Me.pnlWeb.Controls.Add(Me.txtWeb)
        Me.pnlWeb.Controls.Add(Me.Label10)
        Me.pnlWeb.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlWeb.Location = New System.Drawing.Point(3, 273)
        Me.pnlWeb.Name = "pnlWeb"
        Me.pnlWeb.Size = New System.Drawing.Size(304, 28)
        Me.pnlWeb.TabIndex = 24
        '
        'btnWeb
        '
        Me.btnWeb.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnWeb.Image = My.Resources.Resources.Web16
        Me.btnWeb.Location = New System.Drawing.Point(322, 4)
        Me.btnWeb.Name = "btnWeb"
        Me.btnWeb.Size = New System.Drawing.Size(25, 25)
        Me.btnWeb.TabIndex = 26
        Me.btnWeb.UseVisualStyleBackColor = True
        '
        'txtWeb
        '
        Me.txtWeb.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWeb.Location = New System.Drawing.Point(117, 5)
        Me.txtWeb.Name = "txtWeb"
        Me.txtWeb.Size = New System.Drawing.Size(199, 23)
        Me.txtWeb.TabIndex = 25
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 8)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(55, 15)
        Me.Label10.TabIndex = 24
        Me.Label10.Text = "&Web site:"
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.btnZip)
        Me.Panel7.Controls.Add(Me.txtZip)
        Me.Panel7.Controls.Add(Me.Label13)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel7.Location = New System.Drawing.Point(3, 245)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(304, 28)
        Me.Panel7.TabIndex = 21
        '
        'btnZip
        '
        Me.btnZip.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnZip.Image = My.Resources.Resources.Locate16
        Me.btnZip.Location = New System.Drawing.Point(322, 4)
        Me.btnZip.Name = "btnZip"
        Me.btnZip.Size = New System.Drawing.Size(25, 25)
        Me.btnZip.TabIndex = 23
        Me.btnZip.UseVisualStyleBackColor = True
        '
        'txtZip
        '
        Me.txtZip.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtZip.Location = New System.Drawing.Point(117, 5)
        Me.txtZip.Name = "txtZip"
        Me.txtZip.Size = New System.Drawing.Size(129, 23)
        Me.txtZip.TabIndex = 22
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 8)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(71, 15)
        Me.Label13.TabIndex = 21
        Me.Label13.Text = "P&ostal code:"
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.txtTown)
        Me.Panel6.Controls.Add(Me.Label12)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(3, 217)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(304, 28)
        Me.Panel6.TabIndex = 19
        '
        'txtTown
        '
        Me.txtTown.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTown.Location = New System.Drawing.Point(117, 5)
        Me.txtTown.Name = "txtTown"
        Me.txtTown.Size = New System.Drawing.Size(227, 23)
        Me.txtTown.TabIndex = 20
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 8)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(40, 15)
        Me.Label12.TabIndex = 19
        Me.Label12.Text = "&Town:"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtAddress)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(3, 171)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(304, 46)
        Me.Panel1.TabIndex = 17
        '
        'txtAddress
        '
        Me.txtAddress.AcceptsReturn = True
        Me.txtAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAddress.Location = New System.Drawing.Point(117, 5)
        Me.txtAddress.Multiline = True
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(227, 36)
        Me.txtAddress.TabIndex = 18
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 8)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(52, 15)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "&Address:"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.btnDial3)
        Me.Panel4.Controls.Add(Me.txtPhone3)
        Me.Panel4.Controls.Add(Me.Label8)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(3, 143)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(304, 28)
        Me.Panel4.TabIndex = 14
        '
        'btnDial3
        '
        Me.btnDial3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDial3.Image = My.Resources.Resources.MakeCall16
        Me.btnDial3.Location = New System.Drawing.Point(322, 4)
        Me.btnDial3.Name = "btnDial3"
        Me.btnDial3.Size = New System.Drawing.Size(25, 25)
        Me.btnDial3.TabIndex = 16
        Me.btnDial3.UseVisualStyleBackColor = True
        '
        'txtPhone3
        '
        Me.txtPhone3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPhone3.Location = New System.Drawing.Point(117, 5)
        Me.txtPhone3.Name = "txtPhone3"
        Me.txtPhone3.Size = New System.Drawing.Size(199, 23)
        Me.txtPhone3.TabIndex = 15
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 8)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(53, 15)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Phone &3:"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.btnDial2)
        Me.Panel3.Controls.Add(Me.txtPhone2)
        Me.Panel3.Controls.Add(Me.Label7)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(3, 115)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(304, 28)
        Me.Panel3.TabIndex = 11
        '
        'btnDial2
        '
        Me.btnDial2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDial2.Image = My.Resources.Resources.MakeCall16
        Me.btnDial2.Location = New System.Drawing.Point(322, 4)
        Me.btnDial2.Name = "btnDial2"
        Me.btnDial2.Size = New System.Drawing.Size(25, 25)
        Me.btnDial2.TabIndex = 13
        Me.btnDial2.UseVisualStyleBackColor = True
        '
        'txtPhone2
        '
        Me.txtPhone2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPhone2.Location = New System.Drawing.Point(117, 5)
        Me.txtPhone2.Name = "txtPhone2"
        Me.txtPhone2.Size = New System.Drawing.Size(199, 23)
        Me.txtPhone2.TabIndex = 12
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(53, 15)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "Phone &2:"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnDial1)
        Me.Panel2.Controls.Add(Me.txtPhone1)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(3, 87)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(304, 28)
        Me.Panel2.TabIndex = 8
        '
        'btnDial1
        '
        Me.btnDial1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDial1.Image = My.Resources.Resources.MakeCall16
        Me.btnDial1.Location = New System.Drawing.Point(322, 4)
        Me.btnDial1.Name = "btnDial1"
        Me.btnDial1.Size = New System.Drawing.Size(25, 25)
        Me.btnDial1.TabIndex = 10
        Me.btnDial1.UseVisualStyleBackColor = True
        '
        'txtPhone1
        '
        Me.txtPhone1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPhone1.Location = New System.Drawing.Point(117, 5)
        Me.txtPhone1.Name = "txtPhone1"
        Me.txtPhone1.Size = New System.Drawing.Size(199, 23)
        Me.txtPhone1.TabIndex = 9
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 8)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(93, 15)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "&Main telephone:"
        '
        'pnlCompany
        '
        Me.pnlCompany.Controls.Add(Me.btlSelCompany)
        Me.pnlCompany.Controls.Add(Me.txtCompany)
        Me.pnlCompany.Controls.Add(Me.Label4)
        Me.pnlCompany.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlCompany.Location = New System.Drawing.Point(3, 59)
        Me.pnlCompany.Name = "pnlCompany"
        Me.pnlCompany.Size = New System.Drawing.Size(304, 28)
        Me.pnlCompany.TabIndex = 5
        '
        'btlSelCompany
        '
        Me.btlSelCompany.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btlSelCompany.Image = My.Resources.Resources.Search16
        Me.btlSelCompany.Location = New System.Drawing.Point(322, 4)
        Me.btlSelCompany.Name = "btlSelCompany"
        Me.btlSelCompany.Size = New System.Drawing.Size(25, 25)
        Me.btlSelCompany.TabIndex = 7
        Me.btlSelCompany.UseVisualStyleBackColor = True
        Me.btlSelCompany.Visible = False
        '
        'txtCompany
        '
        Me.txtCompany.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCompany.Location = New System.Drawing.Point(117, 5)
        Me.txtCompany.Name = "txtCompany"
        Me.txtCompany.Size = New System.Drawing.Size(227, 23)
        Me.txtCompany.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(62, 15)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "&Company:"
        '
        'pnlName
        '
        Me.pnlName.Controls.Add(Me.txtName)
        Me.pnlName.Controls.Add(Me.Label3)
        Me.pnlName.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlName.Location = New System.Drawing.Point(3, 31)
        Me.pnlName.Name = "pnlName"
        Me.pnlName.Size = New System.Drawing.Size(304, 28)
        Me.pnlName.TabIndex = 3
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(117, 5)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(227, 23)
        Me.txtName.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(42, 15)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "&Name:"
        '
        'pnlType
        '
        Me.pnlType.Controls.Add(Me.inType)
        Me.pnlType.Controls.Add(Me.Label1)
        Me.pnlType.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlType.Location = New System.Drawing.Point(3, 3)
        Me.pnlType.Name = "pnlType"
        Me.pnlType.Size = New System.Drawing.Size(304, 28)
        Me.pnlType.TabIndex = 0
        '
        'inType
        '
        Me.inType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.inType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.inType.FormattingEnabled = True
        Me.inType.Items.AddRange(New Object() {"Company", "Contact", "Individual"})
        Me.inType.Location = New System.Drawing.Point(117, 5)
        Me.inType.Name = "inType"
        Me.inType.Size = New System.Drawing.Size(227, 23)
        Me.inType.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 15)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Contact t&ype:"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.txtNotes)
        Me.TabPage3.Controls.Add(Me.Label2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 28)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(310, 377)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Tag = "Note16"
        Me.TabPage3.Text = "Notes"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'txtNotes
        '
        Me.txtNotes.AcceptsReturn = True
        Me.txtNotes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNotes.Location = New System.Drawing.Point(20, 36)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(271, 321)
        Me.txtNotes.TabIndex = 25
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 15)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Notes"
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Enabled = False
        Me.btnDelete.Image = My.Resources.Resources.Delete16
        Me.btnDelete.Location = New System.Drawing.Point(500, 427)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(76, 25)
        Me.btnDelete.TabIndex = 30
        Me.btnDelete.Text = "&Delete"
        Me.btnDelete.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(582, 427)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(76, 25)
        Me.btnCancel.TabIndex = 31
        Me.btnCancel.Text = "Cance&l"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(664, 427)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(76, 25)
        Me.btnSave.TabIndex = 32
        Me.btnSave.Text = "&Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.inpTel)
        Me.Panel5.Controls.Add(Me.inpType)
        Me.Panel5.Controls.Add(Me.inpCompany)
        Me.Panel5.Controls.Add(Me.inpName)
        Me.Panel5.Controls.Add(Me.pnlPicture)
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(405, 112)
        Me.Panel5.TabIndex = 33
        '
        'inpTel
        '
        Me.inpTel.BackColor = System.Drawing.Color.Transparent
        Me.inpTel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.inpTel.LabelText = "Label:"
        Me.inpTel.Location = New System.Drawing.Point(0, 81)
        Me.inpTel.Name = "inpTel"
        Me.inpTel.Size = New System.Drawing.Size(288, 24)
        Me.inpTel.TabIndex = 22
        '
        'inpType
        '
        Me.inpType.BackColor = System.Drawing.Color.Transparent
        Me.inpType.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.inpType.LabelText = "Label:"
        Me.inpType.Location = New System.Drawing.Point(0, 13)
        Me.inpType.Name = "inpType"
        Me.inpType.Size = New System.Drawing.Size(288, 24)
        Me.inpType.TabIndex = 21
        '
        'inpCompany
        '
        Me.inpCompany.BackColor = System.Drawing.Color.Transparent
        Me.inpCompany.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.inpCompany.LabelText = "Label:"
        Me.inpCompany.Location = New System.Drawing.Point(0, 59)
        Me.inpCompany.Name = "inpCompany"
        Me.inpCompany.Size = New System.Drawing.Size(288, 24)
        Me.inpCompany.TabIndex = 20
        '
        'inpName
        '
        Me.inpName.BackColor = System.Drawing.Color.Transparent
        Me.inpName.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.inpName.LabelText = "Label:"
        Me.inpName.Location = New System.Drawing.Point(0, 37)
        Me.inpName.Name = "inpName"
        Me.inpName.Size = New System.Drawing.Size(288, 24)
        Me.inpName.TabIndex = 19
        '
        'pnlPicture
        '
        Me.pnlPicture.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPicture.BackColor = System.Drawing.Color.White
        Me.pnlPicture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPicture.Controls.Add(Me.calPicture)
        Me.pnlPicture.Location = New System.Drawing.Point(304, 12)
        Me.pnlPicture.Name = "pnlPicture"
        Me.pnlPicture.Size = New System.Drawing.Size(90, 90)
        Me.pnlPicture.TabIndex = 17
        '
        'calPicture
        '
        Me.calPicture.Location = New System.Drawing.Point(4, 4)
        Me.calPicture.Name = "calPicture"
        Me.calPicture.Size = New System.Drawing.Size(80, 80)
        Me.calPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.calPicture.TabIndex = 0
        Me.calPicture.TabStop = False
        '
        'pnlOuter
        '
        Me.pnlOuter.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlOuter.AutoScroll = True
        Me.pnlOuter.Controls.Add(Me.pnlNotes)
        Me.pnlOuter.Controls.Add(Me.pnlAddress)
        Me.pnlOuter.Controls.Add(Me.pnlEmail)
        Me.pnlOuter.Controls.Add(Me.pnlTelephone)
        Me.pnlOuter.Controls.Add(Me.pnlLocation)
        Me.pnlOuter.Location = New System.Drawing.Point(0, 113)
        Me.pnlOuter.Name = "pnlOuter"
        Me.pnlOuter.Size = New System.Drawing.Size(405, 349)
        Me.pnlOuter.TabIndex = 37
        '
        'pnlNotes
        '
        Me.pnlNotes.BackColor = System.Drawing.Color.Transparent
        Me.pnlNotes.Controls.Add(Me.inpNotes)
        Me.pnlNotes.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlNotes.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.pnlNotes.Location = New System.Drawing.Point(0, 172)
        Me.pnlNotes.Name = "pnlNotes"
        Me.pnlNotes.Size = New System.Drawing.Size(405, 117)
        Me.pnlNotes.TabIndex = 40
        '
        'inpNotes
        '
        Me.inpNotes.BackColor = System.Drawing.Color.Transparent
        Me.inpNotes.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.inpNotes.LabelText = "Label:"
        Me.inpNotes.Location = New System.Drawing.Point(0, 8)
        Me.inpNotes.Name = "inpNotes"
        Me.inpNotes.Size = New System.Drawing.Size(405, 24)
        Me.inpNotes.TabIndex = 57
        '
        'pnlAddress
        '
        Me.pnlAddress.BackColor = System.Drawing.Color.Transparent
        Me.pnlAddress.Controls.Add(Me.addAddress)
        Me.pnlAddress.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlAddress.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.pnlAddress.Location = New System.Drawing.Point(0, 129)
        Me.pnlAddress.Name = "pnlAddress"
        Me.pnlAddress.Size = New System.Drawing.Size(405, 43)
        Me.pnlAddress.TabIndex = 39
        '
        'addAddress
        '
        Me.addAddress.BackColor = System.Drawing.Color.Transparent
        Me.addAddress.Dock = System.Windows.Forms.DockStyle.Top
        Me.addAddress.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.addAddress.LabelText = "Label:"
        Me.addAddress.Location = New System.Drawing.Point(0, 0)
        Me.addAddress.Name = "addAddress"
        Me.addAddress.Size = New System.Drawing.Size(405, 24)
        Me.addAddress.TabIndex = 59
        '
        'pnlEmail
        '
        Me.pnlEmail.BackColor = System.Drawing.Color.Transparent
        Me.pnlEmail.Controls.Add(Me.addEmail)
        Me.pnlEmail.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlEmail.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.pnlEmail.Location = New System.Drawing.Point(0, 86)
        Me.pnlEmail.Name = "pnlEmail"
        Me.pnlEmail.Size = New System.Drawing.Size(405, 43)
        Me.pnlEmail.TabIndex = 38
        '
        'addEmail
        '
        Me.addEmail.BackColor = System.Drawing.Color.Transparent
        Me.addEmail.Dock = System.Windows.Forms.DockStyle.Top
        Me.addEmail.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.addEmail.LabelText = "Label:"
        Me.addEmail.Location = New System.Drawing.Point(0, 0)
        Me.addEmail.Name = "addEmail"
        Me.addEmail.Size = New System.Drawing.Size(405, 24)
        Me.addEmail.TabIndex = 59
        '
        'pnlTelephone
        '
        Me.pnlTelephone.BackColor = System.Drawing.Color.Transparent
        Me.pnlTelephone.Controls.Add(Me.addTel)
        Me.pnlTelephone.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTelephone.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.pnlTelephone.Location = New System.Drawing.Point(0, 43)
        Me.pnlTelephone.Name = "pnlTelephone"
        Me.pnlTelephone.Size = New System.Drawing.Size(405, 43)
        Me.pnlTelephone.TabIndex = 37
        '
        'addTel
        '
        Me.addTel.BackColor = System.Drawing.Color.Transparent
        Me.addTel.Dock = System.Windows.Forms.DockStyle.Top
        Me.addTel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.addTel.LabelText = "Label:"
        Me.addTel.Location = New System.Drawing.Point(0, 0)
        Me.addTel.Name = "addTel"
        Me.addTel.Size = New System.Drawing.Size(405, 24)
        Me.addTel.TabIndex = 59
        '
        'pnlLocation
        '
        Me.pnlLocation.BackColor = System.Drawing.Color.Transparent
        Me.pnlLocation.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlLocation.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.pnlLocation.Location = New System.Drawing.Point(0, 0)
        Me.pnlLocation.Name = "pnlLocation"
        Me.pnlLocation.Size = New System.Drawing.Size(405, 43)
        Me.pnlLocation.TabIndex = 36
        '
        'frmContact_Deprecated
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(753, 462)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.pnlOuter)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.tabs)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(1000, 600)
        Me.MinimumSize = New System.Drawing.Size(340, 400)
        Me.Name = "frmContact"
        Me.Text = "Contact"
        Me.tabs.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.pnEmail.ResumeLayout(False)
        Me.pnEmail.PerformLayout()
        Me.pnlWeb.ResumeLayout(False)
        Me.pnlWeb.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.pnlCompany.ResumeLayout(False)
        Me.pnlCompany.PerformLayout()
        Me.pnlName.ResumeLayout(False)
        Me.pnlName.PerformLayout()
        Me.pnlType.ResumeLayout(False)
        Me.pnlType.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.pnlPicture.ResumeLayout(False)
        CType(Me.calPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlOuter.ResumeLayout(False)
        Me.pnlNotes.ResumeLayout(False)
        Me.pnlNotes.PerformLayout()
        Me.pnlAddress.ResumeLayout(False)
        Me.pnlAddress.PerformLayout()
        Me.pnlEmail.ResumeLayout(False)
        Me.pnlEmail.PerformLayout()
        Me.pnlTelephone.ResumeLayout(False)
        Me.pnlTelephone.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabs As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlName As System.Windows.Forms.Panel
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents pnlType As System.Windows.Forms.Panel
    Friend WithEvents inType As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pnlCompany As System.Windows.Forms.Panel
    Friend WithEvents btlSelCompany As System.Windows.Forms.Button
    Friend WithEvents txtCompany As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents txtPhone3 As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents txtPhone2 As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents txtPhone1 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnDial3 As System.Windows.Forms.Button
    Friend WithEvents btnDial2 As System.Windows.Forms.Button
    Friend WithEvents btnDial1 As System.Windows.Forms.Button
    Friend WithEvents pnEmail As System.Windows.Forms.Panel
    Friend WithEvents btnEmail As System.Windows.Forms.Button
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents pnlWeb As System.Windows.Forms.Panel
    Friend WithEvents btnWeb As System.Windows.Forms.Button
    Friend WithEvents txtWeb As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents btnZip As System.Windows.Forms.Button
    Friend WithEvents txtZip As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents txtTown As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents pnlPicture As System.Windows.Forms.Panel
    Friend WithEvents calPicture As System.Windows.Forms.PictureBox
    Friend WithEvents inpName As ctlInput
    Friend WithEvents inpType As ctlInput
    Friend WithEvents inpCompany As ctlInput
    Friend WithEvents inpTel As ctlInput
    Friend WithEvents pnlLocation As ctlConfigPanel
    Friend WithEvents pnlTelephone As ctlConfigPanel
    Friend WithEvents pnlEmail As ctlConfigPanel
    Friend WithEvents pnlOuter As System.Windows.Forms.Panel
    Friend WithEvents pnlAddress As ctlConfigPanel
    Friend WithEvents pnlNotes As ctlConfigPanel
    Friend WithEvents inpNotes As ctlInput
    Friend WithEvents addAddress As ctlInput
    Friend WithEvents addEmail As ctlInput
    Friend WithEvents addTel As ctlInput
End Class
