Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart8()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle22 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle23 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        geoCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'Label198
        '
        Label198.AutoSize = True
        Label198.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label198.Location = New System.Drawing.Point(8, 170)
        Label198.Name = "Label198"
        Label198.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label198.Size = New System.Drawing.Size(62, 16)
        Label198.TabIndex = 33
        Label198.Text = "Locations"
        '
        'Label199
        '
        Label199.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label199.Image = My.Resources.Resources.GeoLocation24
        Label199.Location = New System.Drawing.Point(455, 11)
        Label199.Name = "Label199"
        Label199.Size = New System.Drawing.Size(32, 32)
        Label199.TabIndex = 31
        '
        'Label200
        '
        Label200.AutoSize = True
        Label200.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label200.Location = New System.Drawing.Point(7, 17)
        Label200.Name = "Label200"
        Label200.Size = New System.Drawing.Size(184, 21)
        Label200.TabIndex = 30
        Label200.Text = "Location identification"
        '
        'tsGeoLocation
        '
        tsGeoLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        tsGeoLocation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tsGeoLocation.EntityType = "GEOLOCATION"
        tsGeoLocation.Location = New System.Drawing.Point(9, 192)
        tsGeoLocation.Name = "tsGeoLocation"
        tsGeoLocation.Size = New System.Drawing.Size(475, 26)
        tsGeoLocation.TabIndex = 146
        '
        'grdGeoLocation
        '
        grdGeoLocation.AllowUserToAddRows = False
        grdGeoLocation.AllowUserToDeleteRows = False
        grdGeoLocation.AllowUserToOrderColumns = True
        grdGeoLocation.AllowUserToResizeRows = False
        DataGridViewCellStyle20.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle20.ForeColor = System.Drawing.Color.Black
        grdGeoLocation.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle20
        grdGeoLocation.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        grdGeoLocation.BackgroundColor = System.Drawing.SystemColors.Window
        grdGeoLocation.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        grdGeoLocation.ColumnHeadersHeight = 25
        grdGeoLocation.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        grdGeoLocation.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn61, Me.DataGridViewTextBoxColumn63, Me.DataGridViewTextBoxColumn62, Me.Radius})
        grdGeoLocation.ContextMenuStrip = mnuGrid
        grdGeoLocation.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        grdGeoLocation.Location = New System.Drawing.Point(9, 217)
        grdGeoLocation.m_Entities = Nothing
        grdGeoLocation.Name = "grdGeoLocation"
        grdGeoLocation.RowHeadersWidth = 15
        grdGeoLocation.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        grdGeoLocation.Size = New System.Drawing.Size(475, 297)
        grdGeoLocation.TabIndex = 147
        '
        'DataGridViewTextBoxColumn61
        '
        Me.DataGridViewTextBoxColumn61.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn61.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn61.Name = "DataGridViewTextBoxColumn61"
        '
        'DataGridViewTextBoxColumn63
        '
        Me.DataGridViewTextBoxColumn63.DataPropertyName = "Wifi"
        Me.DataGridViewTextBoxColumn63.HeaderText = "Wifi"
        Me.DataGridViewTextBoxColumn63.Name = "DataGridViewTextBoxColumn63"
        Me.DataGridViewTextBoxColumn63.Width = 120
        '
        'DataGridViewTextBoxColumn62
        '
        Me.DataGridViewTextBoxColumn62.DataPropertyName = "LatLong"
        Me.DataGridViewTextBoxColumn62.HeaderText = "Coordinates"
        Me.DataGridViewTextBoxColumn62.Name = "DataGridViewTextBoxColumn62"
        Me.DataGridViewTextBoxColumn62.Width = 140
        '
        'Radius
        '
        Me.Radius.DataPropertyName = "Radius"
        Me.Radius.HeaderText = "Radius"
        Me.Radius.Name = "Radius"
        Me.Radius.Width = 80
        '
        'pnlSecurity
        '
        pnlSecurity.Controls.Add(Label189)
        pnlSecurity.Controls.Add(Label179)
        pnlSecurity.Controls.Add(Label50)
        pnlSecurity.Controls.Add(Label176)
        pnlSecurity.Controls.Add(secAnonymousWan)
        pnlSecurity.Controls.Add(secDynamicCreateWan)
        pnlSecurity.Controls.Add(Label178)
        pnlSecurity.Controls.Add(Label55)
        pnlSecurity.Controls.Add(secAnonymousLocal)
        pnlSecurity.Controls.Add(secDynamicCreateLocal)
        pnlSecurity.Controls.Add(secButtons)
        pnlSecurity.Controls.Add(Label193)
        pnlSecurity.Controls.Add(Label196)
        pnlSecurity.Dock = System.Windows.Forms.DockStyle.Fill
        pnlSecurity.Location = New System.Drawing.Point(0, 0)
        pnlSecurity.Name = "pnlSecurity"
        pnlSecurity.Padding = New System.Windows.Forms.Padding(5)
        pnlSecurity.Size = New System.Drawing.Size(496, 558)
        pnlSecurity.TabIndex = 24
        pnlSecurity.Visible = False
        '
        'Label189
        '
        Label189.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label189.Location = New System.Drawing.Point(9, 218)
        Label189.Name = "Label189"
        Label189.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label189.Size = New System.Drawing.Size(472, 34)
        Label189.TabIndex = 155
        Label189.Text = "These options control whether remote clients can connect using simplified methods" &
    "."
        '
        'Label179
        '
        Label179.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label179.Location = New System.Drawing.Point(9, 92)
        Label179.Name = "Label179"
        Label179.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label179.Size = New System.Drawing.Size(472, 34)
        Label179.TabIndex = 154
        Label179.Text = "These options control whether clients on the local network can connect using simp" &
    "lified methods."
        '
        'Label50
        '
        Label50.AutoSize = True
        Label50.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label50.Location = New System.Drawing.Point(8, 192)
        Label50.Name = "Label50"
        Label50.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label50.Size = New System.Drawing.Size(51, 16)
        Label50.TabIndex = 153
        Label50.Text = "Internet"
        '
        'Label176
        '
        Label176.AutoSize = True
        Label176.Location = New System.Drawing.Point(9, 261)
        Label176.Name = "Label176"
        Label176.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label176.Size = New System.Drawing.Size(41, 16)
        Label176.TabIndex = 150
        Label176.Text = "&Clients:"
        '
        'secAnonymousWan
        '
        secAnonymousWan.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        secAnonymousWan.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        secAnonymousWan.Location = New System.Drawing.Point(304, 263)
        secAnonymousWan.Name = "secAnonymousWan"
        secAnonymousWan.Size = New System.Drawing.Size(178, 30)
        secAnonymousWan.TabIndex = 152
        secAnonymousWan.Text = "Allow &anonymous clients"
        secAnonymousWan.TextAlign = System.Drawing.ContentAlignment.TopLeft
        secAnonymousWan.UseVisualStyleBackColor = True
        '
        'secDynamicCreateWan
        '
        secDynamicCreateWan.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        secDynamicCreateWan.Location = New System.Drawing.Point(123, 263)
        secDynamicCreateWan.Name = "secDynamicCreateWan"
        secDynamicCreateWan.Size = New System.Drawing.Size(168, 30)
        secDynamicCreateWan.TabIndex = 151
        secDynamicCreateWan.Text = "Allow &clients to create users dynamically"
        secDynamicCreateWan.TextAlign = System.Drawing.ContentAlignment.TopLeft
        secDynamicCreateWan.UseVisualStyleBackColor = True
        '
        'Label178
        '
        Label178.AutoSize = True
        Label178.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label178.Location = New System.Drawing.Point(8, 66)
        Label178.Name = "Label178"
        Label178.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label178.Size = New System.Drawing.Size(89, 16)
        Label178.TabIndex = 149
        Label178.Text = "Local Network"
        '
        'Label55
        '
        Label55.AutoSize = True
        Label55.Location = New System.Drawing.Point(9, 135)
        Label55.Name = "Label55"
        Label55.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label55.Size = New System.Drawing.Size(41, 16)
        Label55.TabIndex = 97
        Label55.Text = "&Clients:"
        '
        'secAnonymousLocal
        '
        secAnonymousLocal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        secAnonymousLocal.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        secAnonymousLocal.Checked = True
        secAnonymousLocal.CheckState = System.Windows.Forms.CheckState.Checked
        secAnonymousLocal.Location = New System.Drawing.Point(304, 137)
        secAnonymousLocal.Name = "secAnonymousLocal"
        secAnonymousLocal.Size = New System.Drawing.Size(178, 30)
        secAnonymousLocal.TabIndex = 99
        secAnonymousLocal.Text = "Allow &anonymous clients"
        secAnonymousLocal.TextAlign = System.Drawing.ContentAlignment.TopLeft
        secAnonymousLocal.UseVisualStyleBackColor = True
        '
        'secDynamicCreateLocal
        '
        secDynamicCreateLocal.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        secDynamicCreateLocal.Checked = True
        secDynamicCreateLocal.CheckState = System.Windows.Forms.CheckState.Checked
        secDynamicCreateLocal.Location = New System.Drawing.Point(123, 137)
        secDynamicCreateLocal.Name = "secDynamicCreateLocal"
        secDynamicCreateLocal.Size = New System.Drawing.Size(168, 30)
        secDynamicCreateLocal.TabIndex = 98
        secDynamicCreateLocal.Text = "Allow &clients to create users dynamically"
        secDynamicCreateLocal.TextAlign = System.Drawing.ContentAlignment.TopLeft
        secDynamicCreateLocal.UseVisualStyleBackColor = True
        '
        'secButtons
        '
        secButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        secButtons.ColumnCount = 2
        secButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        secButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        secButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        secButtons.Controls.Add(secSave, 0, 0)
        secButtons.Controls.Add(secCancel, 1, 0)
        secButtons.Location = New System.Drawing.Point(304, 524)
        secButtons.Name = "secButtons"
        secButtons.RowCount = 1
        secButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        secButtons.Size = New System.Drawing.Size(180, 25)
        secButtons.TabIndex = 144
        '
        'secSave
        '
        secSave.Dock = System.Windows.Forms.DockStyle.Fill
        secSave.Image = CType(resources.GetObject("secSave.Image"), System.Drawing.Image)
        secSave.Location = New System.Drawing.Point(0, 0)
        secSave.Margin = New System.Windows.Forms.Padding(0)
        secSave.Name = "secSave"
        secSave.Size = New System.Drawing.Size(90, 25)
        secSave.TabIndex = 116
        secSave.Text = "&Save"
        secSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'secCancel
        '
        secCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        secCancel.Dock = System.Windows.Forms.DockStyle.Fill
        secCancel.Image = CType(resources.GetObject("secCancel.Image"), System.Drawing.Image)
        secCancel.Location = New System.Drawing.Point(90, 0)
        secCancel.Margin = New System.Windows.Forms.Padding(0)
        secCancel.Name = "secCancel"
        secCancel.Size = New System.Drawing.Size(90, 25)
        secCancel.TabIndex = 117
        secCancel.Text = "Cancel"
        secCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'Label193
        '
        Label193.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label193.Image = CType(resources.GetObject("Label193.Image"), System.Drawing.Image)
        Label193.Location = New System.Drawing.Point(455, 11)
        Label193.Name = "Label193"
        Label193.Size = New System.Drawing.Size(32, 32)
        Label193.TabIndex = 31
        '
        'Label196
        '
        Label196.AutoSize = True
        Label196.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label196.Location = New System.Drawing.Point(7, 17)
        Label196.Name = "Label196"
        Label196.Size = New System.Drawing.Size(121, 21)
        Label196.TabIndex = 30
        Label196.Text = "Client Security"
        '
        'pnlMobiles
        '
        pnlMobiles.Controls.Add(grdComputer_PM)
        pnlMobiles.Controls.Add(Label153)
        pnlMobiles.Controls.Add(Label154)
        pnlMobiles.Controls.Add(tsComputer_PM)
        pnlMobiles.Dock = System.Windows.Forms.DockStyle.Fill
        pnlMobiles.Location = New System.Drawing.Point(0, 0)
        pnlMobiles.Name = "pnlMobiles"
        pnlMobiles.Padding = New System.Windows.Forms.Padding(5)
        pnlMobiles.Size = New System.Drawing.Size(496, 558)
        pnlMobiles.TabIndex = 21
        pnlMobiles.Visible = False
        '
        'grdComputer_PM
        '
        grdComputer_PM.AllowUserToAddRows = False
        grdComputer_PM.AllowUserToDeleteRows = False
        grdComputer_PM.AllowUserToOrderColumns = True
        grdComputer_PM.AllowUserToResizeRows = False
        DataGridViewCellStyle21.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle21.ForeColor = System.Drawing.Color.Black
        grdComputer_PM.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle21
        grdComputer_PM.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        grdComputer_PM.BackgroundColor = System.Drawing.SystemColors.Window
        grdComputer_PM.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        grdComputer_PM.ColumnHeadersHeight = 25
        grdComputer_PM.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        grdComputer_PM.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn45, Me.DataGridViewTextBoxColumn46, Me.DataGridViewTextBoxColumn47, Me.DataGridViewTextBoxColumn48, Me.DataGridViewTextBoxColumn59, Me.DataGridViewTextBoxColumn55, Me.DataGridViewTextBoxColumn58, Me.DataGridViewTextBoxColumn60})
        grdComputer_PM.ContextMenuStrip = mnuGrid
        grdComputer_PM.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        grdComputer_PM.Location = New System.Drawing.Point(9, 75)
        grdComputer_PM.m_Entities = Nothing
        grdComputer_PM.Name = "grdComputer_PM"
        grdComputer_PM.RowHeadersWidth = 15
        grdComputer_PM.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        grdComputer_PM.Size = New System.Drawing.Size(480, 474)
        grdComputer_PM.TabIndex = 5
        '
        'DataGridViewTextBoxColumn45
        '
        Me.DataGridViewTextBoxColumn45.DataPropertyName = "Id"
        Me.DataGridViewTextBoxColumn45.HeaderText = "Id"
        Me.DataGridViewTextBoxColumn45.Name = "DataGridViewTextBoxColumn45"
        Me.DataGridViewTextBoxColumn45.ReadOnly = True
        Me.DataGridViewTextBoxColumn45.Visible = False
        '
        'DataGridViewTextBoxColumn46
        '
        Me.DataGridViewTextBoxColumn46.DataPropertyName = "ShortName"
        Me.DataGridViewTextBoxColumn46.HeaderText = "Identity"
        Me.DataGridViewTextBoxColumn46.Name = "DataGridViewTextBoxColumn46"
        '
        'DataGridViewTextBoxColumn47
        '
        Me.DataGridViewTextBoxColumn47.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn47.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn47.Name = "DataGridViewTextBoxColumn47"
        '
        'DataGridViewTextBoxColumn48
        '
        Me.DataGridViewTextBoxColumn48.DataPropertyName = "OS.NAme"
        Me.DataGridViewTextBoxColumn48.HeaderText = "OS name"
        Me.DataGridViewTextBoxColumn48.Name = "DataGridViewTextBoxColumn48"
        '
        'DataGridViewTextBoxColumn59
        '
        Me.DataGridViewTextBoxColumn59.DataPropertyName = "PairedUser.NiceName"
        Me.DataGridViewTextBoxColumn59.HeaderText = "Paired user"
        Me.DataGridViewTextBoxColumn59.Name = "DataGridViewTextBoxColumn59"
        '
        'DataGridViewTextBoxColumn55
        '
        Me.DataGridViewTextBoxColumn55.DataPropertyName = "Memory.TotalPhysical"
        Me.DataGridViewTextBoxColumn55.HeaderText = "Total memory"
        Me.DataGridViewTextBoxColumn55.Name = "DataGridViewTextBoxColumn55"
        '
        'DataGridViewTextBoxColumn58
        '
        Me.DataGridViewTextBoxColumn58.DataPropertyName = "Drive.AvailableSpace"
        Me.DataGridViewTextBoxColumn58.HeaderText = "Disk space"
        Me.DataGridViewTextBoxColumn58.Name = "DataGridViewTextBoxColumn58"
        '
        'DataGridViewTextBoxColumn60
        '
        Me.DataGridViewTextBoxColumn60.DataPropertyName = "LastUpdate"
        Me.DataGridViewTextBoxColumn60.HeaderText = "Last update"
        Me.DataGridViewTextBoxColumn60.Name = "DataGridViewTextBoxColumn60"
        Me.DataGridViewTextBoxColumn60.Width = 140
        '
        'Label153
        '
        Label153.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label153.Image = CType(resources.GetObject("Label153.Image"), System.Drawing.Image)
        Label153.Location = New System.Drawing.Point(455, 11)
        Label153.Name = "Label153"
        Label153.Size = New System.Drawing.Size(32, 32)
        Label153.TabIndex = 31
        '
        'Label154
        '
        Label154.AutoSize = True
        Label154.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label154.Location = New System.Drawing.Point(7, 17)
        Label154.Name = "Label154"
        Label154.Size = New System.Drawing.Size(136, 21)
        Label154.TabIndex = 30
        Label154.Text = "Mobile handsets"
        '
        'tsComputer_PM
        '
        tsComputer_PM.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        tsComputer_PM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tsComputer_PM.EntityType = "COMPUTER_PM"
        tsComputer_PM.Location = New System.Drawing.Point(9, 51)
        tsComputer_PM.Name = "tsComputer_PM"
        tsComputer_PM.Size = New System.Drawing.Size(480, 26)
        tsComputer_PM.TabIndex = 7
        '
        'pnlComputers
        '
        pnlComputers.Controls.Add(Label11)
        pnlComputers.Controls.Add(Label40)
        pnlComputers.Controls.Add(tsComputer_PC)
        pnlComputers.Controls.Add(grdComputer_PC)
        pnlComputers.Dock = System.Windows.Forms.DockStyle.Fill
        pnlComputers.Location = New System.Drawing.Point(0, 0)
        pnlComputers.Name = "pnlComputers"
        pnlComputers.Padding = New System.Windows.Forms.Padding(5)
        pnlComputers.Size = New System.Drawing.Size(496, 558)
        pnlComputers.TabIndex = 1
        pnlComputers.Visible = False
        '
        'Label11
        '
        Label11.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label11.Image = CType(resources.GetObject("Label11.Image"), System.Drawing.Image)
        Label11.Location = New System.Drawing.Point(455, 11)
        Label11.Name = "Label11"
        Label11.Size = New System.Drawing.Size(32, 32)
        Label11.TabIndex = 31
        '
        'Label40
        '
        Label40.AutoSize = True
        Label40.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label40.Location = New System.Drawing.Point(7, 17)
        Label40.Name = "Label40"
        Label40.Size = New System.Drawing.Size(93, 21)
        Label40.TabIndex = 30
        Label40.Text = "Computers"
        '
        'tsComputer_PC
        '
        tsComputer_PC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        tsComputer_PC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tsComputer_PC.EntityType = "COMPUTER_PC"
        tsComputer_PC.Location = New System.Drawing.Point(9, 51)
        tsComputer_PC.Name = "tsComputer_PC"
        tsComputer_PC.Size = New System.Drawing.Size(480, 26)
        tsComputer_PC.TabIndex = 7
        '
        'grdComputer_PC
        '
        grdComputer_PC.AllowUserToAddRows = False
        grdComputer_PC.AllowUserToDeleteRows = False
        grdComputer_PC.AllowUserToOrderColumns = True
        grdComputer_PC.AllowUserToResizeRows = False
        DataGridViewCellStyle22.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle22.ForeColor = System.Drawing.Color.Black
        grdComputer_PC.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle22
        grdComputer_PC.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        grdComputer_PC.BackgroundColor = System.Drawing.SystemColors.Window
        grdComputer_PC.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        grdComputer_PC.ColumnHeadersHeight = 25
        grdComputer_PC.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        grdComputer_PC.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn18, Me.DataGridViewTextBoxColumn19, Me.DataGridViewTextBoxColumn20, Me.Column8, Me.Column9, Me.Column11, Me.Column10, Me.Column12})
        grdComputer_PC.ContextMenuStrip = mnuGrid
        grdComputer_PC.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        grdComputer_PC.Location = New System.Drawing.Point(9, 75)
        grdComputer_PC.m_Entities = Nothing
        grdComputer_PC.Name = "grdComputer_PC"
        grdComputer_PC.RowHeadersWidth = 15
        grdComputer_PC.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        grdComputer_PC.Size = New System.Drawing.Size(480, 474)
        grdComputer_PC.TabIndex = 5
        '
        'DataGridViewTextBoxColumn18
        '
        Me.DataGridViewTextBoxColumn18.DataPropertyName = "Id"
        Me.DataGridViewTextBoxColumn18.HeaderText = "Id"
        Me.DataGridViewTextBoxColumn18.Name = "DataGridViewTextBoxColumn18"
        Me.DataGridViewTextBoxColumn18.ReadOnly = True
        Me.DataGridViewTextBoxColumn18.Visible = False
        '
        'DataGridViewTextBoxColumn19
        '
        Me.DataGridViewTextBoxColumn19.DataPropertyName = "ShortName"
        Me.DataGridViewTextBoxColumn19.HeaderText = "Machine name"
        Me.DataGridViewTextBoxColumn19.Name = "DataGridViewTextBoxColumn19"
        '
        'DataGridViewTextBoxColumn20
        '
        Me.DataGridViewTextBoxColumn20.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn20.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn20.Name = "DataGridViewTextBoxColumn20"
        '
        'Column8
        '
        Me.Column8.DataPropertyName = "OS.NAme"
        Me.Column8.HeaderText = "OS name"
        Me.Column8.Name = "Column8"
        '
        'Column9
        '
        Me.Column9.DataPropertyName = "Memory.TotalPhysical"
        Me.Column9.HeaderText = "Total memory"
        Me.Column9.Name = "Column9"
        '
        'Column11
        '
        Me.Column11.DataPropertyName = "DriveC.AvailableSpace"
        Me.Column11.HeaderText = "Drive C space"
        Me.Column11.Name = "Column11"
        '
        'Column10
        '
        Me.Column10.DataPropertyName = "UserName"
        Me.Column10.HeaderText = "Last user"
        Me.Column10.Name = "Column10"
        '
        'Column12
        '
        Me.Column12.DataPropertyName = "LastUpdate"
        Me.Column12.HeaderText = "Last update"
        Me.Column12.Name = "Column12"
        Me.Column12.Width = 140
        '
        'pnlTrunks
        '
        pnlTrunks.Controls.Add(Label7)
        pnlTrunks.Controls.Add(Label36)
        pnlTrunks.Controls.Add(tsDevice_DT)
        pnlTrunks.Controls.Add(grdDevice_DT)
        pnlTrunks.Dock = System.Windows.Forms.DockStyle.Fill
        pnlTrunks.Location = New System.Drawing.Point(0, 0)
        pnlTrunks.Name = "pnlTrunks"
        pnlTrunks.Padding = New System.Windows.Forms.Padding(5)
        pnlTrunks.Size = New System.Drawing.Size(496, 558)
        pnlTrunks.TabIndex = 1
        pnlTrunks.Visible = False
        '
        'Label7
        '
        Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label7.Image = CType(resources.GetObject("Label7.Image"), System.Drawing.Image)
        Label7.Location = New System.Drawing.Point(455, 11)
        Label7.Name = "Label7"
        Label7.Size = New System.Drawing.Size(32, 32)
        Label7.TabIndex = 31
        '
        'Label36
        '
        Label36.AutoSize = True
        Label36.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label36.Location = New System.Drawing.Point(7, 17)
        Label36.Name = "Label36"
        Label36.Size = New System.Drawing.Size(60, 21)
        Label36.TabIndex = 30
        Label36.Text = "Trunks"
        '
        'tsDevice_DT
        '
        tsDevice_DT.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        tsDevice_DT.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tsDevice_DT.EntityType = "DEVICE_DT"
        tsDevice_DT.Location = New System.Drawing.Point(9, 51)
        tsDevice_DT.Name = "tsDevice_DT"
        tsDevice_DT.Size = New System.Drawing.Size(480, 26)
        tsDevice_DT.TabIndex = 6
        '
        'grdDevice_DT
        '
        grdDevice_DT.AllowUserToAddRows = False
        grdDevice_DT.AllowUserToDeleteRows = False
        grdDevice_DT.AllowUserToOrderColumns = True
        grdDevice_DT.AllowUserToResizeRows = False
        DataGridViewCellStyle23.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle23.ForeColor = System.Drawing.Color.Black
        grdDevice_DT.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle23
        grdDevice_DT.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        grdDevice_DT.BackgroundColor = System.Drawing.SystemColors.Window
        grdDevice_DT.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        grdDevice_DT.ColumnHeadersHeight = 25
        grdDevice_DT.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        grdDevice_DT.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn9, Me.DataGridViewTextBoxColumn10, Me.DataGridViewTextBoxColumn11, Me.Column23, Me.Column7})
        grdDevice_DT.ContextMenuStrip = mnuGrid
        grdDevice_DT.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        grdDevice_DT.Location = New System.Drawing.Point(9, 75)
        grdDevice_DT.m_Entities = Nothing
        grdDevice_DT.Name = "grdDevice_DT"
        grdDevice_DT.RowHeadersWidth = 15
        grdDevice_DT.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        grdDevice_DT.Size = New System.Drawing.Size(480, 474)
        grdDevice_DT.TabIndex = 5
        '
        'DataGridViewTextBoxColumn9
        '
        Me.DataGridViewTextBoxColumn9.DataPropertyName = "Id"
        Me.DataGridViewTextBoxColumn9.HeaderText = "Id"
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.ReadOnly = True
        Me.DataGridViewTextBoxColumn9.Visible = False
        '
        'DataGridViewTextBoxColumn10
        '
        Me.DataGridViewTextBoxColumn10.DataPropertyName = "ShortName"
        Me.DataGridViewTextBoxColumn10.HeaderText = "Number"
        Me.DataGridViewTextBoxColumn10.Name = "DataGridViewTextBoxColumn10"
        '
        'DataGridViewTextBoxColumn11
        '
        Me.DataGridViewTextBoxColumn11.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn11.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn11.Name = "DataGridViewTextBoxColumn11"
        Me.DataGridViewTextBoxColumn11.Width = 160
        '
        'Column23
        '
        Me.Column23.DataPropertyName = "Department"
        Me.Column23.HeaderText = "Department"
        Me.Column23.Name = "Column23"
        Me.Column23.Width = 120
        '
        'Column7
        '
        Me.Column7.DataPropertyName = "State"
        Me.Column7.HeaderText = "State"
        Me.Column7.Name = "Column7"
        Me.Column7.Width = 80
        '
        'pnlMatching
        '
        pnlMatching.Controls.Add(Label122)
        pnlMatching.Controls.Add(matchLog)
        pnlMatching.Controls.Add(grdChannel)
        pnlMatching.Controls.Add(tsMatching)
        pnlMatching.Controls.Add(Label71)
        pnlMatching.Controls.Add(Label64)
        pnlMatching.Controls.Add(Label105)
        pnlMatching.Controls.Add(Label107)
        pnlMatching.Controls.Add(matchStatus)
        pnlMatching.Controls.Add(matchActivate)
        pnlMatching.Controls.Add(Label108)
        pnlMatching.Controls.Add(matchMinimum)
        pnlMatching.Controls.Add(Label109)
        pnlMatching.Controls.Add(Label27)
        pnlMatching.Controls.Add(Label28)
        pnlMatching.Controls.Add(matchButtons)
        pnlMatching.Dock = System.Windows.Forms.DockStyle.Fill
        pnlMatching.Location = New System.Drawing.Point(0, 0)
        pnlMatching.Name = "pnlMatching"
        pnlMatching.Padding = New System.Windows.Forms.Padding(5)
        pnlMatching.Size = New System.Drawing.Size(496, 558)
        pnlMatching.TabIndex = 11
        pnlMatching.Visible = False
        '
        'Label122
        '
        Label122.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Label122.AutoSize = True
        Label122.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label122.Location = New System.Drawing.Point(10, 434)
        Label122.Name = "Label122"
        Label122.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label122.Size = New System.Drawing.Size(28, 16)
        Label122.TabIndex = 139
        Label122.Text = "Log:"
        '
        'matchLog
        '
        matchLog.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        matchLog.FormattingEnabled = True
        matchLog.IntegralHeight = False
        matchLog.Location = New System.Drawing.Point(106, 435)
        matchLog.Name = "matchLog"
        matchLog.Size = New System.Drawing.Size(381, 74)
        matchLog.TabIndex = 138
        '
        'grdChannel
        '
        grdChannel.AllowUserToAddRows = False
        grdChannel.AllowUserToDeleteRows = False
        grdChannel.AllowUserToOrderColumns = True
        grdChannel.AllowUserToResizeColumns = False
        grdChannel.AllowUserToResizeRows = False
    End Sub

End Class
