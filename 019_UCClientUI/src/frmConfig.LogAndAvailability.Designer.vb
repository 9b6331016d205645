Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfig))
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.Panel5.Controls.Add(Me.AboutLogo_NORTL)
        Me.Panel5.Controls.Add(Me.lVersion)
        Me.Panel5.Controls.Add(Me.lProduct)
        Me.Panel5.Controls.Add(Me.Label42)
        Me.Panel5.Location = New System.Drawing.Point(19, 18)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(495, 155)
        Me.Panel5.TabIndex = 64
        '
        'Label111
        '
        Me.Label111.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label111.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label111.Location = New System.Drawing.Point(12, 74)
        Me.Label111.Name = "Label111"
        Me.Label111.Size = New System.Drawing.Size(80, 17)
        Me.Label111.TabIndex = 62
        Me.Label111.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lSubversion
        '
        Me.lSubversion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lSubversion.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lSubversion.Location = New System.Drawing.Point(108, 74)
        Me.lSubversion.Name = "lSubversion"
        Me.lSubversion.Size = New System.Drawing.Size(266, 17)
        Me.lSubversion.TabIndex = 61
        Me.lSubversion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lUpdate
        '
        Me.lUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lUpdate.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lUpdate.Location = New System.Drawing.Point(41, 95)
        Me.lUpdate.Name = "lUpdate"
        Me.lUpdate.Size = New System.Drawing.Size(333, 32)
        Me.lUpdate.TabIndex = 60
        Me.lUpdate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnVerUpdate
        '
        Me.btnVerUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnVerUpdate.Location = New System.Drawing.Point(378, 91)
        Me.btnVerUpdate.Name = "btnVerUpdate"
        Me.btnVerUpdate.Size = New System.Drawing.Size(100, 27)
        Me.btnVerUpdate.TabIndex = 59
        Me.btnVerUpdate.Text = "&Download"
        Me.btnVerUpdate.UseVisualStyleBackColor = True
        Me.btnVerUpdate.Visible = False
        '
        'verUrl
        '
        Me.verUrl.ActiveLinkColor = System.Drawing.Color.Blue
        Me.verUrl.AutoSize = True
        Me.verUrl.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.verUrl.LinkColor = System.Drawing.Color.Blue
        Me.verUrl.Location = New System.Drawing.Point(12, 127)
        Me.verUrl.Name = "verUrl"
        Me.verUrl.Size = New System.Drawing.Size(52, 15)
        Me.verUrl.TabIndex = 57
        Me.verUrl.TabStop = True
        Me.verUrl.Text = "web site"
        Me.verUrl.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'lCopyright
        '
        Me.lCopyright.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lCopyright.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lCopyright.Location = New System.Drawing.Point(184, 122)
        Me.lCopyright.Name = "lCopyright"
        Me.lCopyright.Size = New System.Drawing.Size(297, 21)
        Me.lCopyright.TabIndex = 58
        Me.lCopyright.Text = "Copyright © 2011-2013 - Galnotec Ltd"
        Me.lCopyright.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'AboutLogo_NORTL
        '
        Me.AboutLogo_NORTL.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AboutLogo_NORTL.Image = My.Resources.Resources.LogoSq50
        Me.AboutLogo_NORTL.Location = New System.Drawing.Point(433, 8)
        Me.AboutLogo_NORTL.Name = "AboutLogo_NORTL"
        Me.AboutLogo_NORTL.Size = New System.Drawing.Size(50, 50)
        Me.AboutLogo_NORTL.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.AboutLogo_NORTL.TabIndex = 56
        Me.AboutLogo_NORTL.TabStop = False
        '
        'lVersion
        '
        Me.lVersion.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lVersion.Location = New System.Drawing.Point(108, 52)
        Me.lVersion.Name = "lVersion"
        Me.lVersion.Size = New System.Drawing.Size(258, 21)
        Me.lVersion.TabIndex = 55
        '
        'lProduct
        '
        Me.lProduct.Font = New System.Drawing.Font("Segoe UI", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lProduct.Location = New System.Drawing.Point(10, 12)
        Me.lProduct.Name = "lProduct"
        Me.lProduct.Size = New System.Drawing.Size(371, 32)
        Me.lProduct.TabIndex = 53
        Me.lProduct.Text = "Product name"
        '
        'Label42
        '
        Me.Label42.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(12, 52)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(95, 21)
        Me.Label42.TabIndex = 54
        Me.Label42.Text = "Version:"
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label16.Location = New System.Drawing.Point(18, 178)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(467, 15)
        Me.Label16.TabIndex = 52
        Me.Label16.Text = "File versions"
        '
        'verCopy
        '
        Me.verCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.verCopy.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.verCopy.Image = My.Resources.Resources.Clipboard16
        Me.verCopy.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.verCopy.Location = New System.Drawing.Point(358, 454)
        Me.verCopy.Name = "verCopy"
        Me.verCopy.Size = New System.Drawing.Size(157, 25)
        Me.verCopy.TabIndex = 51
        Me.verCopy.Text = "&Copy to clipboard"
        Me.verCopy.UseVisualStyleBackColor = True
        '
        'verGrid
        '
        Me.verGrid.AllowUserToAddRows = False
        Me.verGrid.AllowUserToDeleteRows = False
        Me.verGrid.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.verGrid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.verGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.verGrid.BackgroundColor = System.Drawing.Color.White
        Me.verGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.verGrid.ColumnHeadersHeight = 25
        Me.verGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.verGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn3, Me.DataGridViewTextBoxColumn7, Me.DataGridViewTextBoxColumn8, Me.DataGridViewTextBoxColumn9})
        Me.verGrid.Location = New System.Drawing.Point(21, 199)
        Me.verGrid.MultiSelect = False
        Me.verGrid.Name = "verGrid"
        Me.verGrid.ReadOnly = True
        Me.verGrid.RowHeadersVisible = False
        Me.verGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.verGrid.Size = New System.Drawing.Size(493, 248)
        Me.verGrid.TabIndex = 50
        '
        'DataGridViewImageColumn3
        '
        Me.DataGridViewImageColumn3.HeaderText = ""
        Me.DataGridViewImageColumn3.Name = "DataGridViewImageColumn3"
        Me.DataGridViewImageColumn3.ReadOnly = True
        Me.DataGridViewImageColumn3.Width = 20
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.ReadOnly = True
        Me.DataGridViewTextBoxColumn7.Width = 150
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.HeaderText = "Version"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.ReadOnly = True
        '
        'DataGridViewTextBoxColumn9
        '
        Me.DataGridViewTextBoxColumn9.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn9.HeaderText = "Token"
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.ReadOnly = True
        '
        'pnlLog
        '
        Me.pnlLog.Controls.Add(Me.btnSupport)
        Me.pnlLog.Controls.Add(Me.logSIP)
        Me.pnlLog.Controls.Add(Me.Label29)
        Me.pnlLog.Controls.Add(Me.logDevices)
        Me.pnlLog.Controls.Add(Me.logCopy)
        Me.pnlLog.Controls.Add(Me.logGrid)
        Me.pnlLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLog.Location = New System.Drawing.Point(0, 0)
        Me.pnlLog.Name = "pnlLog"
        Me.pnlLog.Size = New System.Drawing.Size(528, 495)
        Me.pnlLog.TabIndex = 3
        Me.pnlLog.Visible = False
        '
        'btnSupport
        '
        Me.btnSupport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSupport.BackColor = System.Drawing.Color.White
        Me.btnSupport.Image = CType(resources.GetObject("btnSupport.Image"), System.Drawing.Image)
        Me.btnSupport.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSupport.Location = New System.Drawing.Point(17, 454)
        Me.btnSupport.Name = "btnSupport"
        Me.btnSupport.Size = New System.Drawing.Size(160, 25)
        Me.btnSupport.TabIndex = 61
        Me.btnSupport.Text = "&Remote support"
        Me.btnSupport.UseVisualStyleBackColor = True
        '
        'logSIP
        '
        Me.logSIP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.logSIP.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.logSIP.Image = My.Resources.Resources.Log16
        Me.logSIP.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.logSIP.Location = New System.Drawing.Point(182, 454)
        Me.logSIP.Name = "logSIP"
        Me.logSIP.Size = New System.Drawing.Size(160, 25)
        Me.logSIP.TabIndex = 62
        Me.logSIP.Text = "SI&P log"
        Me.logSIP.UseVisualStyleBackColor = True
        Me.logSIP.Visible = False
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label29.Location = New System.Drawing.Point(13, 12)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(47, 15)
        Me.Label29.TabIndex = 59
        Me.Label29.Text = "Devices"
        '
        'logDevices
        '
        Me.logDevices.AllowUserToAddRows = False
        Me.logDevices.AllowUserToDeleteRows = False
        Me.logDevices.AllowUserToResizeRows = False
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.logDevices.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle2
        Me.logDevices.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.logDevices.BackgroundColor = System.Drawing.Color.White
        Me.logDevices.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.logDevices.ColumnHeadersHeight = 25
        Me.logDevices.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.logDevices.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn5, Me.DataGridViewTextBoxColumn12, Me.DataGridViewTextBoxColumn11, Me.Column11})
        Me.logDevices.Location = New System.Drawing.Point(17, 33)
        Me.logDevices.MultiSelect = False
        Me.logDevices.Name = "logDevices"
        Me.logDevices.ReadOnly = True
        Me.logDevices.RowHeadersVisible = False
        Me.logDevices.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.logDevices.Size = New System.Drawing.Size(498, 145)
        Me.logDevices.TabIndex = 58
        '
        'DataGridViewImageColumn5
        '
        Me.DataGridViewImageColumn5.HeaderText = ""
        Me.DataGridViewImageColumn5.Name = "DataGridViewImageColumn5"
        Me.DataGridViewImageColumn5.ReadOnly = True
        Me.DataGridViewImageColumn5.Width = 20
        '
        'DataGridViewTextBoxColumn12
        '
        Me.DataGridViewTextBoxColumn12.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn12.Name = "DataGridViewTextBoxColumn12"
        Me.DataGridViewTextBoxColumn12.ReadOnly = True
        Me.DataGridViewTextBoxColumn12.Width = 150
        '
        'DataGridViewTextBoxColumn11
        '
        Me.DataGridViewTextBoxColumn11.HeaderText = "Type"
        Me.DataGridViewTextBoxColumn11.Name = "DataGridViewTextBoxColumn11"
        Me.DataGridViewTextBoxColumn11.ReadOnly = True
        Me.DataGridViewTextBoxColumn11.Width = 120
        '
        'Column11
        '
        Me.Column11.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column11.HeaderText = "State"
        Me.Column11.Name = "Column11"
        Me.Column11.ReadOnly = True
        '
        'logCopy
        '
        Me.logCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.logCopy.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.logCopy.Image = My.Resources.Resources.Clipboard16
        Me.logCopy.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.logCopy.Location = New System.Drawing.Point(346, 454)
        Me.logCopy.Name = "logCopy"
        Me.logCopy.Size = New System.Drawing.Size(170, 25)
        Me.logCopy.TabIndex = 63
        Me.logCopy.Text = "&Copy to clipboard"
        Me.logCopy.UseVisualStyleBackColor = True
        '
        'logGrid
        '
        Me.logGrid.AllowUserToAddRows = False
        Me.logGrid.AllowUserToDeleteRows = False
        Me.logGrid.AllowUserToResizeRows = False
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.logGrid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle3
        Me.logGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.logGrid.BackgroundColor = System.Drawing.Color.White
        Me.logGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.logGrid.ColumnHeadersHeight = 25
        Me.logGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.logGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn4, Me.DataGridViewTextBoxColumn4, Me.Column12, Me.DataGridViewTextBoxColumn10})
        Me.logGrid.Location = New System.Drawing.Point(17, 195)
        Me.logGrid.MultiSelect = False
        Me.logGrid.Name = "logGrid"
        Me.logGrid.ReadOnly = True
        Me.logGrid.RowHeadersVisible = False
        Me.logGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.logGrid.Size = New System.Drawing.Size(498, 253)
        Me.logGrid.TabIndex = 60
        '
        'DataGridViewImageColumn4
        '
        Me.DataGridViewImageColumn4.HeaderText = ""
        Me.DataGridViewImageColumn4.Name = "DataGridViewImageColumn4"
        Me.DataGridViewImageColumn4.ReadOnly = True
        Me.DataGridViewImageColumn4.Width = 20
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "Time"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn4.Width = 80
        '
        'Column12
        '
        Me.Column12.HeaderText = "Source"
        Me.Column12.Name = "Column12"
        Me.Column12.ReadOnly = True
        '
        'DataGridViewTextBoxColumn10
        '
        Me.DataGridViewTextBoxColumn10.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn10.HeaderText = "Text"
        Me.DataGridViewTextBoxColumn10.Name = "DataGridViewTextBoxColumn10"
        Me.DataGridViewTextBoxColumn10.ReadOnly = True
        Me.DataGridViewTextBoxColumn10.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'pnlAvailability
        '
        Me.pnlAvailability.Controls.Add(Me.pnlAvailability2)
        Me.pnlAvailability.Controls.Add(Me.pnlAvailOptions)
        Me.pnlAvailability.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlAvailability.Location = New System.Drawing.Point(0, 0)
        Me.pnlAvailability.Name = "pnlAvailability"
        Me.pnlAvailability.Size = New System.Drawing.Size(528, 495)
        Me.pnlAvailability.TabIndex = 68
        Me.pnlAvailability.Visible = False
        '
        'pnlAvailability2
        '
        Me.pnlAvailability2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlAvailability2.Controls.Add(Me.Label108)
        Me.pnlAvailability2.Controls.Add(Me.grdAvailability)
        Me.pnlAvailability2.Location = New System.Drawing.Point(8, 163)
        Me.pnlAvailability2.Name = "pnlAvailability2"
        Me.pnlAvailability2.Size = New System.Drawing.Size(512, 319)
        Me.pnlAvailability2.TabIndex = 77
        '
        'Label108
        '
        Me.Label108.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label108.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label108.Location = New System.Drawing.Point(4, 2)
        Me.Label108.Name = "Label108"
        Me.Label108.Size = New System.Drawing.Size(503, 37)
        Me.Label108.TabIndex = 57
        Me.Label108.Text = "<1> can perform a series of actions when the availability state changes. Configur" & _
            "e the actions in the grid below."
        '
        'grdAvailability
        '
        Me.grdAvailability.AllowUserToAddRows = False
        Me.grdAvailability.AllowUserToDeleteRows = False
        Me.grdAvailability.AllowUserToResizeRows = False
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.grdAvailability.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle4
        Me.grdAvailability.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdAvailability.BackgroundColor = System.Drawing.Color.White
        Me.grdAvailability.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdAvailability.ColumnHeadersHeight = 25
        Me.grdAvailability.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.grdAvailability.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn9, Me.colAvailableState, Me.colAvailableEnter, Me.colButtonEnter, Me.colAvailableExit, Me.colButtonExit})
        Me.grdAvailability.Location = New System.Drawing.Point(4, 45)
        Me.grdAvailability.MultiSelect = False
        Me.grdAvailability.Name = "grdAvailability"
        Me.grdAvailability.ReadOnly = True
        Me.grdAvailability.RowHeadersVisible = False
        Me.grdAvailability.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdAvailability.Size = New System.Drawing.Size(503, 268)
        Me.grdAvailability.TabIndex = 55
        '
        'DataGridViewImageColumn9
        '
        Me.DataGridViewImageColumn9.HeaderText = ""
        Me.DataGridViewImageColumn9.Name = "DataGridViewImageColumn9"
        Me.DataGridViewImageColumn9.ReadOnly = True
        Me.DataGridViewImageColumn9.Width = 24
        '
        'colAvailableState
        '
        Me.colAvailableState.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colAvailableState.HeaderText = "State"
        Me.colAvailableState.Name = "colAvailableState"
        Me.colAvailableState.ReadOnly = True
        '
        'colAvailableEnter
        '
        Me.colAvailableEnter.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colAvailableEnter.HeaderText = "On enter"
        Me.colAvailableEnter.Name = "colAvailableEnter"
        Me.colAvailableEnter.ReadOnly = True
        '
        'colButtonEnter
        '
        Me.colButtonEnter.HeaderText = ""
        Me.colButtonEnter.Name = "colButtonEnter"
        Me.colButtonEnter.ReadOnly = True
        Me.colButtonEnter.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colButtonEnter.Text = "..."
        Me.colButtonEnter.UseColumnTextForButtonValue = True
        Me.colButtonEnter.Width = 20
        '
        'colAvailableExit
        '
        Me.colAvailableExit.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colAvailableExit.HeaderText = "On exit"
        Me.colAvailableExit.Name = "colAvailableExit"
        Me.colAvailableExit.ReadOnly = True
        '
        'colButtonExit
        '
        Me.colButtonExit.HeaderText = ""
        Me.colButtonExit.Name = "colButtonExit"
        Me.colButtonExit.ReadOnly = True
        Me.colButtonExit.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colButtonExit.Text = "..."
        Me.colButtonExit.UseColumnTextForButtonValue = True
        Me.colButtonExit.Width = 20
        '
        'pnlAvailOptions
        '
        Me.pnlAvailOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlAvailOptions.Controls.Add(Me.pnlHandset)
        Me.pnlAvailOptions.Controls.Add(Me.pnlBusylight)
        Me.pnlAvailOptions.Controls.Add(Me.pnlLync)
        Me.pnlAvailOptions.Location = New System.Drawing.Point(8, 6)
        Me.pnlAvailOptions.Name = "pnlAvailOptions"
        Me.pnlAvailOptions.Size = New System.Drawing.Size(512, 220)
        Me.pnlAvailOptions.TabIndex = 76
        '
        'pnlHandset
        '
        Me.pnlHandset.Controls.Add(Me.Label119)
        Me.pnlHandset.Controls.Add(Me.setPbxAvailability)
        Me.pnlHandset.Controls.Add(Me.Label120)
        Me.pnlHandset.Controls.Add(Me.Label121)
        Me.pnlHandset.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHandset.Location = New System.Drawing.Point(0, 146)
        Me.pnlHandset.Name = "pnlHandset"
        Me.pnlHandset.Size = New System.Drawing.Size(512, 73)
        Me.pnlHandset.TabIndex = 76
        '
        'Label119
        '
        Me.Label119.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label119.Image = CType(resources.GetObject("Label119.Image"), System.Drawing.Image)
        Me.Label119.Location = New System.Drawing.Point(8, 29)
        Me.Label119.Name = "Label119"
        Me.Label119.Size = New System.Drawing.Size(24, 24)
        Me.Label119.TabIndex = 70
        '
        'setPbxAvailability
        '
        Me.setPbxAvailability.AutoSize = True
        Me.setPbxAvailability.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setPbxAvailability.Location = New System.Drawing.Point(64, 33)
        Me.setPbxAvailability.Name = "setPbxAvailability"
        Me.setPbxAvailability.Size = New System.Drawing.Size(279, 19)
        Me.setPbxAvailability.TabIndex = 65
        Me.setPbxAvailability.Text = "Update availability on the display of the handset"
        Me.setPbxAvailability.UseVisualStyleBackColor = True
        '
        'Label120
        '
        Me.Label120.AutoSize = True
        Me.Label120.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label120.Location = New System.Drawing.Point(4, 4)
        Me.Label120.Name = "Label120"
        Me.Label120.Size = New System.Drawing.Size(149, 15)
        Me.Label120.TabIndex = 66
        Me.Label120.Text = "Update handset availability"
        '
        'Label121
        '
        Me.Label121.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label121.BackColor = System.Drawing.Color.Silver
        Me.Label121.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label121.Location = New System.Drawing.Point(4, 64)
        Me.Label121.Name = "Label121"
        Me.Label121.Size = New System.Drawing.Size(503, 1)
        Me.Label121.TabIndex = 51
        '
        'pnlBusylight
        '
        Me.pnlBusylight.Controls.Add(Me.lBusyLight)
        Me.pnlBusylight.Controls.Add(Me.Label104)
        Me.pnlBusylight.Controls.Add(Me.Label100)
        Me.pnlBusylight.Controls.Add(Me.Label101)
        Me.pnlBusylight.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlBusylight.Location = New System.Drawing.Point(0, 73)
        Me.pnlBusylight.Name = "pnlBusylight"
        Me.pnlBusylight.Size = New System.Drawing.Size(512, 73)
        Me.pnlBusylight.TabIndex = 75
        '
        'lBusyLight
        '
        Me.lBusyLight.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lBusyLight.Location = New System.Drawing.Point(62, 34)
        Me.lBusyLight.Name = "lBusyLight"
        Me.lBusyLight.Size = New System.Drawing.Size(399, 15)
        Me.lBusyLight.TabIndex = 71
        Me.lBusyLight.Text = "Status:"
        '
        'Label104
        '
        Me.Label104.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label104.Image = CType(resources.GetObject("Label104.Image"), System.Drawing.Image)
        Me.Label104.Location = New System.Drawing.Point(8, 29)
        Me.Label104.Name = "Label104"
        Me.Label104.Size = New System.Drawing.Size(24, 24)
        Me.Label104.TabIndex = 70
        '
        'Label100
        '
        Me.Label100.AutoSize = True
        Me.Label100.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label100.Location = New System.Drawing.Point(4, 4)
        Me.Label100.Name = "Label100"
        Me.Label100.Size = New System.Drawing.Size(59, 15)
        Me.Label100.TabIndex = 66
        Me.Label100.Text = "BusyLight"
        '
        'Label101
        '
        Me.Label101.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label101.BackColor = System.Drawing.Color.Silver
        Me.Label101.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label101.Location = New System.Drawing.Point(4, 64)
        Me.Label101.Name = "Label101"
        Me.Label101.Size = New System.Drawing.Size(503, 1)
        Me.Label101.TabIndex = 51
        '
        'pnlLync
        '
        Me.pnlLync.Controls.Add(Me.Label102)
        Me.pnlLync.Controls.Add(Me.SetLyncExperimental)
        Me.pnlLync.Controls.Add(Me.setLync)
        Me.pnlLync.Controls.Add(Me.Label24)
        Me.pnlLync.Controls.Add(Me.Label63)
        Me.pnlLync.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlLync.Location = New System.Drawing.Point(0, 0)
        Me.pnlLync.Name = "pnlLync"
        Me.pnlLync.Size = New System.Drawing.Size(512, 73)
        Me.pnlLync.TabIndex = 73
        '
        'Label102
        '
        Me.Label102.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label102.Image = CType(resources.GetObject("Label102.Image"), System.Drawing.Image)
        Me.Label102.Location = New System.Drawing.Point(8, 29)
        Me.Label102.Name = "Label102"
        Me.Label102.Size = New System.Drawing.Size(24, 24)
        Me.Label102.TabIndex = 68
        '
        'SetLyncExperimental
        '
        Me.SetLyncExperimental.AutoSize = True
        Me.SetLyncExperimental.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.SetLyncExperimental.Location = New System.Drawing.Point(287, 33)
        Me.SetLyncExperimental.Name = "SetLyncExperimental"
        Me.SetLyncExperimental.Size = New System.Drawing.Size(94, 19)
        Me.SetLyncExperimental.TabIndex = 67
        Me.SetLyncExperimental.Text = "Experimental"
        Me.SetLyncExperimental.UseVisualStyleBackColor = True
        Me.SetLyncExperimental.Visible = False
        '
        'setLync
        '
        Me.setLync.AutoSize = True
        Me.setLync.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setLync.Location = New System.Drawing.Point(64, 33)
        Me.setLync.Name = "setLync"
        Me.setLync.Size = New System.Drawing.Size(273, 19)
        Me.setLync.TabIndex = 65
        Me.setLync.Text = "Update Skype For Business state when on a call"
        Me.setLync.UseVisualStyleBackColor = True
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label24.Location = New System.Drawing.Point(4, 4)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(106, 15)
        Me.Label24.TabIndex = 66
        Me.Label24.Text = "Skype For Business"
        '
        'Label63
        '
        Me.Label63.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label63.BackColor = System.Drawing.Color.Silver
        Me.Label63.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label63.Location = New System.Drawing.Point(4, 64)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(503, 1)
        Me.Label63.TabIndex = 51
        '
        'pnlTriggers
        '
        Me.pnlTriggers.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTriggers.Controls.Add(Me.pnlTriggers2)
        Me.pnlTriggers.Location = New System.Drawing.Point(0, 0)
        Me.pnlTriggers.Name = "pnlTriggers"
        Me.pnlTriggers.Size = New System.Drawing.Size(528, 495)
        Me.pnlTriggers.TabIndex = 69
        Me.pnlTriggers.Visible = False
        '
        'pnlTriggers2
        '
        Me.pnlTriggers2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTriggers2.AutoScroll = True
        Me.pnlTriggers2.Controls.Add(Me.pnlOfficePresence)
        Me.pnlTriggers2.Controls.Add(Me.pnlCalendar)
        Me.pnlTriggers2.Controls.Add(Me.Panel16)
        Me.pnlTriggers2.Controls.Add(Me.Panel15)
        Me.pnlTriggers2.Controls.Add(Me.pnlMeeting)
        Me.pnlTriggers2.Controls.Add(Me.pnlCommPilot)
        Me.pnlTriggers2.Location = New System.Drawing.Point(8, 6)
        Me.pnlTriggers2.Name = "pnlTriggers2"
        Me.pnlTriggers2.Size = New System.Drawing.Size(512, 476)
        Me.pnlTriggers2.TabIndex = 76
        '
        'pnlOfficePresence
        '
        Me.pnlOfficePresence.Controls.Add(Me.Label122)
        Me.pnlOfficePresence.Controls.Add(Me.setOfficePresence)
        Me.pnlOfficePresence.Controls.Add(Me.Label123)
        Me.pnlOfficePresence.Controls.Add(Me.Label124)
        Me.pnlOfficePresence.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlOfficePresence.Location = New System.Drawing.Point(0, 340)
        Me.pnlOfficePresence.Name = "pnlOfficePresence"
        Me.pnlOfficePresence.Size = New System.Drawing.Size(512, 73)
        Me.pnlOfficePresence.TabIndex = 77
        '
        'Label122
        '
        Me.Label122.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label122.Image = CType(resources.GetObject("Label122.Image"), System.Drawing.Image)
        Me.Label122.Location = New System.Drawing.Point(8, 29)
        Me.Label122.Name = "Label122"
        Me.Label122.Size = New System.Drawing.Size(24, 24)
        Me.Label122.TabIndex = 70
        '
        'setOfficePresence
        '
        Me.setOfficePresence.AutoSize = True
        Me.setOfficePresence.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setOfficePresence.Location = New System.Drawing.Point(64, 33)
        Me.setOfficePresence.Name = "setOfficePresence"
        Me.setOfficePresence.Size = New System.Drawing.Size(187, 19)
        Me.setOfficePresence.TabIndex = 65
        Me.setOfficePresence.Text = "Display other users' availability"
        Me.setOfficePresence.UseVisualStyleBackColor = True
        '
        'Label123
        '
        Me.Label123.AutoSize = True
        Me.Label123.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label123.Location = New System.Drawing.Point(4, 4)
        Me.Label123.Name = "Label123"
        Me.Label123.Size = New System.Drawing.Size(143, 15)
        Me.Label123.TabIndex = 66
        Me.Label123.Text = "Microsoft Office presence"
        '
        'Label124
        '
        Me.Label124.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label124.BackColor = System.Drawing.Color.Silver
        Me.Label124.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label124.Location = New System.Drawing.Point(4, 64)
        Me.Label124.Name = "Label124"
        Me.Label124.Size = New System.Drawing.Size(503, 1)
        Me.Label124.TabIndex = 51
        '
        'pnlCalendar
        '
        Me.pnlCalendar.Controls.Add(Me.setCalendarSubject)
        Me.pnlCalendar.Controls.Add(Me.picCalendar)
        Me.pnlCalendar.Controls.Add(Me.setCalendarAvailability)
        Me.pnlCalendar.Controls.Add(Me.lCalendar)
        Me.pnlCalendar.Controls.Add(Me.Label129)
        Me.pnlCalendar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlCalendar.Location = New System.Drawing.Point(0, 252)
        Me.pnlCalendar.Name = "pnlCalendar"
        Me.pnlCalendar.Size = New System.Drawing.Size(512, 88)
        Me.pnlCalendar.TabIndex = 74
        '
        'setCalendarSubject
        '
        Me.setCalendarSubject.AutoSize = True
        Me.setCalendarSubject.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setCalendarSubject.Location = New System.Drawing.Point(64, 55)
        Me.setCalendarSubject.Name = "setCalendarSubject"
        Me.setCalendarSubject.Size = New System.Drawing.Size(235, 19)
        Me.setCalendarSubject.TabIndex = 70
        Me.setCalendarSubject.Text = "Publish meeting subject as absence text"
        Me.setCalendarSubject.UseVisualStyleBackColor = True
        '
        'picCalendar
        '
        Me.picCalendar.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.picCalendar.Image = CType(resources.GetObject("picCalendar.Image"), System.Drawing.Image)
        Me.picCalendar.Location = New System.Drawing.Point(8, 32)
        Me.picCalendar.Name = "picCalendar"
        Me.picCalendar.Size = New System.Drawing.Size(24, 24)
        Me.picCalendar.TabIndex = 69
        '
        'setCalendarAvailability
        '
        Me.setCalendarAvailability.AutoSize = True
        Me.setCalendarAvailability.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setCalendarAvailability.Location = New System.Drawing.Point(64, 33)
        Me.setCalendarAvailability.Name = "setCalendarAvailability"
        Me.setCalendarAvailability.Size = New System.Drawing.Size(274, 19)
        Me.setCalendarAvailability.TabIndex = 67
        Me.setCalendarAvailability.Text = "Use calendar information to change availability"
        Me.setCalendarAvailability.UseVisualStyleBackColor = True
        '
        'lCalendar
        '
        Me.lCalendar.AutoSize = True
        Me.lCalendar.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lCalendar.Location = New System.Drawing.Point(4, 4)
        Me.lCalendar.Name = "lCalendar"
        Me.lCalendar.Size = New System.Drawing.Size(115, 15)
        Me.lCalendar.TabIndex = 66
        Me.lCalendar.Text = "Calendar integration"
        '
        'Label129
        '
        Me.Label129.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label129.BackColor = System.Drawing.Color.Silver
        Me.Label129.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label129.Location = New System.Drawing.Point(4, 79)
        Me.Label129.Name = "Label129"
        Me.Label129.Size = New System.Drawing.Size(503, 1)
        Me.Label129.TabIndex = 51
        '
        'Panel16
        '
        Me.Panel16.Controls.Add(Me.setLockedState)
        Me.Panel16.Controls.Add(Me.picLocked)
        Me.Panel16.Controls.Add(Me.lLocked)
        Me.Panel16.Controls.Add(Me.Label116)
        Me.Panel16.Controls.Add(Me.Label118)
        Me.Panel16.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel16.Location = New System.Drawing.Point(0, 179)
        Me.Panel16.Name = "Panel16"
        Me.Panel16.Size = New System.Drawing.Size(512, 73)
        Me.Panel16.TabIndex = 76
        '
        'setLockedState
        '
        Me.setLockedState.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setLockedState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.setLockedState.FormattingEnabled = True
        Me.setLockedState.Location = New System.Drawing.Point(337, 29)
        Me.setLockedState.Name = "setLockedState"
        Me.setLockedState.Size = New System.Drawing.Size(164, 23)
        Me.setLockedState.TabIndex = 71
        '
        'picLocked
        '
        Me.picLocked.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.picLocked.Image = CType(resources.GetObject("picLocked.Image"), System.Drawing.Image)
        Me.picLocked.Location = New System.Drawing.Point(8, 29)
        Me.picLocked.Name = "picLocked"
        Me.picLocked.Size = New System.Drawing.Size(24, 24)
        Me.picLocked.TabIndex = 69
        '
        'lLocked
        '
        Me.lLocked.AutoSize = True
        Me.lLocked.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lLocked.Location = New System.Drawing.Point(4, 4)
        Me.lLocked.Name = "lLocked"
        Me.lLocked.Size = New System.Drawing.Size(100, 15)
        Me.lLocked.TabIndex = 66
        Me.lLocked.Text = "Locked computer"
        '
        'Label116
        '
        Me.Label116.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label116.BackColor = System.Drawing.Color.Silver
        Me.Label116.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label116.Location = New System.Drawing.Point(4, 64)
        Me.Label116.Name = "Label116"
        Me.Label116.Size = New System.Drawing.Size(503, 1)
        Me.Label116.TabIndex = 51
        '
        'Label118
        '
        Me.Label118.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label118.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label118.Location = New System.Drawing.Point(62, 25)
        Me.Label118.Name = "Label118"
        Me.Label118.Size = New System.Drawing.Size(274, 36)
        Me.Label118.TabIndex = 70
        Me.Label118.Text = "Availability state to select when screen is locked:"
        Me.Label118.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel15
        '
        Me.Panel15.Controls.Add(Me.setInactivityTime)
        Me.Panel15.Controls.Add(Me.Label117)
        Me.Panel15.Controls.Add(Me.picInactivity)
        Me.Panel15.Controls.Add(Me.lInactivity)
        Me.Panel15.Controls.Add(Me.Label113)
        Me.Panel15.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel15.Location = New System.Drawing.Point(0, 106)
        Me.Panel15.Name = "Panel15"
        Me.Panel15.Size = New System.Drawing.Size(512, 73)
        Me.Panel15.TabIndex = 75
        '
        'setInactivityTime
        '
        Me.setInactivityTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setInactivityTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.setInactivityTime.FormattingEnabled = True
        Me.setInactivityTime.Location = New System.Drawing.Point(338, 30)
        Me.setInactivityTime.Name = "setInactivityTime"
        Me.setInactivityTime.Size = New System.Drawing.Size(163, 23)
        Me.setInactivityTime.TabIndex = 69
        '
        'Label117
        '
        Me.Label117.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label117.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label117.Location = New System.Drawing.Point(62, 25)
        Me.Label117.Name = "Label117"
        Me.Label117.Size = New System.Drawing.Size(278, 36)
        Me.Label117.TabIndex = 68
        Me.Label117.Text = "Detect no activity on keyboard/mouse after:"
        Me.Label117.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'picInactivity
        '
        Me.picInactivity.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.picInactivity.Image = CType(resources.GetObject("picInactivity.Image"), System.Drawing.Image)
        Me.picInactivity.Location = New System.Drawing.Point(8, 29)
        Me.picInactivity.Name = "picInactivity"
        Me.picInactivity.Size = New System.Drawing.Size(24, 24)
        Me.picInactivity.TabIndex = 69
        '
        'lInactivity
        '
        Me.lInactivity.AutoSize = True
        Me.lInactivity.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lInactivity.Location = New System.Drawing.Point(4, 4)
        Me.lInactivity.Name = "lInactivity"
        Me.lInactivity.Size = New System.Drawing.Size(108, 15)
        Me.lInactivity.TabIndex = 66
        Me.lInactivity.Text = "Inactivity detection"
        '
        'Label113
        '
        Me.Label113.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label113.BackColor = System.Drawing.Color.Silver
        Me.Label113.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label113.Location = New System.Drawing.Point(4, 64)
        Me.Label113.Name = "Label113"
        Me.Label113.Size = New System.Drawing.Size(503, 1)
        Me.Label113.TabIndex = 51
        '
        'pnlMeeting
        '
        Me.pnlMeeting.Controls.Add(Me.setMeetingState)
        Me.pnlMeeting.Controls.Add(Me.picMeeting)
        Me.pnlMeeting.Controls.Add(Me.setMeetingDetect)
        Me.pnlMeeting.Controls.Add(Me.lMeeting)
        Me.pnlMeeting.Controls.Add(Me.Label99)
        Me.pnlMeeting.Controls.Add(Me.lsetMeetingState)
        Me.pnlMeeting.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMeeting.Location = New System.Drawing.Point(0, 33)
        Me.pnlMeeting.Name = "pnlMeeting"
        Me.pnlMeeting.Size = New System.Drawing.Size(512, 73)
        Me.pnlMeeting.TabIndex = 74
        '
        'setMeetingState
        '
        Me.setMeetingState.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setMeetingState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.setMeetingState.FormattingEnabled = True
        Me.setMeetingState.Location = New System.Drawing.Point(337, 29)
        Me.setMeetingState.Name = "setMeetingState"
        Me.setMeetingState.Size = New System.Drawing.Size(164, 23)
        Me.setMeetingState.TabIndex = 72
        Me.setMeetingState.Visible = False
        '
        'picMeeting
        '
        Me.picMeeting.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.picMeeting.Image = CType(resources.GetObject("picMeeting.Image"), System.Drawing.Image)
        Me.picMeeting.Location = New System.Drawing.Point(8, 29)
        Me.picMeeting.Name = "picMeeting"
        Me.picMeeting.Size = New System.Drawing.Size(24, 24)
        Me.picMeeting.TabIndex = 69
        '
        'setMeetingDetect
        '
        Me.setMeetingDetect.AutoSize = True
        Me.setMeetingDetect.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setMeetingDetect.Location = New System.Drawing.Point(64, 33)
        Me.setMeetingDetect.Name = "setMeetingDetect"
        Me.setMeetingDetect.Size = New System.Drawing.Size(155, 19)
        Me.setMeetingDetect.TabIndex = 67
        Me.setMeetingDetect.Text = "Detect meeting software"
        Me.setMeetingDetect.UseVisualStyleBackColor = True
        '
        'lMeeting
        '
        Me.lMeeting.AutoSize = True
        Me.lMeeting.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lMeeting.Location = New System.Drawing.Point(4, 4)
        Me.lMeeting.Name = "lMeeting"
        Me.lMeeting.Size = New System.Drawing.Size(142, 15)
        Me.lMeeting.TabIndex = 66
        Me.lMeeting.Text = "Online meeting detection"
        '
        'Label99
        '
        Me.Label99.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label99.BackColor = System.Drawing.Color.Silver
        Me.Label99.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label99.Location = New System.Drawing.Point(4, 64)
        Me.Label99.Name = "Label99"
        Me.Label99.Size = New System.Drawing.Size(503, 1)
        Me.Label99.TabIndex = 51
        '
        'lsetMeetingState
        '
        Me.lsetMeetingState.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lsetMeetingState.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lsetMeetingState.Location = New System.Drawing.Point(62, 25)
        Me.lsetMeetingState.Name = "lsetMeetingState"
        Me.lsetMeetingState.Size = New System.Drawing.Size(274, 36)
        Me.lsetMeetingState.TabIndex = 73
        Me.lsetMeetingState.Text = "Availability state to select when meeting is detected:"
        Me.lsetMeetingState.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lsetMeetingState.Visible = False
        '
        'pnlCommPilot
        '
        Me.pnlCommPilot.BackColor = System.Drawing.Color.Transparent
        Me.pnlCommPilot.Controls.Add(Me.Panel9)
        Me.pnlCommPilot.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlCommPilot.Location = New System.Drawing.Point(0, 0)
        Me.pnlCommPilot.Name = "pnlCommPilot"
        Me.pnlCommPilot.Size = New System.Drawing.Size(512, 33)
        Me.pnlCommPilot.TabIndex = 78
        Me.pnlCommPilot.Visible = False
        '
        'Panel9
        '
        Me.Panel9.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Panel9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel9.Controls.Add(Me.Label97)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel9.Location = New System.Drawing.Point(0, 0)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(512, 27)
        Me.Panel9.TabIndex = 79
        '
        'Label97
        '
        Me.Label97.AutoSize = True
        Me.Label97.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label97.Location = New System.Drawing.Point(4, 4)
        Me.Label97.Name = "Label97"
        Me.Label97.Size = New System.Drawing.Size(394, 17)
        Me.Label97.TabIndex = 66
        Me.Label97.Text = "Some of these settings apply to CommPilot Express users only"
        '
        'pnlRecording
        '
        Me.pnlRecording.AutoScroll = True
        Me.pnlRecording.Controls.Add(Me.setRecExport)
        Me.pnlRecording.Controls.Add(Me.Label47)
        Me.pnlRecording.Controls.Add(Me.Label49)
        Me.pnlRecording.Controls.Add(Me.Label50)
        Me.pnlRecording.Controls.Add(Me.setRecResumeDelay)
        Me.pnlRecording.Controls.Add(Me.Label51)
        Me.pnlRecording.Controls.Add(Me.Label52)
        Me.pnlRecording.Controls.Add(Me.Label53)
        Me.pnlRecording.Controls.Add(Me.Label57)
        Me.pnlRecording.Controls.Add(Me.grdRecording)
        Me.pnlRecording.Controls.Add(Me.setRecImport)
        Me.pnlRecording.Controls.Add(Me.setRecEdit)
        Me.pnlRecording.Controls.Add(Me.setRecDelete)
        Me.pnlRecording.Controls.Add(Me.setRecAdd)
        Me.pnlRecording.Controls.Add(Me.setRecEnable)
        Me.pnlRecording.Controls.Add(Me.setRecMute)
        Me.pnlRecording.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRecording.Location = New System.Drawing.Point(0, 0)
        Me.pnlRecording.Name = "pnlRecording"
        Me.pnlRecording.Size = New System.Drawing.Size(528, 495)
        Me.pnlRecording.TabIndex = 10
        Me.pnlRecording.Visible = False
        '
        'setRecExport
        '
        Me.setRecExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setRecExport.Enabled = False
        Me.setRecExport.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setRecExport.Image = My.Resources.Resources.Export16
        Me.setRecExport.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.setRecExport.Location = New System.Drawing.Point(418, 270)
        Me.setRecExport.Name = "setRecExport"
        Me.setRecExport.Size = New System.Drawing.Size(100, 24)
        Me.setRecExport.TabIndex = 54
        Me.setRecExport.Text = "E&xport"
        Me.setRecExport.UseVisualStyleBackColor = True
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(52, 343)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(0, 15)
        Me.Label47.TabIndex = 62
        '
        'Label49
        '
        Me.Label49.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label49.AutoSize = True
        Me.Label49.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label49.Location = New System.Drawing.Point(233, 353)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(50, 15)
        Me.Label49.TabIndex = 58
        Me.Label49.Text = "seconds"
        '
        'Label50
        '
        Me.Label50.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label50.AutoSize = True
        Me.Label50.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label50.Location = New System.Drawing.Point(46, 353)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(67, 15)
        Me.Label50.TabIndex = 56
        Me.Label50.Text = "After &delay:"
        '
        'setRecResumeDelay
        '
        Me.setRecResumeDelay.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.setRecResumeDelay.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setRecResumeDelay.Location = New System.Drawing.Point(175, 350)
        Me.setRecResumeDelay.Name = "setRecResumeDelay"
        Me.setRecResumeDelay.Size = New System.Drawing.Size(53, 23)
        Me.setRecResumeDelay.TabIndex = 57
        '
        'Label51
        '
        Me.Label51.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label51.AutoSize = True
        Me.Label51.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label51.Location = New System.Drawing.Point(14, 330)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(103, 15)
        Me.Label51.TabIndex = 55
        Me.Label51.Text = "Resume recording"
        '
        'Label52
        '
        Me.Label52.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    End Sub

End Class
