Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tapButtons.Controls.Add(Me.tapCancel, 1, 0)
        Me.tapButtons.Enabled = False
        Me.tapButtons.Location = New System.Drawing.Point(304, 524)
        Me.tapButtons.Name = "tapButtons"
        Me.tapButtons.RowCount = 1
        Me.tapButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tapButtons.Size = New System.Drawing.Size(180, 25)
        Me.tapButtons.TabIndex = 98
        '
        'tapSave
        '
        Me.tapSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tapSave.Image = CType(resources.GetObject("tapSave.Image"), System.Drawing.Image)
        Me.tapSave.Location = New System.Drawing.Point(0, 0)
        Me.tapSave.Margin = New System.Windows.Forms.Padding(0)
        Me.tapSave.Name = "tapSave"
        Me.tapSave.Size = New System.Drawing.Size(90, 25)
        Me.tapSave.TabIndex = 109
        Me.tapSave.Text = "&Save"
        Me.tapSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'tapCancel
        '
        Me.tapCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.tapCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tapCancel.Image = CType(resources.GetObject("tapCancel.Image"), System.Drawing.Image)
        Me.tapCancel.Location = New System.Drawing.Point(90, 0)
        Me.tapCancel.Margin = New System.Windows.Forms.Padding(0)
        Me.tapCancel.Name = "tapCancel"
        Me.tapCancel.Size = New System.Drawing.Size(90, 25)
        Me.tapCancel.TabIndex = 110
        Me.tapCancel.Text = "Cancel"
        Me.tapCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'pnlWizard
        '
        Me.pnlWizard.Controls.Add(Me.mainLanguage)
        Me.pnlWizard.Controls.Add(Me.Label118)
        Me.pnlWizard.Controls.Add(Me.wizButtons)
        Me.pnlWizard.Controls.Add(Me.wizButtons2)
        Me.pnlWizard.Controls.Add(Me.Label44)
        Me.pnlWizard.Controls.Add(Me.lblWizardTitle)
        Me.pnlWizard.Controls.Add(Me.lblWizardText)
        Me.pnlWizard.Controls.Add(Me.Label89)
        Me.pnlWizard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlWizard.Location = New System.Drawing.Point(0, 0)
        Me.pnlWizard.Name = "pnlWizard"
        Me.pnlWizard.Padding = New System.Windows.Forms.Padding(5)
        Me.pnlWizard.Size = New System.Drawing.Size(496, 558)
        Me.pnlWizard.TabIndex = 2
        Me.pnlWizard.Visible = False
        '
        'mainLanguage
        '
        Me.mainLanguage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mainLanguage.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.mainLanguage.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.mainLanguage.BackColor = System.Drawing.Color.White
        Me.mainLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.mainLanguage.FormattingEnabled = True
        Me.mainLanguage.Location = New System.Drawing.Point(358, 512)
        Me.mainLanguage.Name = "mainLanguage"
        Me.mainLanguage.Size = New System.Drawing.Size(126, 21)
        Me.mainLanguage.TabIndex = 101
        '
        'Label118
        '
        Me.Label118.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label118.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.Label118.Location = New System.Drawing.Point(8, 120)
        Me.Label118.Name = "Label118"
        Me.Label118.Size = New System.Drawing.Size(481, 45)
        Me.Label118.TabIndex = 38
        Me.Label118.Text = "Press 'Installation Wizard' to proceed. This will allow you to enter information " &
    "about your site, telephone system and extensions."
        '
        'wizButtons
        '
        Me.wizButtons.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.wizButtons.BackColor = System.Drawing.Color.Transparent
        Me.wizButtons.ColumnCount = 1
        Me.wizButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.wizButtons.Controls.Add(Me.btnWizardNext, 0, 0)
        Me.wizButtons.Controls.Add(Me.btnClassic, 0, 1)
        Me.wizButtons.Controls.Add(Me.btnEula, 0, 2)
        Me.wizButtons.Controls.Add(Me.btnSupport, 0, 3)
        Me.wizButtons.Controls.Add(Me.btnNotices, 0, 4)
        Me.wizButtons.Location = New System.Drawing.Point(94, 251)
        Me.wizButtons.Name = "wizButtons"
        Me.wizButtons.RowCount = 5
        Me.wizButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.wizButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.wizButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.wizButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.wizButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.wizButtons.Size = New System.Drawing.Size(316, 150)
        Me.wizButtons.TabIndex = 36
        '
        'btnWizardNext
        '
        Me.btnWizardNext.BackColor = System.Drawing.SystemColors.Window
        Me.btnWizardNext.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnWizardNext.Image = CType(resources.GetObject("btnWizardNext.Image"), System.Drawing.Image)
        Me.btnWizardNext.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnWizardNext.Location = New System.Drawing.Point(1, 1)
        Me.btnWizardNext.Margin = New System.Windows.Forms.Padding(1)
        Me.btnWizardNext.Name = "btnWizardNext"
        Me.btnWizardNext.Size = New System.Drawing.Size(314, 28)
        Me.btnWizardNext.TabIndex = 0
        Me.btnWizardNext.Text = "I&nstallation wizard"
        Me.btnWizardNext.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnWizardNext.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnWizardNext.UseVisualStyleBackColor = False
        '
        'btnClassic
        '
        Me.btnClassic.BackColor = System.Drawing.SystemColors.Window
        Me.btnClassic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnClassic.Image = CType(resources.GetObject("btnClassic.Image"), System.Drawing.Image)
        Me.btnClassic.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClassic.Location = New System.Drawing.Point(1, 31)
        Me.btnClassic.Margin = New System.Windows.Forms.Padding(1)
        Me.btnClassic.Name = "btnClassic"
        Me.btnClassic.Size = New System.Drawing.Size(314, 28)
        Me.btnClassic.TabIndex = 1
        Me.btnClassic.Text = "&Classic menu"
        Me.btnClassic.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClassic.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnClassic.UseVisualStyleBackColor = False
        '
        'btnEula
        '
        Me.btnEula.BackColor = System.Drawing.SystemColors.Window
        Me.btnEula.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnEula.Image = My.Resources.Resources.License16
        Me.btnEula.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEula.Location = New System.Drawing.Point(1, 61)
        Me.btnEula.Margin = New System.Windows.Forms.Padding(1)
        Me.btnEula.Name = "btnEula"
        Me.btnEula.Size = New System.Drawing.Size(314, 28)
        Me.btnEula.TabIndex = 2
        Me.btnEula.Text = "&End User License Agreement (EULA)"
        Me.btnEula.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEula.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEula.UseVisualStyleBackColor = False
        Me.btnEula.Visible = False
        '
        'btnSupport
        '
        Me.btnSupport.BackColor = System.Drawing.SystemColors.Window
        Me.btnSupport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnSupport.Image = CType(resources.GetObject("btnSupport.Image"), System.Drawing.Image)
        Me.btnSupport.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSupport.Location = New System.Drawing.Point(1, 91)
        Me.btnSupport.Margin = New System.Windows.Forms.Padding(1)
        Me.btnSupport.Name = "btnSupport"
        Me.btnSupport.Size = New System.Drawing.Size(314, 28)
        Me.btnSupport.TabIndex = 3
        Me.btnSupport.Text = "&Remote support"
        Me.btnSupport.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSupport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSupport.UseVisualStyleBackColor = False
        '
        'btnNotices
        '
        Me.btnNotices.BackColor = System.Drawing.SystemColors.Window
        Me.btnNotices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnNotices.Image = My.Resources.Resources.information
        Me.btnNotices.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNotices.Location = New System.Drawing.Point(1, 121)
        Me.btnNotices.Margin = New System.Windows.Forms.Padding(1)
        Me.btnNotices.Name = "btnNotices"
        Me.btnNotices.Size = New System.Drawing.Size(314, 28)
        Me.btnNotices.TabIndex = 4
        Me.btnNotices.Text = "&Notices"
        Me.btnNotices.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNotices.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnNotices.UseVisualStyleBackColor = False
        '
        'wizButtons2
        '
        Me.wizButtons2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.wizButtons2.ColumnCount = 2
        Me.wizButtons2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.wizButtons2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.wizButtons2.Controls.Add(Me.btnClassic2, 0, 0)
        Me.wizButtons2.Controls.Add(Me.btnWizardNext2, 1, 0)
        Me.wizButtons2.Location = New System.Drawing.Point(304, 524)
        Me.wizButtons2.Name = "wizButtons2"
        Me.wizButtons2.RowCount = 1
        Me.wizButtons2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.wizButtons2.Size = New System.Drawing.Size(180, 25)
        Me.wizButtons2.TabIndex = 35
        Me.wizButtons2.Visible = False
        '
        'btnClassic2
        '
        Me.btnClassic2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnClassic2.Image = CType(resources.GetObject("btnClassic2.Image"), System.Drawing.Image)
        Me.btnClassic2.Location = New System.Drawing.Point(0, 0)
        Me.btnClassic2.Margin = New System.Windows.Forms.Padding(0)
        Me.btnClassic2.Name = "btnClassic2"
        Me.btnClassic2.Size = New System.Drawing.Size(90, 25)
        Me.btnClassic2.TabIndex = 34
        Me.btnClassic2.Text = "&Classic menu"
        Me.btnClassic2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'btnWizardNext2
        '
        Me.btnWizardNext2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnWizardNext2.Image = CType(resources.GetObject("btnWizardNext2.Image"), System.Drawing.Image)
        Me.btnWizardNext2.Location = New System.Drawing.Point(90, 0)
        Me.btnWizardNext2.Margin = New System.Windows.Forms.Padding(0)
        Me.btnWizardNext2.Name = "btnWizardNext2"
        Me.btnWizardNext2.Size = New System.Drawing.Size(90, 25)
        Me.btnWizardNext2.TabIndex = 32
        Me.btnWizardNext2.Text = "&Next"
        Me.btnWizardNext2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'Label44
        '
        Me.Label44.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label44.Image = CType(resources.GetObject("Label44.Image"), System.Drawing.Image)
        Me.Label44.Location = New System.Drawing.Point(455, 11)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(32, 32)
        Me.Label44.TabIndex = 31
        '
        'lblWizardTitle
        '
        Me.lblWizardTitle.AutoSize = True
        Me.lblWizardTitle.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWizardTitle.Location = New System.Drawing.Point(7, 17)
        Me.lblWizardTitle.Name = "lblWizardTitle"
        Me.lblWizardTitle.Size = New System.Drawing.Size(257, 21)
        Me.lblWizardTitle.TabIndex = 30
        Me.lblWizardTitle.Text = "Go Connect - Installation Wizard"
        '
        'lblWizardText
        '
        Me.lblWizardText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWizardText.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.lblWizardText.Location = New System.Drawing.Point(8, 84)
        Me.lblWizardText.Name = "lblWizardText"
        Me.lblWizardText.Size = New System.Drawing.Size(481, 35)
        Me.lblWizardText.TabIndex = 33
        Me.lblWizardText.Text = "Welcome to the Go Connect installation wizard."
        '
        'Label89
        '
        Me.Label89.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label89.Image = CType(resources.GetObject("Label89.Image"), System.Drawing.Image)
        Me.Label89.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.Label89.Location = New System.Drawing.Point(7, 167)
        Me.Label89.Name = "Label89"
        Me.Label89.Size = New System.Drawing.Size(481, 386)
        Me.Label89.TabIndex = 37
        Me.Label89.Text = "Press 'Classic menu' to enter the full configuration program. This will allow you" &
    " to configure a greater range of options."
        '
        'pnlLicensing
        '
        Me.pnlLicensing.Controls.Add(Me.pnlSerial)
        Me.pnlLicensing.Controls.Add(Me.pnlNotRegistered)
        Me.pnlLicensing.Controls.Add(Me.GroupBox1)
        Me.pnlLicensing.Controls.Add(Me.licButtons)
        Me.pnlLicensing.Controls.Add(Me.Label47)
        Me.pnlLicensing.Controls.Add(Me.Label48)
        Me.pnlLicensing.Controls.Add(Me.pnlRegistered)
        Me.pnlLicensing.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLicensing.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.pnlLicensing.Location = New System.Drawing.Point(0, 0)
        Me.pnlLicensing.Name = "pnlLicensing"
        Me.pnlLicensing.Padding = New System.Windows.Forms.Padding(5)
        Me.pnlLicensing.Size = New System.Drawing.Size(496, 558)
        Me.pnlLicensing.TabIndex = 3
        Me.pnlLicensing.Visible = False
        '
        'pnlSerial
        '
        Me.pnlSerial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlSerial.Controls.Add(Me.grdLicenses)
        Me.pnlSerial.Controls.Add(Me.licHelp)
        Me.pnlSerial.Controls.Add(Me.licRegisterPhone)
        Me.pnlSerial.Controls.Add(Me.picSerialValid)
        Me.pnlSerial.Controls.Add(Me.licLabSerial)
        Me.pnlSerial.Controls.Add(Me.licSerial)
        Me.pnlSerial.Controls.Add(Me.licRegisterWeb)
        Me.pnlSerial.Controls.Add(Me.licRelease)
        Me.pnlSerial.Controls.Add(Me.licRegisterTrial)
        Me.pnlSerial.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlSerial.Location = New System.Drawing.Point(12, 341)
        Me.pnlSerial.Name = "pnlSerial"
        Me.pnlSerial.Size = New System.Drawing.Size(475, 98)
        Me.pnlSerial.TabIndex = 30
        Me.pnlSerial.TabStop = False
        Me.pnlSerial.Text = "License"
        '
        'grdLicenses
        '
        Me.grdLicenses.AllowUserToAddRows = False
        Me.grdLicenses.AllowUserToDeleteRows = False
        Me.grdLicenses.AllowUserToResizeRows = False
        Me.grdLicenses.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdLicenses.BackgroundColor = System.Drawing.SystemColors.Window
        Me.grdLicenses.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdLicenses.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdLicenses.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn25, Me.DataGridViewTextBoxColumn27, Me.colLicenseUsed, Me.Column16, Me.DataGridViewButtonColumn1})
        Me.grdLicenses.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.grdLicenses.Location = New System.Drawing.Point(11, 94)
        Me.grdLicenses.MultiSelect = False
        Me.grdLicenses.Name = "grdLicenses"
        Me.grdLicenses.ReadOnly = True
        Me.grdLicenses.RowHeadersWidth = 15
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grdLicenses.RowsDefaultCellStyle = DataGridViewCellStyle14
        Me.grdLicenses.Size = New System.Drawing.Size(456, 132)
        Me.grdLicenses.TabIndex = 37
        Me.grdLicenses.Visible = False
        '
        'DataGridViewTextBoxColumn25
        '
        Me.DataGridViewTextBoxColumn25.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn25.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn25.MinimumWidth = 100
        Me.DataGridViewTextBoxColumn25.Name = "DataGridViewTextBoxColumn25"
        Me.DataGridViewTextBoxColumn25.ReadOnly = True
        '
        'DataGridViewTextBoxColumn27
        '
        Me.DataGridViewTextBoxColumn27.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DataGridViewTextBoxColumn27.DefaultCellStyle = DataGridViewCellStyle15
        Me.DataGridViewTextBoxColumn27.FillWeight = 25.0!
        Me.DataGridViewTextBoxColumn27.HeaderText = "Total"
        Me.DataGridViewTextBoxColumn27.MinimumWidth = 25
        Me.DataGridViewTextBoxColumn27.Name = "DataGridViewTextBoxColumn27"
        Me.DataGridViewTextBoxColumn27.ReadOnly = True
        Me.DataGridViewTextBoxColumn27.Width = 62
        '
        'colLicenseUsed
        '
        Me.colLicenseUsed.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colLicenseUsed.DefaultCellStyle = DataGridViewCellStyle16
        Me.colLicenseUsed.FillWeight = 25.0!
        Me.colLicenseUsed.HeaderText = "Used"
        Me.colLicenseUsed.MinimumWidth = 25
        Me.colLicenseUsed.Name = "colLicenseUsed"
        Me.colLicenseUsed.ReadOnly = True
        Me.colLicenseUsed.Width = 63
        '
        'Column16
        '
        Me.Column16.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.Column16.HeaderText = "Expires"
        Me.Column16.MinimumWidth = 75
        Me.Column16.Name = "Column16"
        Me.Column16.ReadOnly = True
        Me.Column16.Width = 76
        '
        'DataGridViewButtonColumn1
        '
        Me.DataGridViewButtonColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.DataGridViewButtonColumn1.HeaderText = "Valid"
        Me.DataGridViewButtonColumn1.MinimumWidth = 44
        Me.DataGridViewButtonColumn1.Name = "DataGridViewButtonColumn1"
        Me.DataGridViewButtonColumn1.ReadOnly = True
        Me.DataGridViewButtonColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewButtonColumn1.Width = 44
        '
        'licHelp
        '
        Me.licHelp.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licHelp.Image = My.Resources.Resources.ToolbarHelp
        Me.licHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.licHelp.Location = New System.Drawing.Point(309, 23)
        Me.licHelp.Name = "licHelp"
        Me.licHelp.Size = New System.Drawing.Size(146, 24)
        Me.licHelp.TabIndex = 33
        Me.licHelp.Text = "Licensing &assistance"
        Me.licHelp.UseVisualStyleBackColor = True
        '
        'licRegisterPhone
        '
        Me.licRegisterPhone.Enabled = False
        Me.licRegisterPhone.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licRegisterPhone.Image = CType(resources.GetObject("licRegisterPhone.Image"), System.Drawing.Image)
        Me.licRegisterPhone.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.licRegisterPhone.Location = New System.Drawing.Point(160, 63)
        Me.licRegisterPhone.Name = "licRegisterPhone"
        Me.licRegisterPhone.Size = New System.Drawing.Size(146, 24)
        Me.licRegisterPhone.TabIndex = 35
        Me.licRegisterPhone.Text = "Manual &registration"
        Me.licRegisterPhone.UseVisualStyleBackColor = True
        '
        'picSerialValid
        '
        Me.picSerialValid.BackColor = System.Drawing.Color.Transparent
        Me.picSerialValid.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picSerialValid.Location = New System.Drawing.Point(288, 28)
        Me.picSerialValid.Name = "picSerialValid"
        Me.picSerialValid.Size = New System.Drawing.Size(16, 16)
        Me.picSerialValid.TabIndex = 124
        '
        'licLabSerial
        '
        Me.licLabSerial.AutoSize = True
        Me.licLabSerial.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licLabSerial.Location = New System.Drawing.Point(8, 25)
        Me.licLabSerial.Name = "licLabSerial"
        Me.licLabSerial.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.licLabSerial.Size = New System.Drawing.Size(81, 16)
        Me.licLabSerial.TabIndex = 31
        Me.licLabSerial.Text = "&Serial number:"
        '
        'licSerial
        '
        Me.licSerial.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licSerial.Location = New System.Drawing.Point(161, 25)
        Me.licSerial.Name = "licSerial"
        Me.licSerial.Size = New System.Drawing.Size(144, 22)
        Me.licSerial.TabIndex = 32
        '
        'licRegisterWeb
        '
        Me.licRegisterWeb.Enabled = False
        Me.licRegisterWeb.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licRegisterWeb.Image = CType(resources.GetObject("licRegisterWeb.Image"), System.Drawing.Image)
        Me.licRegisterWeb.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.licRegisterWeb.Location = New System.Drawing.Point(11, 63)
        Me.licRegisterWeb.Name = "licRegisterWeb"
        Me.licRegisterWeb.Size = New System.Drawing.Size(146, 24)
        Me.licRegisterWeb.TabIndex = 34
        Me.licRegisterWeb.Text = "Register &online"
        Me.licRegisterWeb.UseVisualStyleBackColor = True
        '
        'licRelease
        '
        Me.licRelease.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licRelease.Image = CType(resources.GetObject("licRelease.Image"), System.Drawing.Image)
        Me.licRelease.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.licRelease.Location = New System.Drawing.Point(309, 63)
        Me.licRelease.Name = "licRelease"
        Me.licRelease.Size = New System.Drawing.Size(146, 24)
        Me.licRelease.TabIndex = 36
        Me.licRelease.Text = "Re&lease license"
        Me.licRelease.UseVisualStyleBackColor = True
        Me.licRelease.Visible = False
        '
        'licRegisterTrial
        '
        Me.licRegisterTrial.Enabled = False
        Me.licRegisterTrial.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licRegisterTrial.Image = CType(resources.GetObject("licRegisterTrial.Image"), System.Drawing.Image)
        Me.licRegisterTrial.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.licRegisterTrial.Location = New System.Drawing.Point(309, 63)
        Me.licRegisterTrial.Name = "licRegisterTrial"
        Me.licRegisterTrial.Size = New System.Drawing.Size(146, 24)
        Me.licRegisterTrial.TabIndex = 22
        Me.licRegisterTrial.Text = "&Register for trial"
        Me.licRegisterTrial.UseVisualStyleBackColor = True
        '
        'pnlNotRegistered
        '
        Me.pnlNotRegistered.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlNotRegistered.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pnlNotRegistered.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pnlNotRegistered.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlNotRegistered.Controls.Add(Me.Label56)
        Me.pnlNotRegistered.Controls.Add(Me.lblNotRegistered)
        Me.pnlNotRegistered.Location = New System.Drawing.Point(12, 449)
        Me.pnlNotRegistered.Name = "pnlNotRegistered"
        Me.pnlNotRegistered.Size = New System.Drawing.Size(476, 55)
        Me.pnlNotRegistered.TabIndex = 116
        '
        'Label56
        '
        Me.Label56.BackColor = System.Drawing.Color.Transparent
        Me.Label56.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label56.ForeColor = System.Drawing.Color.Black
        Me.Label56.Image = CType(resources.GetObject("Label56.Image"), System.Drawing.Image)
        Me.Label56.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label56.Location = New System.Drawing.Point(3, 0)
        Me.Label56.Name = "Label56"
        Me.Label56.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label56.Size = New System.Drawing.Size(31, 37)
        Me.Label56.TabIndex = 113
        '
        'lblNotRegistered
        '
        Me.lblNotRegistered.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNotRegistered.BackColor = System.Drawing.Color.Transparent
        Me.lblNotRegistered.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lblNotRegistered.ForeColor = System.Drawing.Color.Black
        Me.lblNotRegistered.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblNotRegistered.Location = New System.Drawing.Point(40, 1)
        Me.lblNotRegistered.Name = "lblNotRegistered"
        Me.lblNotRegistered.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblNotRegistered.Size = New System.Drawing.Size(426, 51)
        Me.lblNotRegistered.TabIndex = 112
        Me.lblNotRegistered.Text = "This software is not registered. Please enter the information above and choose on" &
    "e of the registration options to complete this process. Leave the Serial number b" &
    "lank for a trial license."
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.licTown)
        Me.GroupBox1.Controls.Add(Me.licLabTown)
        Me.GroupBox1.Controls.Add(Me.licAddress2)
        Me.GroupBox1.Controls.Add(Me.licPostalcode)
        Me.GroupBox1.Controls.Add(Me.licProvince)
        Me.GroupBox1.Controls.Add(Me.licLabState)
        Me.GroupBox1.Controls.Add(Me.licLabPostcode)
        Me.GroupBox1.Controls.Add(Me.licLabAddress2)
        Me.GroupBox1.Controls.Add(Me.licPbxMac)
        Me.GroupBox1.Controls.Add(Me.licLabPbxMac)
        Me.GroupBox1.Controls.Add(Me.licEmail)
        Me.GroupBox1.Controls.Add(Me.licLabCountry)
        Me.GroupBox1.Controls.Add(Me.licTelephone)
        Me.GroupBox1.Controls.Add(Me.licLabTelephone)
        Me.GroupBox1.Controls.Add(Me.licContact)
        Me.GroupBox1.Controls.Add(Me.licMaintName)
        Me.GroupBox1.Controls.Add(Me.licLabContact)
        Me.GroupBox1.Controls.Add(Me.licLabMaintainer)
        Me.GroupBox1.Controls.Add(Me.licAddress)
        Me.GroupBox1.Controls.Add(Me.licLabAddress)
        Me.GroupBox1.Controls.Add(Me.licCustomer)
        Me.GroupBox1.Controls.Add(Me.licLabCustomer)
        Me.GroupBox1.Controls.Add(Me.licLabEmail)
        Me.GroupBox1.Controls.Add(Me.licCountry)
        Me.GroupBox1.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(12, 51)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(475, 280)
        Me.GroupBox1.TabIndex = 127
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Registration"
        '
        'licTown
        '
        Me.licTown.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.licTown.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licTown.Location = New System.Drawing.Point(131, 117)
        Me.licTown.Name = "licTown"
        Me.licTown.Size = New System.Drawing.Size(332, 22)
        Me.licTown.TabIndex = 12
        '
        'licLabTown
        '
        Me.licLabTown.AutoSize = True
        Me.licLabTown.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.licLabTown.Location = New System.Drawing.Point(7, 117)
        Me.licLabTown.Name = "licLabTown"
        Me.licLabTown.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.licLabTown.Size = New System.Drawing.Size(29, 16)
        Me.licLabTown.TabIndex = 11
        Me.licLabTown.Text = "C&ity:"
        '
        'licAddress2
        '
        Me.licAddress2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.licAddress2.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licAddress2.Location = New System.Drawing.Point(131, 96)
        Me.licAddress2.Name = "licAddress2"
        Me.licAddress2.Size = New System.Drawing.Size(332, 22)
        Me.licAddress2.TabIndex = 10
        '
        'licPostalcode
        '
        Me.licPostalcode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.licPostalcode.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licPostalcode.Location = New System.Drawing.Point(360, 138)
        Me.licPostalcode.Name = "licPostalcode"
        Me.licPostalcode.Size = New System.Drawing.Size(103, 22)
        Me.licPostalcode.TabIndex = 16
        '
        'licProvince
        '
        Me.licProvince.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licProvince.Location = New System.Drawing.Point(131, 138)
        Me.licProvince.Name = "licProvince"
        Me.licProvince.Size = New System.Drawing.Size(129, 22)
        Me.licProvince.TabIndex = 14
        '
        'licLabState
        '
        Me.licLabState.AutoSize = True
        Me.licLabState.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.licLabState.Location = New System.Drawing.Point(8, 138)
        Me.licLabState.Name = "licLabState"
        Me.licLabState.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.licLabState.Size = New System.Drawing.Size(83, 16)
        Me.licLabState.TabIndex = 13
        Me.licLabState.Text = "Provinc&e/State:"
        '
        'licLabPostcode
        '
        Me.licLabPostcode.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licLabPostcode.Location = New System.Drawing.Point(263, 138)
        Me.licLabPostcode.Name = "licLabPostcode"
        Me.licLabPostcode.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.licLabPostcode.Size = New System.Drawing.Size(97, 16)
        Me.licLabPostcode.TabIndex = 15
        Me.licLabPostcode.Text = "&Postal code:"
        Me.licLabPostcode.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'licLabAddress2
        '
        Me.licLabAddress2.AutoSize = True
        Me.licLabAddress2.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.licLabAddress2.Location = New System.Drawing.Point(7, 96)
        Me.licLabAddress2.Name = "licLabAddress2"
        Me.licLabAddress2.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.licLabAddress2.Size = New System.Drawing.Size(60, 16)
        Me.licLabAddress2.TabIndex = 9
        Me.licLabAddress2.Text = "Address &2:"
        '
        'licPbxMac
        '
        Me.licPbxMac.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.licPbxMac.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licPbxMac.Location = New System.Drawing.Point(131, 246)
        Me.licPbxMac.Name = "licPbxMac"
        Me.licPbxMac.Size = New System.Drawing.Size(332, 22)
        Me.licPbxMac.TabIndex = 26
        Me.licPbxMac.Visible = False
        '
        'licLabPbxMac
        '
        Me.licLabPbxMac.AutoSize = True
        Me.licLabPbxMac.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.licLabPbxMac.Location = New System.Drawing.Point(8, 246)
        Me.licLabPbxMac.Name = "licLabPbxMac"
        Me.licLabPbxMac.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.licLabPbxMac.Size = New System.Drawing.Size(99, 16)
        Me.licLabPbxMac.TabIndex = 25
        Me.licLabPbxMac.Text = "&PBX MAC address:"
        Me.licLabPbxMac.Visible = False
        '
        'licEmail
        '
        Me.licEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.licEmail.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licEmail.Location = New System.Drawing.Point(328, 190)
        Me.licEmail.Name = "licEmail"
        Me.licEmail.Size = New System.Drawing.Size(135, 22)
        Me.licEmail.TabIndex = 22
        '
        'licLabCountry
        '
        Me.licLabCountry.AutoSize = True
        Me.licLabCountry.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.licLabCountry.Location = New System.Drawing.Point(7, 53)
        Me.licLabCountry.Name = "licLabCountry"
        Me.licLabCountry.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.licLabCountry.Size = New System.Drawing.Size(51, 16)
        Me.licLabCountry.TabIndex = 5
        Me.licLabCountry.Text = "Co&untry:"
        '
        'licTelephone
        '
        Me.licTelephone.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licTelephone.Location = New System.Drawing.Point(131, 190)
        Me.licTelephone.Name = "licTelephone"
        Me.licTelephone.Size = New System.Drawing.Size(129, 22)
        Me.licTelephone.TabIndex = 20
        '
        'licLabTelephone
        '
        Me.licLabTelephone.AutoSize = True
        Me.licLabTelephone.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.licLabTelephone.Location = New System.Drawing.Point(8, 190)
        Me.licLabTelephone.Name = "licLabTelephone"
        Me.licLabTelephone.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.licLabTelephone.Size = New System.Drawing.Size(63, 16)
        Me.licLabTelephone.TabIndex = 19
        Me.licLabTelephone.Text = "&Telephone:"
        '
        'licContact
        '
        Me.licContact.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.licContact.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licContact.Location = New System.Drawing.Point(131, 169)
        Me.licContact.Name = "licContact"
        Me.licContact.Size = New System.Drawing.Size(332, 22)
        Me.licContact.TabIndex = 18
        '
        'licMaintName
        '
        Me.licMaintName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.licMaintName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licMaintName.Location = New System.Drawing.Point(131, 218)
        Me.licMaintName.Name = "licMaintName"
        Me.licMaintName.Size = New System.Drawing.Size(332, 22)
        Me.licMaintName.TabIndex = 24
        '
        'licLabContact
        '
        Me.licLabContact.AutoSize = True
        Me.licLabContact.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.licLabContact.Location = New System.Drawing.Point(8, 169)
        Me.licLabContact.Name = "licLabContact"
        Me.licLabContact.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.licLabContact.Size = New System.Drawing.Size(50, 16)
        Me.licLabContact.TabIndex = 17
        Me.licLabContact.Text = "C&ontact:"
        '
        'licLabMaintainer
        '
        Me.licLabMaintainer.AutoSize = True
        Me.licLabMaintainer.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.licLabMaintainer.Location = New System.Drawing.Point(8, 218)
        Me.licLabMaintainer.Name = "licLabMaintainer"
        Me.licLabMaintainer.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.licLabMaintainer.Size = New System.Drawing.Size(66, 16)
        Me.licLabMaintainer.TabIndex = 23
        Me.licLabMaintainer.Text = "&Maintainer:"
        '
        'licAddress
        '
        Me.licAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.licAddress.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licAddress.Location = New System.Drawing.Point(131, 75)
        Me.licAddress.Name = "licAddress"
        Me.licAddress.Size = New System.Drawing.Size(332, 22)
        Me.licAddress.TabIndex = 8
        '
        'licLabAddress
        '
        Me.licLabAddress.AutoSize = True
        Me.licLabAddress.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.licLabAddress.Location = New System.Drawing.Point(7, 75)
        Me.licLabAddress.Name = "licLabAddress"
        Me.licLabAddress.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.licLabAddress.Size = New System.Drawing.Size(60, 16)
        Me.licLabAddress.TabIndex = 7
        Me.licLabAddress.Text = "&Address 1:"
        '
        'licCustomer
        '
        Me.licCustomer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.licCustomer.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licCustomer.Location = New System.Drawing.Point(131, 25)
        Me.licCustomer.Name = "licCustomer"
        Me.licCustomer.Size = New System.Drawing.Size(332, 22)
        Me.licCustomer.TabIndex = 4
        '
        'licLabCustomer
        '
        Me.licLabCustomer.AutoSize = True
        Me.licLabCustomer.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.licLabCustomer.Location = New System.Drawing.Point(7, 25)
        Me.licLabCustomer.Name = "licLabCustomer"
        Me.licLabCustomer.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.licLabCustomer.Size = New System.Drawing.Size(59, 16)
        Me.licLabCustomer.TabIndex = 3
        Me.licLabCustomer.Text = "&Customer:"
        '
        'licLabEmail
        '
        Me.licLabEmail.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licLabEmail.Location = New System.Drawing.Point(231, 190)
        Me.licLabEmail.Name = "licLabEmail"
        Me.licLabEmail.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.licLabEmail.Size = New System.Drawing.Size(97, 16)
        Me.licLabEmail.TabIndex = 21
        Me.licLabEmail.Text = "&Email:"
        Me.licLabEmail.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'licCountry
        '
        Me.licCountry.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.licCountry.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.licCountry.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.licCountry.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.licCountry.FormattingEnabled = True
        Me.licCountry.Location = New System.Drawing.Point(131, 53)
        Me.licCountry.Name = "licCountry"
        Me.licCountry.Size = New System.Drawing.Size(332, 23)
        Me.licCountry.TabIndex = 6
        '
        'licButtons
        '
        Me.licButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.licButtons.ColumnCount = 2
        Me.licButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.licButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.licButtons.Controls.Add(Me.licBack, 0, 0)
        Me.licButtons.Controls.Add(Me.licNext, 1, 0)
        Me.licButtons.Location = New System.Drawing.Point(304, 524)
        Me.licButtons.Name = "licButtons"
        Me.licButtons.RowCount = 1
        Me.licButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.licButtons.Size = New System.Drawing.Size(180, 25)
        Me.licButtons.TabIndex = 100
        '
        'licBack
        '
        Me.licBack.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.licBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.licBack.Image = CType(resources.GetObject("licBack.Image"), System.Drawing.Image)
        Me.licBack.Location = New System.Drawing.Point(0, 0)
        Me.licBack.Margin = New System.Windows.Forms.Padding(0)
        Me.licBack.Name = "licBack"
        Me.licBack.Size = New System.Drawing.Size(90, 25)
        Me.licBack.TabIndex = 100
        Me.licBack.Text = "&Back"
        Me.licBack.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'licNext
        '
        Me.licNext.Dock = System.Windows.Forms.DockStyle.Fill
        Me.licNext.Image = CType(resources.GetObject("licNext.Image"), System.Drawing.Image)
        Me.licNext.Location = New System.Drawing.Point(90, 0)
        Me.licNext.Margin = New System.Windows.Forms.Padding(0)
        Me.licNext.Name = "licNext"
        Me.licNext.Size = New System.Drawing.Size(90, 25)
        Me.licNext.TabIndex = 99
        Me.licNext.Text = "&Next"
        Me.licNext.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'Label47
        '
        Me.Label47.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label47.Image = CType(resources.GetObject("Label47.Image"), System.Drawing.Image)
        Me.Label47.Location = New System.Drawing.Point(455, 11)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(32, 32)
        Me.Label47.TabIndex = 31
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.Location = New System.Drawing.Point(7, 17)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(82, 21)
        Me.Label48.TabIndex = 30
        Me.Label48.Text = "Licensing"
        '
        'pnlRegistered
        '
        Me.pnlRegistered.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlRegistered.Location = New System.Drawing.Point(10, 387)
        Me.pnlRegistered.Name = "pnlRegistered"
        Me.pnlRegistered.Size = New System.Drawing.Size(477, 127)
        Me.pnlRegistered.TabIndex = 114
        Me.pnlRegistered.Visible = False
        '
        'pnlOnline
        '
        Me.pnlOnline.Controls.Add(Me.Label227)
        Me.pnlOnline.Controls.Add(Me.remoteKey)
        Me.pnlOnline.Controls.Add(Me.remoteActivate)
        Me.pnlOnline.Controls.Add(Me.Label229)
        Me.pnlOnline.Controls.Add(Me.Label226)
        Me.pnlOnline.Controls.Add(Me.Label225)
        Me.pnlOnline.Controls.Add(Me.onlineKey)
        Me.pnlOnline.Controls.Add(Me.Label106)
        Me.pnlOnline.Controls.Add(Me.Label112)
        Me.pnlOnline.Controls.Add(Me.onlineStatus)
        Me.pnlOnline.Controls.Add(Me.onlineActivate)
        Me.pnlOnline.Controls.Add(Me.Label116)
        Me.pnlOnline.Controls.Add(Me.onlineButtons)
        Me.pnlOnline.Controls.Add(Me.Label124)
        Me.pnlOnline.Controls.Add(Me.Label125)
        Me.pnlOnline.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlOnline.Location = New System.Drawing.Point(0, 0)
        Me.pnlOnline.Name = "pnlOnline"
        Me.pnlOnline.Padding = New System.Windows.Forms.Padding(5)
        Me.pnlOnline.Size = New System.Drawing.Size(496, 558)
        Me.pnlOnline.TabIndex = 17
        Me.pnlOnline.Visible = False
        '
        'Label227
        '
        Me.Label227.AutoSize = True
        Me.Label227.Location = New System.Drawing.Point(8, 243)
        Me.Label227.Name = "Label227"
        Me.Label227.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label227.Size = New System.Drawing.Size(74, 16)
        Me.Label227.TabIndex = 149
        Me.Label227.Text = "Support code:"
        '
        'remoteKey
        '
        Me.remoteKey.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.remoteKey.Location = New System.Drawing.Point(122, 243)
        Me.remoteKey.Name = "remoteKey"
        Me.remoteKey.ReadOnly = True
        Me.remoteKey.Size = New System.Drawing.Size(363, 20)
        Me.remoteKey.TabIndex = 150
        '
        'remoteActivate
        '
        Me.remoteActivate.AutoSize = True
        Me.remoteActivate.Location = New System.Drawing.Point(122, 221)
        Me.remoteActivate.Name = "remoteActivate"
        Me.remoteActivate.Size = New System.Drawing.Size(139, 17)
        Me.remoteActivate.TabIndex = 146
        Me.remoteActivate.Text = "Enable &Remote Support"
        Me.remoteActivate.UseVisualStyleBackColor = True
        '
        'Label229
        '
        Me.Label229.AutoSize = True
        Me.Label229.BackColor = System.Drawing.Color.Transparent
        Me.Label229.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label229.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label229.Location = New System.Drawing.Point(8, 219)
        Me.Label229.Name = "Label229"
        Me.Label229.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label229.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label229.Size = New System.Drawing.Size(46, 16)
        Me.Label229.TabIndex = 145
        Me.Label229.Text = "Service:"
        '
        'Label226
        '
        Me.Label226.AutoSize = True
        Me.Label226.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label226.Location = New System.Drawing.Point(8, 194)
        Me.Label226.Name = "Label226"
        Me.Label226.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label226.Size = New System.Drawing.Size(98, 16)
        Me.Label226.TabIndex = 144
        Me.Label226.Text = "Remote Support"
        '
        'Label225
        '
        Me.Label225.AutoSize = True
        Me.Label225.Location = New System.Drawing.Point(8, 153)
        Me.Label225.Name = "Label225"
        Me.Label225.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label225.Size = New System.Drawing.Size(65, 16)
        Me.Label225.TabIndex = 140
        Me.Label225.Text = "Access key:"
        '
        'onlineKey
        '
        Me.onlineKey.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.onlineKey.Location = New System.Drawing.Point(122, 153)
        Me.onlineKey.Name = "onlineKey"
        Me.onlineKey.ReadOnly = True
        Me.onlineKey.Size = New System.Drawing.Size(363, 20)
        Me.onlineKey.TabIndex = 141
        '
        'Label106
        '
        Me.Label106.AutoSize = True
        Me.Label106.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label106.Location = New System.Drawing.Point(8, 82)
        Me.Label106.Name = "Label106"
        Me.Label106.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label106.Size = New System.Drawing.Size(82, 16)
        Me.Label106.TabIndex = 143
        Me.Label106.Text = "Configuration"
        '
        'Label112
        '
        Me.Label112.AutoSize = True
        Me.Label112.Location = New System.Drawing.Point(8, 105)
    End Sub

End Class
