Partial Public Class frmEdit
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.pnlPVPage = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtColSize = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtDDI = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pnlAvailabilityAction = New System.Windows.Forms.Panel()
        Me.AALabel2 = New System.Windows.Forms.Label()
        Me.AACombo = New System.Windows.Forms.ComboBox()
        Me.cmbAvailAction = New System.Windows.Forms.ComboBox()
        Me.AATextbox = New System.Windows.Forms.TextBox()
        Me.AALabel = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.AAExplain = New System.Windows.Forms.Label()
        Me.AATextbox2 = New System.Windows.Forms.TextBox()
        Me.cmbDevice = New System.Windows.Forms.ComboBox()
        Me.pnlRssPage = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtRssUrl = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtRssTitle = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.pnlExtensionPage = New System.Windows.Forms.Panel()
        Me.cmbEAvailability = New System.Windows.Forms.ComboBox()
        Me.txtENotes = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtEMessage = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtEDepartment = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtEName = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtEDDI = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtEShortname = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.pnlDialingRule = New System.Windows.Forms.Panel()
        Me.btnDial = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.grdDialing = New System.Windows.Forms.DataGridView()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.chkManual = New System.Windows.Forms.RadioButton()
        Me.chkAuto = New System.Windows.Forms.RadioButton()
        Me.txtTest = New System.Windows.Forms.TextBox()
        Me.pnlAvailabilityEnter = New System.Windows.Forms.Panel()
        Me.btnAvailDown = New System.Windows.Forms.Button()
        Me.btnAvailUp = New System.Windows.Forms.Button()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.grdAvailability = New System.Windows.Forms.DataGridView()
        Me.DataGridViewImageColumn8 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewTextBoxColumn19 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn21 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnAvailEdit = New System.Windows.Forms.Button()
        Me.btnAvailRemove = New System.Windows.Forms.Button()
        Me.btnAvailAdd = New System.Windows.Forms.Button()
        Me.txtAState = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.pnlUserPage = New System.Windows.Forms.Panel()
        Me.cmbUCurrentTel = New System.Windows.Forms.ComboBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.txtUEmail = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtUMobile = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txtUDeskphone2 = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.cmbUAvailability = New System.Windows.Forms.ComboBox()
        Me.txtUNotes = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtUMessage = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtUDepartment = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtUName = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.txtUDeskphone = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtUShortName = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.pnlDialingHelpers = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.lPicLync = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Pic1 = New System.Windows.Forms.Label()
        Me.btnLync = New System.Windows.Forms.Button()
        Me.btnCallTo = New System.Windows.Forms.Button()
        Me.btnTapiRequest = New System.Windows.Forms.Button()
        Me.btnTapiDriver = New System.Windows.Forms.Button()
        Me.btnOpera = New System.Windows.Forms.Button()
        Me.btnFirefox = New System.Windows.Forms.Button()
        Me.btnChrome = New System.Windows.Forms.Button()
        Me.btnIE = New System.Windows.Forms.Button()
        Me.lLync = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.btnIENative = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout
        Me.pnlPVPage.SuspendLayout
        Me.pnlAvailabilityAction.SuspendLayout
        Me.pnlRssPage.SuspendLayout
        Me.pnlExtensionPage.SuspendLayout
        Me.pnlDialingRule.SuspendLayout
        CType(Me.grdDialing,System.ComponentModel.ISupportInitialize).BeginInit
        Me.pnlAvailabilityEnter.SuspendLayout
        CType(Me.grdAvailability,System.ComponentModel.ISupportInitialize).BeginInit
        Me.pnlUserPage.SuspendLayout
        Me.pnlDialingHelpers.SuspendLayout
        Me.TableLayoutPanel2.SuspendLayout
        Me.SuspendLayout
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(170, 360)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(219, 33)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(103, 27)
        Me.OK_Button.TabIndex = 6
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Cancel_Button.Location = New System.Drawing.Point(112, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(104, 27)
        Me.Cancel_Button.TabIndex = 7
        Me.Cancel_Button.Text = "Cancel"
        '
        'pnlPVPage
        '
        Me.pnlPVPage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.pnlPVPage.Controls.Add(Me.Label4)
        Me.pnlPVPage.Controls.Add(Me.txtColSize)
        Me.pnlPVPage.Controls.Add(Me.Label2)
        Me.pnlPVPage.Controls.Add(Me.Label5)
        Me.pnlPVPage.Controls.Add(Me.txtDDI)
        Me.pnlPVPage.Controls.Add(Me.Label1)
        Me.pnlPVPage.Controls.Add(Me.txtTitle)
        Me.pnlPVPage.Controls.Add(Me.Label3)
        Me.pnlPVPage.Location = New System.Drawing.Point(-1, -1)
        Me.pnlPVPage.Name = "pnlPVPage"
        Me.pnlPVPage.Size = New System.Drawing.Size(400, 220)
        Me.pnlPVPage.TabIndex = 2
        Me.pnlPVPage.Visible = false
        '
        'Label4
        '
        Me.Label4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label4.Location = New System.Drawing.Point(113, 81)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(273, 42)
        Me.Label4.TabIndex = 72
        Me.Label4.Text = "Enter the number of columns to display (or leave blank for automatic sizing)"
        Me.Label4.UseMnemonic = false
        '
        'txtColSize
        '
        Me.txtColSize.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtColSize.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtColSize.Location = New System.Drawing.Point(117, 50)
        Me.txtColSize.Name = "txtColSize"
        Me.txtColSize.Size = New System.Drawing.Size(264, 23)
        Me.txtColSize.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label2.Location = New System.Drawing.Point(8, 53)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 15)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "&Columns:"
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label5.Location = New System.Drawing.Point(113, 158)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(268, 36)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Enter a DDI number to automatically switch to this page"
        '
        'txtDDI
        '
        Me.txtDDI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtDDI.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtDDI.Location = New System.Drawing.Point(117, 128)
        Me.txtDDI.Name = "txtDDI"
        Me.txtDDI.Size = New System.Drawing.Size(264, 23)
        Me.txtDDI.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label1.Location = New System.Drawing.Point(8, 132)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 15)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "&DDI number:"
        '
        'txtTitle
        '
        Me.txtTitle.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtTitle.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtTitle.Location = New System.Drawing.Point(117, 16)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(264, 23)
        Me.txtTitle.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = true
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label3.Location = New System.Drawing.Point(8, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(33, 15)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "&Title:"
        '
        'pnlAvailabilityAction
        '
        Me.pnlAvailabilityAction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.pnlAvailabilityAction.Controls.Add(Me.AALabel2)
        Me.pnlAvailabilityAction.Controls.Add(Me.AACombo)
        Me.pnlAvailabilityAction.Controls.Add(Me.cmbAvailAction)
        Me.pnlAvailabilityAction.Controls.Add(Me.AATextbox)
        Me.pnlAvailabilityAction.Controls.Add(Me.AALabel)
        Me.pnlAvailabilityAction.Controls.Add(Me.Label24)
        Me.pnlAvailabilityAction.Controls.Add(Me.AAExplain)
        Me.pnlAvailabilityAction.Controls.Add(Me.AATextbox2)
        Me.pnlAvailabilityAction.Controls.Add(Me.cmbDevice)
        Me.pnlAvailabilityAction.Location = New System.Drawing.Point(0, 0)
        Me.pnlAvailabilityAction.Name = "pnlAvailabilityAction"
        Me.pnlAvailabilityAction.Size = New System.Drawing.Size(400, 181)
        Me.pnlAvailabilityAction.TabIndex = 73
        Me.pnlAvailabilityAction.Visible = false
        '
        'AALabel2
        '
        Me.AALabel2.AutoSize = true
        Me.AALabel2.BackColor = System.Drawing.Color.Transparent
        Me.AALabel2.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.AALabel2.Location = New System.Drawing.Point(8, 86)
        Me.AALabel2.Name = "AALabel2"
        Me.AALabel2.Size = New System.Drawing.Size(0, 15)
        Me.AALabel2.TabIndex = 75
        '
        'AACombo
        '
        Me.AACombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AACombo.FormattingEnabled = true
        Me.AACombo.Location = New System.Drawing.Point(117, 83)
        Me.AACombo.Name = "AACombo"
        Me.AACombo.Size = New System.Drawing.Size(124, 23)
        Me.AACombo.TabIndex = 74
        '
        'cmbAvailAction
        '
        Me.cmbAvailAction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAvailAction.FormattingEnabled = true
        Me.cmbAvailAction.Location = New System.Drawing.Point(117, 16)
        Me.cmbAvailAction.Name = "cmbAvailAction"
        Me.cmbAvailAction.Size = New System.Drawing.Size(264, 23)
        Me.cmbAvailAction.TabIndex = 1
        '
        'AATextbox
        '
        Me.AATextbox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.AATextbox.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.AATextbox.Location = New System.Drawing.Point(117, 83)
        Me.AATextbox.Name = "AATextbox"
        Me.AATextbox.Size = New System.Drawing.Size(264, 23)
        Me.AATextbox.TabIndex = 3
        '
        'AALabel
        '
        Me.AALabel.AutoSize = true
        Me.AALabel.BackColor = System.Drawing.Color.Transparent
        Me.AALabel.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.AALabel.Location = New System.Drawing.Point(8, 53)
        Me.AALabel.Name = "AALabel"
        Me.AALabel.Size = New System.Drawing.Size(0, 15)
        Me.AALabel.TabIndex = 2
        '
        'Label24
        '
        Me.Label24.AutoSize = true
        Me.Label24.BackColor = System.Drawing.Color.Transparent
        Me.Label24.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label24.Location = New System.Drawing.Point(8, 20)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(45, 15)
        Me.Label24.TabIndex = 0
        Me.Label24.Text = "&Action:"
        '
        'AAExplain
        '
        Me.AAExplain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.AAExplain.BackColor = System.Drawing.Color.Transparent
        Me.AAExplain.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.AAExplain.Location = New System.Drawing.Point(114, 134)
        Me.AAExplain.Name = "AAExplain"
        Me.AAExplain.Size = New System.Drawing.Size(267, 46)
        Me.AAExplain.TabIndex = 72
        Me.AAExplain.Text = "Enter the number of columns to display (or leave blank for automatic sizing)"
        Me.AAExplain.UseMnemonic = false
        '
        'AATextbox2
        '
        Me.AATextbox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.AATextbox2.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.AATextbox2.Location = New System.Drawing.Point(117, 83)
        Me.AATextbox2.Multiline = true
        Me.AATextbox2.Name = "AATextbox2"
        Me.AATextbox2.Size = New System.Drawing.Size(264, 45)
        Me.AATextbox2.TabIndex = 73
        '
        'cmbDevice
        '
        Me.cmbDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDevice.FormattingEnabled = true
        Me.cmbDevice.Location = New System.Drawing.Point(117, 50)
        Me.cmbDevice.Name = "cmbDevice"
        Me.cmbDevice.Size = New System.Drawing.Size(264, 23)
        Me.cmbDevice.TabIndex = 76
        '
        'pnlRssPage
        '
        Me.pnlRssPage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.pnlRssPage.Controls.Add(Me.Label6)
        Me.pnlRssPage.Controls.Add(Me.txtRssUrl)
        Me.pnlRssPage.Controls.Add(Me.Label7)
        Me.pnlRssPage.Controls.Add(Me.txtRssTitle)
        Me.pnlRssPage.Controls.Add(Me.Label10)
        Me.pnlRssPage.Location = New System.Drawing.Point(0, 0)
        Me.pnlRssPage.Name = "pnlRssPage"
        Me.pnlRssPage.Size = New System.Drawing.Size(400, 128)
        Me.pnlRssPage.TabIndex = 3
        Me.pnlRssPage.Visible = false
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label6.Location = New System.Drawing.Point(113, 81)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(273, 42)
        Me.Label6.TabIndex = 72
        Me.Label6.Text = "Enter the URL of the RSS feed to show."
        Me.Label6.UseMnemonic = false
        '
        'txtRssUrl
        '
        Me.txtRssUrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtRssUrl.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtRssUrl.Location = New System.Drawing.Point(117, 50)
        Me.txtRssUrl.Name = "txtRssUrl"
        Me.txtRssUrl.Size = New System.Drawing.Size(264, 23)
        Me.txtRssUrl.TabIndex = 3
        '
        'Label7
        '
        Me.Label7.AutoSize = true
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label7.Location = New System.Drawing.Point(8, 53)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(31, 15)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "&URL:"
        '
        'txtRssTitle
        '
        Me.txtRssTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtRssTitle.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtRssTitle.Location = New System.Drawing.Point(117, 16)
        Me.txtRssTitle.Name = "txtRssTitle"
        Me.txtRssTitle.Size = New System.Drawing.Size(264, 23)
        Me.txtRssTitle.TabIndex = 1
        '
        'Label10
        '
        Me.Label10.AutoSize = true
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label10.Location = New System.Drawing.Point(8, 20)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(33, 15)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "&Title:"
        '
        'pnlExtensionPage
        '
        Me.pnlExtensionPage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.pnlExtensionPage.Controls.Add(Me.cmbEAvailability)
        Me.pnlExtensionPage.Controls.Add(Me.txtENotes)
        Me.pnlExtensionPage.Controls.Add(Me.Label17)
        Me.pnlExtensionPage.Controls.Add(Me.Label16)
        Me.pnlExtensionPage.Controls.Add(Me.txtEMessage)
        Me.pnlExtensionPage.Controls.Add(Me.Label15)
        Me.pnlExtensionPage.Controls.Add(Me.txtEDepartment)
        Me.pnlExtensionPage.Controls.Add(Me.Label8)
        Me.pnlExtensionPage.Controls.Add(Me.txtEName)
        Me.pnlExtensionPage.Controls.Add(Me.Label9)
        Me.pnlExtensionPage.Controls.Add(Me.txtEDDI)
        Me.pnlExtensionPage.Controls.Add(Me.Label12)
        Me.pnlExtensionPage.Controls.Add(Me.txtEShortname)
        Me.pnlExtensionPage.Controls.Add(Me.Label13)
        Me.pnlExtensionPage.Location = New System.Drawing.Point(0, 0)
        Me.pnlExtensionPage.Name = "pnlExtensionPage"
        Me.pnlExtensionPage.Size = New System.Drawing.Size(400, 258)
        Me.pnlExtensionPage.TabIndex = 73
        Me.pnlExtensionPage.Visible = false
        '
        'cmbEAvailability
        '
        Me.cmbEAvailability.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEAvailability.FormattingEnabled = true
        Me.cmbEAvailability.Location = New System.Drawing.Point(117, 131)
        Me.cmbEAvailability.Name = "cmbEAvailability"
        Me.cmbEAvailability.Size = New System.Drawing.Size(269, 23)
        Me.cmbEAvailability.TabIndex = 8
        '
        'txtENotes
        '
        Me.txtENotes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtENotes.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtENotes.Location = New System.Drawing.Point(117, 185)
        Me.txtENotes.Multiline = true
        Me.txtENotes.Name = "txtENotes"
        Me.txtENotes.Size = New System.Drawing.Size(269, 60)
        Me.txtENotes.TabIndex = 12
        '
        'Label17
        '
        Me.Label17.AutoSize = true
        Me.Label17.BackColor = System.Drawing.Color.Transparent
        Me.Label17.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label17.Location = New System.Drawing.Point(8, 189)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(41, 15)
        Me.Label17.TabIndex = 11
        Me.Label17.Text = "N&otes:"
        '
        'Label16
        '
        Me.Label16.AutoSize = true
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label16.Location = New System.Drawing.Point(8, 162)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(77, 15)
        Me.Label16.TabIndex = 9
        Me.Label16.Text = "&Absence text:"
        '
        'txtEMessage
        '
        Me.txtEMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtEMessage.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtEMessage.Location = New System.Drawing.Point(117, 158)
        Me.txtEMessage.Name = "txtEMessage"
        Me.txtEMessage.Size = New System.Drawing.Size(269, 23)
        Me.txtEMessage.TabIndex = 10
        '
        'Label15
        '
        Me.Label15.AutoSize = true
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label15.Location = New System.Drawing.Point(8, 135)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(68, 15)
        Me.Label15.TabIndex = 7
        Me.Label15.Text = "&Availability:"
        '
        'txtEDepartment
        '
        Me.txtEDepartment.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtEDepartment.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtEDepartment.Location = New System.Drawing.Point(117, 75)
        Me.txtEDepartment.Name = "txtEDepartment"
        Me.txtEDepartment.Size = New System.Drawing.Size(269, 23)
        Me.txtEDepartment.TabIndex = 4
        '
        'Label8
        '
        Me.Label8.AutoSize = true
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label8.Location = New System.Drawing.Point(8, 78)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(73, 15)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "&Department:"
        '
        'txtEName
        '
        Me.txtEName.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtEName.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtEName.Location = New System.Drawing.Point(117, 46)
        Me.txtEName.Name = "txtEName"
        Me.txtEName.Size = New System.Drawing.Size(269, 23)
        Me.txtEName.TabIndex = 3
        '
        'Label9
        '
        Me.Label9.AutoSize = true
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label9.Location = New System.Drawing.Point(8, 49)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(42, 15)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "&Name:"
        '
        'txtEDDI
        '
        Me.txtEDDI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtEDDI.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtEDDI.Location = New System.Drawing.Point(117, 103)
        Me.txtEDDI.Name = "txtEDDI"
        Me.txtEDDI.Size = New System.Drawing.Size(269, 23)
        Me.txtEDDI.TabIndex = 6
        '
        'Label12
        '
        Me.Label12.AutoSize = true
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label12.Location = New System.Drawing.Point(8, 107)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(74, 15)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "&DDI number:"
        '
        'txtEShortname
        '
        Me.txtEShortname.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtEShortname.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtEShortname.Location = New System.Drawing.Point(117, 16)
        Me.txtEShortname.Name = "txtEShortname"
        Me.txtEShortname.ReadOnly = true
        Me.txtEShortname.Size = New System.Drawing.Size(123, 23)
        Me.txtEShortname.TabIndex = 1
        '
        'Label13
        '
        Me.Label13.AutoSize = true
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label13.Location = New System.Drawing.Point(8, 20)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(54, 15)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "N&umber:"
        '
        'pnlDialingRule
        '
        Me.pnlDialingRule.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.pnlDialingRule.Controls.Add(Me.btnDial)
        Me.pnlDialingRule.Controls.Add(Me.Label11)
        Me.pnlDialingRule.Controls.Add(Me.Label14)
        Me.pnlDialingRule.Controls.Add(Me.grdDialing)
        Me.pnlDialingRule.Controls.Add(Me.chkManual)
        Me.pnlDialingRule.Controls.Add(Me.chkAuto)
        Me.pnlDialingRule.Controls.Add(Me.txtTest)
        Me.pnlDialingRule.Location = New System.Drawing.Point(0, 0)
        Me.pnlDialingRule.Name = "pnlDialingRule"
        Me.pnlDialingRule.Size = New System.Drawing.Size(400, 284)
        Me.pnlDialingRule.TabIndex = 73
        Me.pnlDialingRule.Visible = false
        '
        'btnDial
        '
        Me.btnDial.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnDial.Enabled = false
        Me.btnDial.Image = Global.UCClientUI.My.Resources.Resources.Hide16
        Me.btnDial.Location = New System.Drawing.Point(364, 252)
        Me.btnDial.Name = "btnDial"
        Me.btnDial.Size = New System.Drawing.Size(21, 21)
        Me.btnDial.TabIndex = 70
        Me.btnDial.UseVisualStyleBackColor = true
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label11.Location = New System.Drawing.Point(11, 10)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(370, 54)
        Me.Label11.TabIndex = 69
        Me.Label11.Text = "Use the grid below to enter 'Regular Expressions' to either detect or exclude tel"& _ 
    "ephone numbers from being recognized."
        Me.Label11.UseMnemonic = false
        '
        'Label14
        '
        Me.Label14.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.Label14.AutoSize = true
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label14.Location = New System.Drawing.Point(11, 254)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(31, 15)
        Me.Label14.TabIndex = 67
        Me.Label14.Text = "&Test:"
        '
        'grdDialing
        '
        Me.grdDialing.AllowUserToResizeRows = false
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(242,Byte),Integer), CType(CType(250,Byte),Integer), CType(CType(255,Byte),Integer))
        Me.grdDialing.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.grdDialing.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.grdDialing.BackgroundColor = System.Drawing.Color.White
        Me.grdDialing.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdDialing.ColumnHeadersHeight = 25
        Me.grdDialing.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.grdDialing.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column2, Me.Column8, Me.Column1})
        Me.grdDialing.Location = New System.Drawing.Point(14, 116)
        Me.grdDialing.MultiSelect = false
        Me.grdDialing.Name = "grdDialing"
        Me.grdDialing.RowHeadersWidth = 24
        Me.grdDialing.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdDialing.Size = New System.Drawing.Size(372, 128)
        Me.grdDialing.TabIndex = 56
        '
        'Column2
        '
        Me.Column2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column2.HeaderText = "Name"
        Me.Column2.Name = "Column2"
        '
        'Column8
        '
        Me.Column8.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column8.HeaderText = "Expression"
        Me.Column8.Name = "Column8"
        '
        'Column1
        '
        Me.Column1.FalseValue = "0"
        Me.Column1.HeaderText = "Exclude"
        Me.Column1.Name = "Column1"
        Me.Column1.TrueValue = "1"
        '
        'chkManual
        '
        Me.chkManual.AutoSize = true
        Me.chkManual.Location = New System.Drawing.Point(14, 90)
        Me.chkManual.Name = "chkManual"
        Me.chkManual.Size = New System.Drawing.Size(129, 19)
        Me.chkManual.TabIndex = 1
        Me.chkManual.Text = "Use only these rules"
        Me.chkManual.UseVisualStyleBackColor = true
        '
        'chkAuto
        '
        Me.chkAuto.AutoSize = true
        Me.chkAuto.Checked = true
        Me.chkAuto.Location = New System.Drawing.Point(14, 68)
        Me.chkAuto.Name = "chkAuto"
        Me.chkAuto.Size = New System.Drawing.Size(229, 19)
        Me.chkAuto.TabIndex = 0
        Me.chkAuto.TabStop = true
        Me.chkAuto.Text = "Use &automatic settings plus these rules"
        Me.chkAuto.UseVisualStyleBackColor = true
        '
        'txtTest
        '
        Me.txtTest.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtTest.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtTest.Location = New System.Drawing.Point(79, 251)
        Me.txtTest.Name = "txtTest"
        Me.txtTest.Size = New System.Drawing.Size(307, 23)
        Me.txtTest.TabIndex = 68
        '
        'pnlAvailabilityEnter
        '
        Me.pnlAvailabilityEnter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.pnlAvailabilityEnter.Controls.Add(Me.btnAvailDown)
        Me.pnlAvailabilityEnter.Controls.Add(Me.btnAvailUp)
        Me.pnlAvailabilityEnter.Controls.Add(Me.Label18)
        Me.pnlAvailabilityEnter.Controls.Add(Me.grdAvailability)
        Me.pnlAvailabilityEnter.Controls.Add(Me.btnAvailEdit)
        Me.pnlAvailabilityEnter.Controls.Add(Me.btnAvailRemove)
        Me.pnlAvailabilityEnter.Controls.Add(Me.btnAvailAdd)
        Me.pnlAvailabilityEnter.Controls.Add(Me.txtAState)
        Me.pnlAvailabilityEnter.Controls.Add(Me.Label20)
        Me.pnlAvailabilityEnter.Location = New System.Drawing.Point(0, 0)
        Me.pnlAvailabilityEnter.Name = "pnlAvailabilityEnter"
        Me.pnlAvailabilityEnter.Size = New System.Drawing.Size(400, 244)
        Me.pnlAvailabilityEnter.TabIndex = 74
        Me.pnlAvailabilityEnter.Visible = false
        '
        'btnAvailDown
        '
        Me.btnAvailDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnAvailDown.Enabled = false
        Me.btnAvailDown.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.btnAvailDown.Image = Global.UCClientUI.My.Resources.Resources.arrow_down_blue
        Me.btnAvailDown.Location = New System.Drawing.Point(362, 207)
        Me.btnAvailDown.Name = "btnAvailDown"
        Me.btnAvailDown.Size = New System.Drawing.Size(24, 24)
        Me.btnAvailDown.TabIndex = 5
        Me.btnAvailDown.UseVisualStyleBackColor = true
        '
        'btnAvailUp
        '
        Me.btnAvailUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnAvailUp.Enabled = false
        Me.btnAvailUp.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.btnAvailUp.Image = Global.UCClientUI.My.Resources.Resources.arrow_up_blue
        Me.btnAvailUp.Location = New System.Drawing.Point(337, 207)
        Me.btnAvailUp.Name = "btnAvailUp"
        Me.btnAvailUp.Size = New System.Drawing.Size(24, 24)
        Me.btnAvailUp.TabIndex = 4
        Me.btnAvailUp.UseVisualStyleBackColor = true
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.Color.Transparent
        Me.Label18.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label18.Location = New System.Drawing.Point(8, 50)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(378, 30)
        Me.Label18.TabIndex = 57
        Me.Label18.Text = "Select the actions to occur when the availability state changes."
        '
        'grdAvailability
        '
        Me.grdAvailability.AllowUserToAddRows = false
        Me.grdAvailability.AllowUserToDeleteRows = false
        Me.grdAvailability.AllowUserToResizeRows = false
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(242,Byte),Integer), CType(CType(250,Byte),Integer), CType(CType(255,Byte),Integer))
        Me.grdAvailability.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle2
        Me.grdAvailability.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.grdAvailability.BackgroundColor = System.Drawing.Color.White
        Me.grdAvailability.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdAvailability.ColumnHeadersHeight = 25
        Me.grdAvailability.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.grdAvailability.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn8, Me.DataGridViewTextBoxColumn19, Me.DataGridViewTextBoxColumn21})
        Me.grdAvailability.Location = New System.Drawing.Point(11, 81)
        Me.grdAvailability.MultiSelect = false
        Me.grdAvailability.Name = "grdAvailability"
        Me.grdAvailability.ReadOnly = true
        Me.grdAvailability.RowHeadersVisible = false
        Me.grdAvailability.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdAvailability.Size = New System.Drawing.Size(375, 115)
        Me.grdAvailability.TabIndex = 0
        '
        'DataGridViewImageColumn8
        '
        Me.DataGridViewImageColumn8.HeaderText = ""
        Me.DataGridViewImageColumn8.Name = "DataGridViewImageColumn8"
        Me.DataGridViewImageColumn8.ReadOnly = true
        Me.DataGridViewImageColumn8.Width = 24
        '
        'DataGridViewTextBoxColumn19
        '
        Me.DataGridViewTextBoxColumn19.HeaderText = "Action"
        Me.DataGridViewTextBoxColumn19.Name = "DataGridViewTextBoxColumn19"
        Me.DataGridViewTextBoxColumn19.ReadOnly = true
        Me.DataGridViewTextBoxColumn19.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn19.Width = 120
        '
        'DataGridViewTextBoxColumn21
        '
        Me.DataGridViewTextBoxColumn21.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn21.HeaderText = "Details"
        Me.DataGridViewTextBoxColumn21.Name = "DataGridViewTextBoxColumn21"
        Me.DataGridViewTextBoxColumn21.ReadOnly = true
        Me.DataGridViewTextBoxColumn21.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'btnAvailEdit
        '
        Me.btnAvailEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnAvailEdit.Enabled = false
        Me.btnAvailEdit.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.btnAvailEdit.Image = Global.UCClientUI.My.Resources.Resources.Edit16
        Me.btnAvailEdit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAvailEdit.Location = New System.Drawing.Point(117, 207)
        Me.btnAvailEdit.Name = "btnAvailEdit"
        Me.btnAvailEdit.Size = New System.Drawing.Size(106, 24)
        Me.btnAvailEdit.TabIndex = 2
        Me.btnAvailEdit.Text = "&Edit"
        Me.btnAvailEdit.UseVisualStyleBackColor = true
        '
        'btnAvailRemove
        '
        Me.btnAvailRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnAvailRemove.Enabled = false
        Me.btnAvailRemove.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.btnAvailRemove.Image = Global.UCClientUI.My.Resources.Resources.Delete16
        Me.btnAvailRemove.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAvailRemove.Location = New System.Drawing.Point(224, 207)
        Me.btnAvailRemove.Name = "btnAvailRemove"
        Me.btnAvailRemove.Size = New System.Drawing.Size(106, 24)
        Me.btnAvailRemove.TabIndex = 3
        Me.btnAvailRemove.Text = "&Remove"
        Me.btnAvailRemove.UseVisualStyleBackColor = true
        '
        'btnAvailAdd
        '
        Me.btnAvailAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnAvailAdd.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.btnAvailAdd.Image = Global.UCClientUI.My.Resources.Resources.Add16
        Me.btnAvailAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAvailAdd.Location = New System.Drawing.Point(10, 207)
        Me.btnAvailAdd.Name = "btnAvailAdd"
        Me.btnAvailAdd.Size = New System.Drawing.Size(106, 24)
        Me.btnAvailAdd.TabIndex = 1
        Me.btnAvailAdd.Text = "&Add"
        Me.btnAvailAdd.UseVisualStyleBackColor = true
        '
        'txtAState
        '
        Me.txtAState.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtAState.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtAState.Location = New System.Drawing.Point(117, 16)
        Me.txtAState.Name = "txtAState"
        Me.txtAState.ReadOnly = true
        Me.txtAState.Size = New System.Drawing.Size(269, 23)
        Me.txtAState.TabIndex = 101
        '
        'Label20
        '
        Me.Label20.AutoSize = true
        Me.Label20.BackColor = System.Drawing.Color.Transparent
        Me.Label20.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label20.Location = New System.Drawing.Point(8, 20)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(68, 15)
        Me.Label20.TabIndex = 100
        Me.Label20.Text = "&Availability:"
        '
        'pnlUserPage
        '
        Me.pnlUserPage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.pnlUserPage.Controls.Add(Me.cmbUCurrentTel)
        Me.pnlUserPage.Controls.Add(Me.Label31)
        Me.pnlUserPage.Controls.Add(Me.txtUEmail)
        Me.pnlUserPage.Controls.Add(Me.Label30)
        Me.pnlUserPage.Controls.Add(Me.txtUMobile)
        Me.pnlUserPage.Controls.Add(Me.Label29)
        Me.pnlUserPage.Controls.Add(Me.txtUDeskphone2)
        Me.pnlUserPage.Controls.Add(Me.Label28)
        Me.pnlUserPage.Controls.Add(Me.cmbUAvailability)
        Me.pnlUserPage.Controls.Add(Me.txtUNotes)
        Me.pnlUserPage.Controls.Add(Me.Label19)
        Me.pnlUserPage.Controls.Add(Me.Label21)
        Me.pnlUserPage.Controls.Add(Me.txtUMessage)
        Me.pnlUserPage.Controls.Add(Me.Label22)
        Me.pnlUserPage.Controls.Add(Me.txtUDepartment)
        Me.pnlUserPage.Controls.Add(Me.Label23)
        Me.pnlUserPage.Controls.Add(Me.txtUName)
        Me.pnlUserPage.Controls.Add(Me.Label25)
        Me.pnlUserPage.Controls.Add(Me.txtUDeskphone)
        Me.pnlUserPage.Controls.Add(Me.Label26)
        Me.pnlUserPage.Controls.Add(Me.txtUShortName)
        Me.pnlUserPage.Controls.Add(Me.Label27)
        Me.pnlUserPage.Location = New System.Drawing.Point(0, 0)
        Me.pnlUserPage.Name = "pnlUserPage"
        Me.pnlUserPage.Size = New System.Drawing.Size(400, 357)
        Me.pnlUserPage.TabIndex = 75
        Me.pnlUserPage.Visible = false
        '
        'cmbUCurrentTel
        '
        Me.cmbUCurrentTel.FormattingEnabled = true
        Me.cmbUCurrentTel.Location = New System.Drawing.Point(117, 100)
        Me.cmbUCurrentTel.Name = "cmbUCurrentTel"
        Me.cmbUCurrentTel.Size = New System.Drawing.Size(269, 23)
        Me.cmbUCurrentTel.TabIndex = 7
        '
        'Label31
        '
        Me.Label31.AutoSize = true
        Me.Label31.BackColor = System.Drawing.Color.Transparent
        Me.Label31.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label31.Location = New System.Drawing.Point(8, 104)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(66, 15)
        Me.Label31.TabIndex = 6
        Me.Label31.Text = "&Current tel:"
        '
        'txtUEmail
        '
        Me.txtUEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtUEmail.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtUEmail.Location = New System.Drawing.Point(117, 209)
        Me.txtUEmail.Name = "txtUEmail"
        Me.txtUEmail.Size = New System.Drawing.Size(269, 23)
        Me.txtUEmail.TabIndex = 15
        '
        'Label30
        '
        Me.Label30.AutoSize = true
        Me.Label30.BackColor = System.Drawing.Color.Transparent
        Me.Label30.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label30.Location = New System.Drawing.Point(8, 213)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(82, 15)
        Me.Label30.TabIndex = 14
        Me.Label30.Text = "&Email address:"
        '
        'txtUMobile
        '
        Me.txtUMobile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtUMobile.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtUMobile.Location = New System.Drawing.Point(117, 182)
        Me.txtUMobile.Name = "txtUMobile"
        Me.txtUMobile.Size = New System.Drawing.Size(269, 23)
        Me.txtUMobile.TabIndex = 13
        '
        'Label29
        '
        Me.Label29.AutoSize = true
        Me.Label29.BackColor = System.Drawing.Color.Transparent
        Me.Label29.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label29.Location = New System.Drawing.Point(8, 186)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(100, 15)
        Me.Label29.TabIndex = 12
        Me.Label29.Text = "&Mobile extension:"
        '
        'txtUDeskphone2
        '
        Me.txtUDeskphone2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtUDeskphone2.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtUDeskphone2.Location = New System.Drawing.Point(117, 155)
        Me.txtUDeskphone2.Name = "txtUDeskphone2"
        Me.txtUDeskphone2.Size = New System.Drawing.Size(269, 23)
        Me.txtUDeskphone2.TabIndex = 11
        '
        'Label28
        '
        Me.Label28.AutoSize = true
        Me.Label28.BackColor = System.Drawing.Color.Transparent
        Me.Label28.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label28.Location = New System.Drawing.Point(8, 159)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(78, 15)
        Me.Label28.TabIndex = 10
        Me.Label28.Text = "Deskphone &2:"
        '
        'cmbUAvailability
        '
        Me.cmbUAvailability.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUAvailability.FormattingEnabled = true
        Me.cmbUAvailability.Location = New System.Drawing.Point(117, 236)
        Me.cmbUAvailability.Name = "cmbUAvailability"
        Me.cmbUAvailability.Size = New System.Drawing.Size(269, 23)
        Me.cmbUAvailability.TabIndex = 17
        '
        'txtUNotes
        '
        Me.txtUNotes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtUNotes.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtUNotes.Location = New System.Drawing.Point(117, 290)
        Me.txtUNotes.Multiline = true
        Me.txtUNotes.Name = "txtUNotes"
        Me.txtUNotes.Size = New System.Drawing.Size(269, 60)
        Me.txtUNotes.TabIndex = 21
        '
        'Label19
        '
        Me.Label19.AutoSize = true
        Me.Label19.BackColor = System.Drawing.Color.Transparent
        Me.Label19.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label19.Location = New System.Drawing.Point(8, 293)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(41, 15)
        Me.Label19.TabIndex = 20
        Me.Label19.Text = "N&otes:"
        '
        'Label21
        '
        Me.Label21.AutoSize = true
        Me.Label21.BackColor = System.Drawing.Color.Transparent
        Me.Label21.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label21.Location = New System.Drawing.Point(8, 267)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(77, 15)
        Me.Label21.TabIndex = 18
        Me.Label21.Text = "&Absence text:"
        '
        'txtUMessage
        '
        Me.txtUMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtUMessage.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtUMessage.Location = New System.Drawing.Point(117, 263)
        Me.txtUMessage.Name = "txtUMessage"
        Me.txtUMessage.Size = New System.Drawing.Size(269, 23)
        Me.txtUMessage.TabIndex = 19
        '
        'Label22
        '
        Me.Label22.AutoSize = true
        Me.Label22.BackColor = System.Drawing.Color.Transparent
        Me.Label22.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label22.Location = New System.Drawing.Point(8, 240)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(68, 15)
        Me.Label22.TabIndex = 16
        Me.Label22.Text = "A&vailability:"
        '
        'txtUDepartment
        '
        Me.txtUDepartment.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtUDepartment.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtUDepartment.Location = New System.Drawing.Point(117, 73)
        Me.txtUDepartment.Name = "txtUDepartment"
        Me.txtUDepartment.Size = New System.Drawing.Size(269, 23)
        Me.txtUDepartment.TabIndex = 5
        '
        'Label23
        '
        Me.Label23.AutoSize = true
        Me.Label23.BackColor = System.Drawing.Color.Transparent
        Me.Label23.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label23.Location = New System.Drawing.Point(8, 76)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(73, 15)
        Me.Label23.TabIndex = 4
        Me.Label23.Text = "&Department:"
        '
        'txtUName
        '
        Me.txtUName.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtUName.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtUName.Location = New System.Drawing.Point(117, 45)
        Me.txtUName.Name = "txtUName"
        Me.txtUName.Size = New System.Drawing.Size(269, 23)
        Me.txtUName.TabIndex = 3
        '
        'Label25
        '
        Me.Label25.AutoSize = true
        Me.Label25.BackColor = System.Drawing.Color.Transparent
        Me.Label25.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label25.Location = New System.Drawing.Point(8, 48)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(42, 15)
        Me.Label25.TabIndex = 2
        Me.Label25.Text = "&Name:"
        '
        'txtUDeskphone
        '
        Me.txtUDeskphone.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtUDeskphone.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtUDeskphone.Location = New System.Drawing.Point(117, 127)
        Me.txtUDeskphone.Name = "txtUDeskphone"
        Me.txtUDeskphone.Size = New System.Drawing.Size(269, 23)
        Me.txtUDeskphone.TabIndex = 9
        '
        'Label26
        '
        Me.Label26.AutoSize = true
        Me.Label26.BackColor = System.Drawing.Color.Transparent
        Me.Label26.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label26.Location = New System.Drawing.Point(8, 131)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(69, 15)
        Me.Label26.TabIndex = 8
        Me.Label26.Text = "&Deskphone:"
        '
        'txtUShortName
        '
        Me.txtUShortName.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtUShortName.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.txtUShortName.Location = New System.Drawing.Point(117, 16)
        Me.txtUShortName.Name = "txtUShortName"
        Me.txtUShortName.ReadOnly = true
        Me.txtUShortName.Size = New System.Drawing.Size(123, 23)
        Me.txtUShortName.TabIndex = 1
        '
        'Label27
        '
        Me.Label27.AutoSize = true
        Me.Label27.BackColor = System.Drawing.Color.Transparent
        Me.Label27.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label27.Location = New System.Drawing.Point(8, 20)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(71, 15)
        Me.Label27.TabIndex = 0
        Me.Label27.Text = "&Short name:"
        '
        'pnlDialingHelpers
        '
        Me.pnlDialingHelpers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.pnlDialingHelpers.Controls.Add(Me.TableLayoutPanel2)
        Me.pnlDialingHelpers.Location = New System.Drawing.Point(0, 0)
        Me.pnlDialingHelpers.Name = "pnlDialingHelpers"
        Me.pnlDialingHelpers.Size = New System.Drawing.Size(400, 308)
        Me.pnlDialingHelpers.TabIndex = 73
        Me.pnlDialingHelpers.Visible = false
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 22!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120!))
        Me.TableLayoutPanel2.Controls.Add(Me.Label50, 0, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.Label48, 0, 7)
        Me.TableLayoutPanel2.Controls.Add(Me.lPicLync, 0, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.Label44, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label40, 0, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.Label38, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label36, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label33, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Pic1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnLync, 2, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.btnCallTo, 2, 7)
        Me.TableLayoutPanel2.Controls.Add(Me.btnTapiRequest, 2, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.btnTapiDriver, 2, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.btnOpera, 2, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.btnFirefox, 2, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.btnChrome, 2, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.btnIE, 2, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lLync, 1, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.Label47, 1, 7)
        Me.TableLayoutPanel2.Controls.Add(Me.Label45, 1, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.Label43, 1, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.Label39, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label37, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Label35, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label32, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label34, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnIENative, 2, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(11, 15)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 10
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(379, 293)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'Label50
        '
        Me.Label50.BackColor = System.Drawing.Color.Transparent
        Me.Label50.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label50.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label50.Image = Global.UCClientUI.My.Resources.Resources.TapiHandler
        Me.Label50.Location = New System.Drawing.Point(3, 180)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(16, 30)
        Me.Label50.TabIndex = 39
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label48
        '
        Me.Label48.BackColor = System.Drawing.Color.Transparent
        Me.Label48.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label48.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label48.Image = Global.UCClientUI.My.Resources.Resources.CallToHandler
        Me.Label48.Location = New System.Drawing.Point(3, 210)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(16, 30)
        Me.Label48.TabIndex = 38
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lPicLync
        '
        Me.lPicLync.BackColor = System.Drawing.Color.Transparent
        Me.lPicLync.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lPicLync.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.lPicLync.Image = Global.UCClientUI.My.Resources.Resources.SkypeForBusiness
        Me.lPicLync.Location = New System.Drawing.Point(3, 240)
        Me.lPicLync.Name = "lPicLync"
        Me.lPicLync.Size = New System.Drawing.Size(16, 30)
        Me.lPicLync.TabIndex = 37
        Me.lPicLync.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label44
        '
        Me.Label44.BackColor = System.Drawing.Color.Transparent
        Me.Label44.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label44.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label44.Image = Global.UCClientUI.My.Resources.Resources.BrowserOpera
        Me.Label44.Location = New System.Drawing.Point(3, 120)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(16, 30)
        Me.Label44.TabIndex = 36
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label40
        '
        Me.Label40.BackColor = System.Drawing.Color.Transparent
        Me.Label40.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label40.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label40.Image = Global.UCClientUI.My.Resources.Resources.TapiDriver
        Me.Label40.Location = New System.Drawing.Point(3, 150)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(16, 30)
        Me.Label40.TabIndex = 34
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label38
        '
        Me.Label38.BackColor = System.Drawing.Color.Transparent
        Me.Label38.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label38.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label38.Image = Global.UCClientUI.My.Resources.Resources.BrowserIE
        Me.Label38.Location = New System.Drawing.Point(3, 30)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(16, 30)
        Me.Label38.TabIndex = 33
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label36
        '
        Me.Label36.BackColor = System.Drawing.Color.Transparent
        Me.Label36.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label36.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label36.Image = Global.UCClientUI.My.Resources.Resources.BrowserChrome
        Me.Label36.Location = New System.Drawing.Point(3, 60)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(16, 30)
        Me.Label36.TabIndex = 32
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label33
        '
        Me.Label33.BackColor = System.Drawing.Color.Transparent
        Me.Label33.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label33.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label33.Image = Global.UCClientUI.My.Resources.Resources.BrowserFirefox
        Me.Label33.Location = New System.Drawing.Point(3, 90)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(16, 30)
        Me.Label33.TabIndex = 31
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Pic1
        '
        Me.Pic1.BackColor = System.Drawing.Color.Transparent
        Me.Pic1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pic1.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Pic1.Image = Global.UCClientUI.My.Resources.Resources.IE16
        Me.Pic1.Location = New System.Drawing.Point(3, 0)
        Me.Pic1.Name = "Pic1"
        Me.Pic1.Size = New System.Drawing.Size(16, 30)
        Me.Pic1.TabIndex = 30
        Me.Pic1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnLync
        '
        Me.btnLync.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnLync.Location = New System.Drawing.Point(262, 243)
        Me.btnLync.Name = "btnLync"
        Me.btnLync.Size = New System.Drawing.Size(114, 24)
        Me.btnLync.TabIndex = 29
        Me.btnLync.Text = "Install"
        Me.btnLync.UseVisualStyleBackColor = true
        '
        'btnCallTo
        '
        Me.btnCallTo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnCallTo.Location = New System.Drawing.Point(262, 213)
        Me.btnCallTo.Name = "btnCallTo"
        Me.btnCallTo.Size = New System.Drawing.Size(114, 24)
        Me.btnCallTo.TabIndex = 28
        Me.btnCallTo.Text = "Install"
        Me.btnCallTo.UseVisualStyleBackColor = true
        '
        'btnTapiRequest
        '
        Me.btnTapiRequest.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnTapiRequest.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnTapiRequest.Location = New System.Drawing.Point(262, 183)
        Me.btnTapiRequest.Name = "btnTapiRequest"
        Me.btnTapiRequest.Size = New System.Drawing.Size(114, 24)
        Me.btnTapiRequest.TabIndex = 27
        Me.btnTapiRequest.Text = "Install"
        Me.btnTapiRequest.UseVisualStyleBackColor = true
        '
        'btnTapiDriver
        '
        Me.btnTapiDriver.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnTapiDriver.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnTapiDriver.Location = New System.Drawing.Point(262, 153)
        Me.btnTapiDriver.Name = "btnTapiDriver"
        Me.btnTapiDriver.Size = New System.Drawing.Size(114, 24)
        Me.btnTapiDriver.TabIndex = 26
        Me.btnTapiDriver.Text = "Install"
        Me.btnTapiDriver.UseVisualStyleBackColor = true
        '
        'btnOpera
        '
        Me.btnOpera.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnOpera.Location = New System.Drawing.Point(262, 123)
        Me.btnOpera.Name = "btnOpera"
        Me.btnOpera.Size = New System.Drawing.Size(114, 24)
        Me.btnOpera.TabIndex = 24
        Me.btnOpera.Text = "Download"
        Me.btnOpera.UseVisualStyleBackColor = true
        '
        'btnFirefox
        '
        Me.btnFirefox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnFirefox.Location = New System.Drawing.Point(262, 93)
        Me.btnFirefox.Name = "btnFirefox"
        Me.btnFirefox.Size = New System.Drawing.Size(114, 24)
        Me.btnFirefox.TabIndex = 23
        Me.btnFirefox.Text = "Download"
        Me.btnFirefox.UseVisualStyleBackColor = true
        '
        'btnChrome
        '
        Me.btnChrome.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnChrome.Location = New System.Drawing.Point(262, 63)
        Me.btnChrome.Name = "btnChrome"
        Me.btnChrome.Size = New System.Drawing.Size(114, 24)
        Me.btnChrome.TabIndex = 22
        Me.btnChrome.Text = "Download"
        Me.btnChrome.UseVisualStyleBackColor = true
        '
        'btnIE
        '
        Me.btnIE.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnIE.Location = New System.Drawing.Point(262, 33)
        Me.btnIE.Name = "btnIE"
        Me.btnIE.Size = New System.Drawing.Size(114, 24)
        Me.btnIE.TabIndex = 21
        Me.btnIE.Text = "Enable"
        Me.btnIE.UseVisualStyleBackColor = true
        '
        'lLync
        '
        Me.lLync.BackColor = System.Drawing.Color.Transparent
        Me.lLync.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lLync.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.lLync.Location = New System.Drawing.Point(25, 240)
        Me.lLync.Name = "lLync"
        Me.lLync.Size = New System.Drawing.Size(231, 30)
        Me.lLync.TabIndex = 20
        Me.lLync.Text = "Call from Skype for Business"
        Me.lLync.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label47
        '
        Me.Label47.BackColor = System.Drawing.Color.Transparent
        Me.Label47.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label47.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label47.Location = New System.Drawing.Point(25, 210)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(231, 30)
        Me.Label47.TabIndex = 18
        Me.Label47.Text = "CallTo protocol handler"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label45
        '
        Me.Label45.BackColor = System.Drawing.Color.Transparent
        Me.Label45.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label45.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label45.Location = New System.Drawing.Point(25, 180)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(231, 30)
        Me.Label45.TabIndex = 16
        Me.Label45.Text = "TAPI request handler"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label43
        '
        Me.Label43.BackColor = System.Drawing.Color.Transparent
        Me.Label43.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label43.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label43.Location = New System.Drawing.Point(25, 150)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(231, 30)
        Me.Label43.TabIndex = 14
        Me.Label43.Text = "TAPI driver (dial only)"
        Me.Label43.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label39
        '
        Me.Label39.BackColor = System.Drawing.Color.Transparent
        Me.Label39.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label39.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label39.Location = New System.Drawing.Point(25, 120)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(231, 30)
        Me.Label39.TabIndex = 10
        Me.Label39.Text = "Opera browser (extension)"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label37
        '
        Me.Label37.BackColor = System.Drawing.Color.Transparent
        Me.Label37.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label37.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label37.Location = New System.Drawing.Point(25, 90)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(231, 30)
        Me.Label37.TabIndex = 8
        Me.Label37.Text = "Mozilla Firefox (add-on)"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label35
        '
        Me.Label35.BackColor = System.Drawing.Color.Transparent
        Me.Label35.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label35.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label35.Location = New System.Drawing.Point(25, 60)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(231, 30)
        Me.Label35.TabIndex = 6
        Me.Label35.Text = "Google Chrome (extension)"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label32
        '
        Me.Label32.BackColor = System.Drawing.Color.Transparent
        Me.Label32.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label32.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label32.Location = New System.Drawing.Point(25, 30)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(231, 30)
        Me.Label32.TabIndex = 4
        Me.Label32.Text = "Internet Explorer (add-on)"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label34
        '
        Me.Label34.BackColor = System.Drawing.Color.Transparent
        Me.Label34.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label34.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.Label34.Location = New System.Drawing.Point(25, 0)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(231, 30)
        Me.Label34.TabIndex = 0
        Me.Label34.Text = "Internet Explorer (native)"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnIENative
        '
        Me.btnIENative.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnIENative.Location = New System.Drawing.Point(262, 3)
        Me.btnIENative.Name = "btnIENative"
        Me.btnIENative.Size = New System.Drawing.Size(114, 24)
        Me.btnIENative.TabIndex = 3
        Me.btnIENative.Text = "Enable"
        Me.btnIENative.UseVisualStyleBackColor = true
        '
        'frmEdit
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7!, 15!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(400, 403)
        Me.Controls.Add(Me.pnlExtensionPage)
        Me.Controls.Add(Me.pnlDialingHelpers)
        Me.Controls.Add(Me.pnlAvailabilityEnter)
        Me.Controls.Add(Me.pnlAvailabilityAction)
        Me.Controls.Add(Me.pnlUserPage)
        Me.Controls.Add(Me.pnlRssPage)
        Me.Controls.Add(Me.pnlPVPage)
        Me.Controls.Add(Me.pnlDialingRule)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmEdit"
        Me.ShowIcon = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.TableLayoutPanel1.ResumeLayout(false)
        Me.pnlPVPage.ResumeLayout(false)
        Me.pnlPVPage.PerformLayout
        Me.pnlAvailabilityAction.ResumeLayout(false)
        Me.pnlAvailabilityAction.PerformLayout
        Me.pnlRssPage.ResumeLayout(false)
        Me.pnlRssPage.PerformLayout
        Me.pnlExtensionPage.ResumeLayout(false)
        Me.pnlExtensionPage.PerformLayout
        Me.pnlDialingRule.ResumeLayout(false)
        Me.pnlDialingRule.PerformLayout
        CType(Me.grdDialing,System.ComponentModel.ISupportInitialize).EndInit
        Me.pnlAvailabilityEnter.ResumeLayout(false)
        Me.pnlAvailabilityEnter.PerformLayout
        CType(Me.grdAvailability,System.ComponentModel.ISupportInitialize).EndInit
        Me.pnlUserPage.ResumeLayout(false)
        Me.pnlUserPage.PerformLayout
        Me.pnlDialingHelpers.ResumeLayout(false)
        Me.TableLayoutPanel2.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub

End Class
