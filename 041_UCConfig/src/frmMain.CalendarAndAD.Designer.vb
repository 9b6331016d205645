Partial Class frmMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Label112.Name = "Label112"
        Label112.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label112.Size = New System.Drawing.Size(40, 16)
        Label112.TabIndex = 138
        Label112.Text = "Status:"
        '
        'onlineStatus
        '
        onlineStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        onlineStatus.Location = New System.Drawing.Point(122, 105)
        onlineStatus.Name = "onlineStatus"
        onlineStatus.ReadOnly = True
        onlineStatus.Size = New System.Drawing.Size(363, 20)
        onlineStatus.TabIndex = 139
        '
        'onlineActivate
        '
        onlineActivate.AutoSize = True
        onlineActivate.Location = New System.Drawing.Point(122, 131)
        onlineActivate.Name = "onlineActivate"
        onlineActivate.Size = New System.Drawing.Size(136, 17)
        onlineActivate.TabIndex = 137
        onlineActivate.Text = "Enable &Online Services"
        onlineActivate.UseVisualStyleBackColor = True
        '
        'Label116
        '
        Label116.AutoSize = True
        Label116.BackColor = System.Drawing.Color.Transparent
        Label116.Cursor = System.Windows.Forms.Cursors.Default
        Label116.ForeColor = System.Drawing.SystemColors.WindowText
        Label116.Location = New System.Drawing.Point(8, 129)
        Label116.Name = "Label116"
        Label116.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label116.RightToLeft = System.Windows.Forms.RightToLeft.No
        Label116.Size = New System.Drawing.Size(46, 16)
        Label116.TabIndex = 136
        Label116.Text = "Service:"
        '
        'onlineButtons
        '
        onlineButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        onlineButtons.ColumnCount = 2
        onlineButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        onlineButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        onlineButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        onlineButtons.Controls.Add(onlineSave, 0, 0)
        onlineButtons.Controls.Add(onlineCancel, 1, 0)
        onlineButtons.Enabled = False
        onlineButtons.Location = New System.Drawing.Point(304, 524)
        onlineButtons.Name = "onlineButtons"
        onlineButtons.RowCount = 1
        onlineButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        onlineButtons.Size = New System.Drawing.Size(180, 25)
        onlineButtons.TabIndex = 106
        '
        'onlineSave
        '
        onlineSave.Dock = System.Windows.Forms.DockStyle.Fill
        onlineSave.Image = CType(resources.GetObject("onlineSave.Image"), System.Drawing.Image)
        onlineSave.Location = New System.Drawing.Point(0, 0)
        onlineSave.Margin = New System.Windows.Forms.Padding(0)
        onlineSave.Name = "onlineSave"
        onlineSave.Size = New System.Drawing.Size(90, 25)
        onlineSave.TabIndex = 150
        onlineSave.Text = "&Save"
        onlineSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'onlineCancel
        '
        onlineCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        onlineCancel.Dock = System.Windows.Forms.DockStyle.Fill
        onlineCancel.Image = CType(resources.GetObject("onlineCancel.Image"), System.Drawing.Image)
        onlineCancel.Location = New System.Drawing.Point(90, 0)
        onlineCancel.Margin = New System.Windows.Forms.Padding(0)
        onlineCancel.Name = "onlineCancel"
        onlineCancel.Size = New System.Drawing.Size(90, 25)
        onlineCancel.TabIndex = 149
        onlineCancel.Text = "Cancel"
        onlineCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'Label124
        '
        Label124.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label124.Image = CType(resources.GetObject("Label124.Image"), System.Drawing.Image)
        Label124.Location = New System.Drawing.Point(455, 11)
        Label124.Name = "Label124"
        Label124.Size = New System.Drawing.Size(32, 32)
        Label124.TabIndex = 31
        '
        'Label125
        '
        Label125.AutoSize = True
        Label125.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label125.Location = New System.Drawing.Point(7, 17)
        Label125.Name = "Label125"
        Label125.Size = New System.Drawing.Size(128, 21)
        Label125.TabIndex = 30
        Label125.Text = "Online Services"
        '
        'pnlCalendar
        '
        pnlCalendar.Controls.Add(Label190)
        pnlCalendar.Controls.Add(excUsername)
        pnlCalendar.Controls.Add(calStatus)
        pnlCalendar.Controls.Add(calForceNow)
        pnlCalendar.Controls.Add(Label180)
        pnlCalendar.Controls.Add(calLog)
        pnlCalendar.Controls.Add(calButtons)
        pnlCalendar.Controls.Add(excPassword)
        pnlCalendar.Controls.Add(Label181)
        pnlCalendar.Controls.Add(Label184)
        pnlCalendar.Controls.Add(excServer)
        pnlCalendar.Controls.Add(Label185)
        pnlCalendar.Controls.Add(excActivate)
        pnlCalendar.Controls.Add(Label186)
        pnlCalendar.Controls.Add(Label187)
        pnlCalendar.Controls.Add(Label188)
        pnlCalendar.Controls.Add(Label194)
        pnlCalendar.Controls.Add(Label195)
        pnlCalendar.Dock = System.Windows.Forms.DockStyle.Fill
        pnlCalendar.Location = New System.Drawing.Point(0, 0)
        pnlCalendar.Name = "pnlCalendar"
        pnlCalendar.Padding = New System.Windows.Forms.Padding(5)
        pnlCalendar.Size = New System.Drawing.Size(496, 558)
        pnlCalendar.TabIndex = 23
        pnlCalendar.Visible = False
        '
        'Label190
        '
        Label190.AutoSize = True
        Label190.Location = New System.Drawing.Point(8, 162)
        Label190.Name = "Label190"
        Label190.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label190.Size = New System.Drawing.Size(40, 16)
        Label190.TabIndex = 114
        Label190.Text = "Status:"
        '
        'excUsername
        '
        excUsername.Location = New System.Drawing.Point(123, 210)
        excUsername.Name = "excUsername"
        excUsername.Size = New System.Drawing.Size(149, 20)
        excUsername.TabIndex = 115
        '
        'calStatus
        '
        calStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        calStatus.Location = New System.Drawing.Point(123, 162)
        calStatus.Name = "calStatus"
        calStatus.ReadOnly = True
        calStatus.Size = New System.Drawing.Size(362, 20)
        calStatus.TabIndex = 115
        '
        'calForceNow
        '
        calForceNow.Location = New System.Drawing.Point(304, 132)
        calForceNow.Name = "calForceNow"
        calForceNow.Size = New System.Drawing.Size(102, 23)
        calForceNow.TabIndex = 111
        calForceNow.Text = "&Force now"
        calForceNow.UseVisualStyleBackColor = True
        '
        'Label180
        '
        Label180.AutoSize = True
        Label180.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label180.Location = New System.Drawing.Point(8, 349)
        Label180.Name = "Label180"
        Label180.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label180.Size = New System.Drawing.Size(28, 16)
        Label180.TabIndex = 116
        Label180.Text = "Log:"
        '
        'calLog
        '
        calLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        calLog.FormattingEnabled = True
        calLog.IntegralHeight = False
        calLog.Location = New System.Drawing.Point(123, 347)
        calLog.Name = "calLog"
        calLog.Size = New System.Drawing.Size(362, 168)
        calLog.TabIndex = 117
        '
        'calButtons
        '
        calButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        calButtons.ColumnCount = 2
        calButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        calButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        calButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        calButtons.Controls.Add(calSave, 0, 0)
        calButtons.Controls.Add(calCancel, 1, 0)
        calButtons.Location = New System.Drawing.Point(304, 524)
        calButtons.Name = "calButtons"
        calButtons.RowCount = 1
        calButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        calButtons.Size = New System.Drawing.Size(180, 25)
        calButtons.TabIndex = 144
        '
        'calSave
        '
        calSave.Dock = System.Windows.Forms.DockStyle.Fill
        calSave.Image = CType(resources.GetObject("calSave.Image"), System.Drawing.Image)
        calSave.Location = New System.Drawing.Point(0, 0)
        calSave.Margin = New System.Windows.Forms.Padding(0)
        calSave.Name = "calSave"
        calSave.Size = New System.Drawing.Size(90, 25)
        calSave.TabIndex = 116
        calSave.Text = "&Save"
        calSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'calCancel
        '
        calCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        calCancel.Dock = System.Windows.Forms.DockStyle.Fill
        calCancel.Image = CType(resources.GetObject("calCancel.Image"), System.Drawing.Image)
        calCancel.Location = New System.Drawing.Point(90, 0)
        calCancel.Margin = New System.Windows.Forms.Padding(0)
        calCancel.Name = "calCancel"
        calCancel.Size = New System.Drawing.Size(90, 25)
        calCancel.TabIndex = 117
        calCancel.Text = "Cancel"
        calCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'excPassword
        '
        excPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        excPassword.Location = New System.Drawing.Point(360, 210)
        excPassword.Name = "excPassword"
        excPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        excPassword.Size = New System.Drawing.Size(125, 20)
        excPassword.TabIndex = 117
        excPassword.UseSystemPasswordChar = True
        '
        'Label181
        '
        Label181.Location = New System.Drawing.Point(251, 210)
        Label181.Name = "Label181"
        Label181.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label181.Size = New System.Drawing.Size(103, 16)
        Label181.TabIndex = 116
        Label181.Text = "Pass&word:"
        Label181.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label184
        '
        Label184.AutoSize = True
        Label184.Location = New System.Drawing.Point(8, 210)
        Label184.Name = "Label184"
        Label184.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label184.Size = New System.Drawing.Size(58, 16)
        Label184.TabIndex = 114
        Label184.Text = "User&name:"
        '
        'excServer
        '
        excServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        excServer.Location = New System.Drawing.Point(123, 186)
        excServer.Name = "excServer"
        excServer.Size = New System.Drawing.Size(362, 20)
        excServer.TabIndex = 113
        '
        'Label185
        '
        Label185.AutoSize = True
        Label185.Location = New System.Drawing.Point(8, 186)
        Label185.Name = "Label185"
        Label185.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label185.Size = New System.Drawing.Size(92, 16)
        Label185.TabIndex = 112
        Label185.Text = "Exchange Ser&ver:"
        '
        'excActivate
        '
        excActivate.AutoSize = True
        excActivate.Location = New System.Drawing.Point(123, 137)
        excActivate.Name = "excActivate"
        excActivate.Size = New System.Drawing.Size(168, 17)
        excActivate.TabIndex = 110
        excActivate.Text = "Activate &Exchange integration"
        excActivate.UseVisualStyleBackColor = True
        '
        'Label186
        '
        Label186.AutoSize = True
        Label186.BackColor = System.Drawing.Color.Transparent
        Label186.Cursor = System.Windows.Forms.Cursors.Default
        Label186.ForeColor = System.Drawing.SystemColors.WindowText
        Label186.Location = New System.Drawing.Point(8, 138)
        Label186.Name = "Label186"
        Label186.RightToLeft = System.Windows.Forms.RightToLeft.No
        Label186.Size = New System.Drawing.Size(46, 13)
        Label186.TabIndex = 135
        Label186.Text = "Service:"
        '
        'Label187
        '
        Label187.AutoSize = True
        Label187.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label187.Location = New System.Drawing.Point(8, 57)
        Label187.Name = "Label187"
        Label187.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label187.Size = New System.Drawing.Size(119, 16)
        Label187.TabIndex = 133
        Label187.Text = "Microsoft Exchange"
        '
        'Label188
        '
        Label188.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label188.BackColor = System.Drawing.Color.Transparent
        Label188.Cursor = System.Windows.Forms.Cursors.Default
        Label188.ForeColor = System.Drawing.SystemColors.WindowText
        Label188.Location = New System.Drawing.Point(8, 81)
        Label188.Name = "Label188"
        Label188.RightToLeft = System.Windows.Forms.RightToLeft.No
        Label188.Size = New System.Drawing.Size(477, 32)
        Label188.TabIndex = 132
        Label188.Text = "Configure this section to integrate to users' calendars in Microsoft Exchange. Th" &
    "is will use appointments and Out-Of-Office settings to manage users availability." &
    ""
        '
        'Label194
        '
        Label194.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label194.Image = My.Resources.Resources.CalendarInt32
        Label194.Location = New System.Drawing.Point(455, 11)
        Label194.Name = "Label194"
        Label194.Size = New System.Drawing.Size(32, 32)
        Label194.TabIndex = 31
        '
        'Label195
        '
        Label195.AutoSize = True
        Label195.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label195.Location = New System.Drawing.Point(7, 17)
        Label195.Name = "Label195"
        Label195.Size = New System.Drawing.Size(168, 21)
        Label195.TabIndex = 30
        Label195.Text = "Calendar integration"
        '
        'pnlAD
        '
        pnlAD.Controls.Add(adMode2)
        pnlAD.Controls.Add(adMode1)
        pnlAD.Controls.Add(Label147)
        pnlAD.Controls.Add(adGroup)
        pnlAD.Controls.Add(Label144)
        pnlAD.Controls.Add(adContainer)
        pnlAD.Controls.Add(Label131)
        pnlAD.Controls.Add(Label59)
        pnlAD.Controls.Add(adForceNow)
        pnlAD.Controls.Add(adUsername)
        pnlAD.Controls.Add(Label177)
        pnlAD.Controls.Add(adLog)
        pnlAD.Controls.Add(adButtons)
        pnlAD.Controls.Add(adActivate)
        pnlAD.Controls.Add(Label183)
        pnlAD.Controls.Add(adPassword)
        pnlAD.Controls.Add(lAdPassword)
        pnlAD.Controls.Add(lAdUsername)
        pnlAD.Controls.Add(adDomain)
        pnlAD.Controls.Add(lAdDomain)
        pnlAD.Controls.Add(Label164)
        pnlAD.Controls.Add(Label165)
        pnlAD.Controls.Add(Label160)
        pnlAD.Controls.Add(lblAdUser)
        pnlAD.Controls.Add(Label182)
        pnlAD.Controls.Add(adStatus)
        pnlAD.Dock = System.Windows.Forms.DockStyle.Fill
        pnlAD.Location = New System.Drawing.Point(0, 0)
        pnlAD.Name = "pnlAD"
        pnlAD.Padding = New System.Windows.Forms.Padding(5)
        pnlAD.Size = New System.Drawing.Size(496, 558)
        pnlAD.TabIndex = 22
        pnlAD.Visible = False
        '
        'adMode2
        '
        adMode2.AutoSize = True
        adMode2.Location = New System.Drawing.Point(236, 194)
        adMode2.Name = "adMode2"
        adMode2.Size = New System.Drawing.Size(52, 17)
        adMode2.TabIndex = 105
        adMode2.TabStop = True
        adMode2.Text = "A&zure"
        adMode2.UseVisualStyleBackColor = True
        '
        'adMode1
        '
        adMode1.AutoSize = True
        adMode1.Checked = True
        adMode1.Location = New System.Drawing.Point(123, 194)
        adMode1.Name = "adMode1"
        adMode1.Size = New System.Drawing.Size(100, 17)
        adMode1.TabIndex = 104
        adMode1.TabStop = True
        adMode1.Text = "Acti&ve Directory"
        adMode1.UseVisualStyleBackColor = True
        '
        'Label147
        '
        Label147.AutoSize = True
        Label147.Location = New System.Drawing.Point(8, 192)
        Label147.Name = "Label147"
        Label147.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label147.Size = New System.Drawing.Size(37, 16)
        Label147.TabIndex = 103
        Label147.Text = "&Mode:"
        '
        'adGroup
        '
        adGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        adGroup.Location = New System.Drawing.Point(123, 288)
        adGroup.Name = "adGroup"
        adGroup.Size = New System.Drawing.Size(362, 20)
        adGroup.TabIndex = 115
        '
        'Label144
        '
        Label144.AutoSize = True
        Label144.Location = New System.Drawing.Point(8, 288)
        Label144.Name = "Label144"
        Label144.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label144.Size = New System.Drawing.Size(39, 16)
        Label144.TabIndex = 114
        Label144.Text = "&Group:"
        '
        'adContainer
        '
        adContainer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        adContainer.Location = New System.Drawing.Point(123, 264)
        adContainer.Name = "adContainer"
        adContainer.Size = New System.Drawing.Size(362, 20)
        adContainer.TabIndex = 113
        '
        'Label131
        '
        Label131.AutoSize = True
        Label131.Location = New System.Drawing.Point(8, 264)
        Label131.Name = "Label131"
        Label131.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label131.Size = New System.Drawing.Size(55, 16)
        Label131.TabIndex = 112
        Label131.Text = "&Container:"
        '
        'Label59
        '
        Label59.AutoSize = True
        Label59.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label59.Location = New System.Drawing.Point(7, 62)
        Label59.Name = "Label59"
        Label59.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label59.Size = New System.Drawing.Size(82, 16)
        Label59.TabIndex = 151
        Label59.Text = "Configuration"
        '
        'adForceNow
        '
        adForceNow.Location = New System.Drawing.Point(304, 139)
        adForceNow.Name = "adForceNow"
        adForceNow.Size = New System.Drawing.Size(102, 23)
        adForceNow.TabIndex = 102
        adForceNow.Text = "&Force now"
        adForceNow.UseVisualStyleBackColor = True
        '
        'adUsername
        '
        adUsername.Location = New System.Drawing.Point(123, 240)
        adUsername.Name = "adUsername"
        adUsername.Size = New System.Drawing.Size(149, 20)
        adUsername.TabIndex = 109
        '
        'Label177
        '
        Label177.AutoSize = True
        Label177.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label177.Location = New System.Drawing.Point(8, 359)
        Label177.Name = "Label177"
        Label177.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label177.Size = New System.Drawing.Size(28, 16)
        Label177.TabIndex = 109
        Label177.Text = "Log:"
        '
        'adLog
        '
        adLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        adLog.FormattingEnabled = True
        adLog.IntegralHeight = False
        adLog.Location = New System.Drawing.Point(123, 357)
        adLog.Name = "adLog"
        adLog.Size = New System.Drawing.Size(362, 153)
        adLog.TabIndex = 110
        '
        'adButtons
        '
        adButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        adButtons.ColumnCount = 2
        adButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        adButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        adButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        adButtons.Controls.Add(adsSave, 0, 0)
        adButtons.Controls.Add(adsCancel, 1, 0)
        adButtons.Enabled = False
        adButtons.Location = New System.Drawing.Point(304, 524)
        adButtons.Name = "adButtons"
        adButtons.RowCount = 1
        adButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        adButtons.Size = New System.Drawing.Size(180, 25)
        adButtons.TabIndex = 144
        '
        'adsSave
        '
        adsSave.Dock = System.Windows.Forms.DockStyle.Fill
        adsSave.Image = CType(resources.GetObject("adsSave.Image"), System.Drawing.Image)
        adsSave.Location = New System.Drawing.Point(0, 0)
        adsSave.Margin = New System.Windows.Forms.Padding(0)
        adsSave.Name = "adsSave"
        adsSave.Size = New System.Drawing.Size(90, 25)
        adsSave.TabIndex = 116
        adsSave.Text = "&Save"
        adsSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'adsCancel
        '
        adsCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        adsCancel.Dock = System.Windows.Forms.DockStyle.Fill
        adsCancel.Image = CType(resources.GetObject("adsCancel.Image"), System.Drawing.Image)
        adsCancel.Location = New System.Drawing.Point(90, 0)
        adsCancel.Margin = New System.Windows.Forms.Padding(0)
        adsCancel.Name = "adsCancel"
        adsCancel.Size = New System.Drawing.Size(90, 25)
        adsCancel.TabIndex = 117
        adsCancel.Text = "Cancel"
        adsCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'adActivate
        '
        adActivate.AutoSize = True
        adActivate.Location = New System.Drawing.Point(123, 143)
        adActivate.Name = "adActivate"
        adActivate.Size = New System.Drawing.Size(159, 17)
        adActivate.TabIndex = 101
        adActivate.Text = "&Activate AD synchronization"
        adActivate.UseVisualStyleBackColor = True
        '
        'Label183
        '
        Label183.AutoSize = True
        Label183.BackColor = System.Drawing.Color.Transparent
        Label183.Cursor = System.Windows.Forms.Cursors.Default
        Label183.ForeColor = System.Drawing.SystemColors.WindowText
        Label183.Location = New System.Drawing.Point(8, 144)
        Label183.Name = "Label183"
        Label183.RightToLeft = System.Windows.Forms.RightToLeft.No
        Label183.Size = New System.Drawing.Size(46, 13)
        Label183.TabIndex = 100
        Label183.Text = "Service:"
        '
        'adPassword
        '
        adPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        adPassword.Location = New System.Drawing.Point(360, 240)
        adPassword.Name = "adPassword"
        adPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        adPassword.Size = New System.Drawing.Size(125, 20)
        adPassword.TabIndex = 111
        adPassword.UseSystemPasswordChar = True
        '
        'lAdPassword
        '
        lAdPassword.Location = New System.Drawing.Point(251, 240)
        lAdPassword.Name = "lAdPassword"
        lAdPassword.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        lAdPassword.Size = New System.Drawing.Size(103, 16)
        lAdPassword.TabIndex = 110
        lAdPassword.Text = "&Password:"
        lAdPassword.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lAdUsername
        '
        lAdUsername.AutoSize = True
        lAdUsername.Location = New System.Drawing.Point(8, 240)
        lAdUsername.Name = "lAdUsername"
        lAdUsername.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        lAdUsername.Size = New System.Drawing.Size(58, 16)
        lAdUsername.TabIndex = 108
        lAdUsername.Text = "&Username:"
        '
        'adDomain
        '
        adDomain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        adDomain.Location = New System.Drawing.Point(123, 216)
        adDomain.Name = "adDomain"
        adDomain.Size = New System.Drawing.Size(362, 20)
        adDomain.TabIndex = 107
        '
        'lAdDomain
        '
        lAdDomain.AutoSize = True
        lAdDomain.Location = New System.Drawing.Point(8, 216)
        lAdDomain.Name = "lAdDomain"
        lAdDomain.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        lAdDomain.Size = New System.Drawing.Size(46, 16)
        lAdDomain.TabIndex = 106
        lAdDomain.Text = "&Domain:"
        '
        'Label164
        '
        Label164.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label164.Image = CType(resources.GetObject("Label164.Image"), System.Drawing.Image)
        Label164.Location = New System.Drawing.Point(455, 11)
        Label164.Name = "Label164"
        Label164.Size = New System.Drawing.Size(32, 32)
        Label164.TabIndex = 31
        '
        'Label165
        '
        Label165.AutoSize = True
        Label165.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label165.Location = New System.Drawing.Point(7, 17)
        Label165.Name = "Label165"
        Label165.Size = New System.Drawing.Size(224, 21)
        Label165.TabIndex = 30
        Label165.Text = "Active Directory integration"
        '
        'Label160
        '
        Label160.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label160.Location = New System.Drawing.Point(7, 86)
        Label160.Name = "Label160"
        Label160.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label160.Size = New System.Drawing.Size(477, 43)
        Label160.TabIndex = 111
        Label160.Text = "Active Directory integration provides the ability to synchronize data with Active" &
    " Directory (AD). This offers the ability to 'push' telephony data into AD and pu" &
    "ll directory information from AD."
        '
        'lblAdUser
        '
        lblAdUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        lblAdUser.Location = New System.Drawing.Point(123, 307)
        lblAdUser.Name = "lblAdUser"
        lblAdUser.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        lblAdUser.Size = New System.Drawing.Size(361, 48)
        lblAdUser.TabIndex = 114
        lblAdUser.Text = "Enter credentials for a user that has sufficient rights to read and write from <1" &
    ">."
        '
        'Label182
        '
        Label182.AutoSize = True
        Label182.Location = New System.Drawing.Point(8, 168)
        Label182.Name = "Label182"
        Label182.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label182.Size = New System.Drawing.Size(40, 16)
        Label182.TabIndex = 111
        Label182.Text = "Status:"
        '
        'adStatus
        '
        adStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        adStatus.Location = New System.Drawing.Point(123, 168)
        adStatus.Name = "adStatus"
        adStatus.ReadOnly = True
        adStatus.Size = New System.Drawing.Size(362, 20)
        adStatus.TabIndex = 112
        '
        'pnlAD2
        '
        pnlAD2.Controls.Add(Label120)
        pnlAD2.Controls.Add(adThreshold)
        pnlAD2.Controls.Add(Label119)
        pnlAD2.Controls.Add(tsAD)
        pnlAD2.Controls.Add(adCompare)
        pnlAD2.Controls.Add(Panel1)
        pnlAD2.Controls.Add(Label102)
        pnlAD2.Controls.Add(ad2Password)
        pnlAD2.Controls.Add(Label103)
        pnlAD2.Controls.Add(Label101)
        pnlAD2.Controls.Add(ad2Username)
        pnlAD2.Controls.Add(Label99)
        pnlAD2.Controls.Add(adServer)
        pnlAD2.Controls.Add(Label100)
        pnlAD2.Controls.Add(Label24)
        pnlAD2.Controls.Add(Label29)
        pnlAD2.Controls.Add(Label46)
        pnlAD2.Dock = System.Windows.Forms.DockStyle.Fill
        pnlAD2.Location = New System.Drawing.Point(0, 0)
        pnlAD2.Name = "pnlAD2"
        pnlAD2.Padding = New System.Windows.Forms.Padding(5)
        pnlAD2.Size = New System.Drawing.Size(496, 558)
        pnlAD2.TabIndex = 13
        pnlAD2.Visible = False
        '
        'Label120
        '
        Label120.AutoSize = True
        Label120.Location = New System.Drawing.Point(254, 181)
        Label120.Name = "Label120"
        Label120.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label120.Size = New System.Drawing.Size(73, 16)
        Label120.TabIndex = 119
        Label120.Text = "(Default: {60})"
        '
        'adThreshold
        '
        adThreshold.Location = New System.Drawing.Point(122, 181)
        adThreshold.Name = "adThreshold"
        adThreshold.Size = New System.Drawing.Size(125, 20)
        adThreshold.TabIndex = 5
        '
        'Label119
        '
        Label119.AutoSize = True
        Label119.Location = New System.Drawing.Point(7, 181)
        Label119.Name = "Label119"
        Label119.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label119.Size = New System.Drawing.Size(97, 16)
        Label119.TabIndex = 5
        Label119.Text = "&Match threshold %:"
        '
        'tsAD
        '
        tsAD.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        tsAD.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        tsAD.EntityType = "ADRECOMMENDATION"
        tsAD.Location = New System.Drawing.Point(7, 290)
        tsAD.Name = "tsAD"
        tsAD.Size = New System.Drawing.Size(478, 26)
        tsAD.TabIndex = 7
        '
        'adCompare
        '
        adCompare.Image = CType(resources.GetObject("adCompare.Image"), System.Drawing.Image)
        adCompare.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        adCompare.Location = New System.Drawing.Point(122, 209)
        adCompare.Margin = New System.Windows.Forms.Padding(0)
        adCompare.Name = "adCompare"
        adCompare.Size = New System.Drawing.Size(125, 25)
        adCompare.TabIndex = 6
        adCompare.Text = "&Compare"
        '
        'Panel1
        '
        Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Panel1.BackColor = System.Drawing.Color.LightGray
        Panel1.Controls.Add(grdAD)
        Panel1.Location = New System.Drawing.Point(7, 314)
        Panel1.Name = "Panel1"
        Panel1.Size = New System.Drawing.Size(478, 233)
        Panel1.TabIndex = 116
        '
        'grdAD
        '
        grdAD.AllowUserToAddRows = False
        grdAD.AllowUserToDeleteRows = False
        grdAD.AllowUserToResizeRows = False
        grdAD.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        grdAD.BackgroundColor = System.Drawing.SystemColors.Window
        grdAD.BorderStyle = System.Windows.Forms.BorderStyle.None
        grdAD.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        grdAD.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle8
        grdAD.ColumnHeadersHeight = 25
        grdAD.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        grdAD.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {DataGridViewImageColumn1, DataGridViewTextBoxColumn43, DataGridViewTextBoxColumn42, Column27, Column28, Column29, Column33})
        grdAD.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        grdAD.Location = New System.Drawing.Point(1, 1)
        grdAD.Name = "grdAD"
        grdAD.ReadOnly = True
        grdAD.RowHeadersWidth = 15
        grdAD.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        grdAD.Size = New System.Drawing.Size(476, 231)
        grdAD.TabIndex = 8
        '
        'DataGridViewImageColumn1
        '
        DataGridViewImageColumn1.Frozen = True
        DataGridViewImageColumn1.HeaderText = ""
        DataGridViewImageColumn1.MinimumWidth = 20
        DataGridViewImageColumn1.Name = "DataGridViewImageColumn1"
        DataGridViewImageColumn1.ReadOnly = True
        DataGridViewImageColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        DataGridViewImageColumn1.Width = 20
        '
        'DataGridViewTextBoxColumn43
        '
        DataGridViewTextBoxColumn43.Frozen = True
        DataGridViewTextBoxColumn43.HeaderText = "Name"
        DataGridViewTextBoxColumn43.MinimumWidth = 25
        DataGridViewTextBoxColumn43.Name = "DataGridViewTextBoxColumn43"
        DataGridViewTextBoxColumn43.ReadOnly = True
        DataGridViewTextBoxColumn43.Width = 120
        '
        'DataGridViewTextBoxColumn42
        '
        DataGridViewTextBoxColumn42.HeaderText = "Field"
        DataGridViewTextBoxColumn42.MinimumWidth = 25
        DataGridViewTextBoxColumn42.Name = "DataGridViewTextBoxColumn42"
        DataGridViewTextBoxColumn42.ReadOnly = True
        DataGridViewTextBoxColumn42.Width = 70
        '
        'Column27
        '
        Column27.HeaderText = "Old value"
        Column27.MinimumWidth = 25
        Column27.Name = "Column27"
        Column27.ReadOnly = True
        Column27.Width = 80
        '
        'Column28
        '
        Column28.HeaderText = "New value"
        Column28.MinimumWidth = 25
        Column28.Name = "Column28"
        Column28.ReadOnly = True
        Column28.Width = 80
        '
        'Column29
        '
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Column29.DefaultCellStyle = DataGridViewCellStyle9
        Column29.HeaderText = "% Confidence"
        Column29.Name = "Column29"
        Column29.ReadOnly = True
        Column29.Width = 56
        '
        'Column33
        '
        Column33.HeaderText = "Description"
        Column33.Name = "Column33"
        Column33.ReadOnly = True
        Column33.Width = 500
        '
        'Label102
        '
        Label102.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label102.Location = New System.Drawing.Point(253, 131)
        Label102.Name = "Label102"
        Label102.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label102.Size = New System.Drawing.Size(233, 48)
        Label102.TabIndex = 114
        Label102.Text = "Enter credentials for a user that has sufficient rights to read and write from AD." &
    ""
        '
        'ad2Password
        '
        ad2Password.Location = New System.Drawing.Point(122, 156)
        ad2Password.Name = "ad2Password"
        ad2Password.Size = New System.Drawing.Size(125, 20)
        ad2Password.TabIndex = 5
        ad2Password.UseSystemPasswordChar = True
        '
        'Label103
        '
        Label103.AutoSize = True
        Label103.Location = New System.Drawing.Point(7, 156)
        Label103.Name = "Label103"
        Label103.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label103.Size = New System.Drawing.Size(56, 16)
        Label103.TabIndex = 4
        Label103.Text = "&Password:"
        '
        'Label101
        '
        Label101.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label101.Location = New System.Drawing.Point(7, 54)
        Label101.Name = "Label101"
        Label101.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label101.Size = New System.Drawing.Size(477, 43)
        Label101.TabIndex = 111
        Label101.Text = "Active Directory integration provides the ability to synchronize data with Active" &
    " Directory (AD). This offers the ability to 'push' telephony data into AD and pu" &
    "ll directory information from AD."
        '
        'ad2Username
        '
        ad2Username.Location = New System.Drawing.Point(122, 132)
        ad2Username.Name = "ad2Username"
        ad2Username.Size = New System.Drawing.Size(125, 20)
        ad2Username.TabIndex = 3
        '
        'Label99
        '
        Label99.AutoSize = True
        Label99.Location = New System.Drawing.Point(7, 132)
        Label99.Name = "Label99"
        Label99.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label99.Size = New System.Drawing.Size(58, 16)
        Label99.TabIndex = 2
        Label99.Text = "&Username:"
        '
        'adServer
        '
        adServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        adServer.Location = New System.Drawing.Point(122, 107)
        adServer.Name = "adServer"
        adServer.Size = New System.Drawing.Size(362, 20)
        adServer.TabIndex = 1
        '
        'Label100
        '
        Label100.AutoSize = True
        Label100.Location = New System.Drawing.Point(7, 107)
        Label100.Name = "Label100"
        Label100.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label100.Size = New System.Drawing.Size(57, 16)
        Label100.TabIndex = 0
        Label100.Text = "AD &server:"
        '
        'Label24
        '
        Label24.AutoSize = True
        Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label24.Location = New System.Drawing.Point(8, 267)
        Label24.Name = "Label24"
        Label24.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label24.Size = New System.Drawing.Size(110, 16)
        Label24.TabIndex = 33
        Label24.Text = "Recommendations"
        '
        'Label29
        '
        Label29.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label29.Image = CType(resources.GetObject("Label29.Image"), System.Drawing.Image)
        Label29.Location = New System.Drawing.Point(455, 11)
        Label29.Name = "Label29"
        Label29.Size = New System.Drawing.Size(32, 32)
        Label29.TabIndex = 31
        '
        'Label46
        '
        Label46.AutoSize = True
        Label46.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label46.Location = New System.Drawing.Point(7, 17)
        Label46.Name = "Label46"
        Label46.Size = New System.Drawing.Size(224, 21)
        Label46.TabIndex = 30
        Label46.Text = "Active Directory integration"
        '
        'pnlAdvanced
        '
        pnlAdvanced.Controls.Add(Label222)
        pnlAdvanced.Controls.Add(Label216)
        pnlAdvanced.Controls.Add(advRegisterTimer)
        pnlAdvanced.Controls.Add(AdvPnlDomain)
        pnlAdvanced.Controls.Add(advPnlPanasonic)
        pnlAdvanced.Controls.Add(Label161)
        pnlAdvanced.Controls.Add(Label203)
        pnlAdvanced.Controls.Add(advPublicIP)
        pnlAdvanced.Controls.Add(Label162)
        pnlAdvanced.Controls.Add(Label192)
        pnlAdvanced.Controls.Add(Label206)
        pnlAdvanced.Controls.Add(advButtons)
        pnlAdvanced.Controls.Add(Label17)
        pnlAdvanced.Controls.Add(advDISA)
        pnlAdvanced.Dock = System.Windows.Forms.DockStyle.Fill
        pnlAdvanced.Location = New System.Drawing.Point(0, 0)
        pnlAdvanced.Name = "pnlAdvanced"
        pnlAdvanced.Padding = New System.Windows.Forms.Padding(5)
        pnlAdvanced.Size = New System.Drawing.Size(496, 558)
        pnlAdvanced.TabIndex = 27
        pnlAdvanced.Visible = False
        '
        'Label222
        '
        Label222.AutoSize = True
        Label222.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label222.Location = New System.Drawing.Point(263, 227)
        Label222.Name = "Label222"
        Label222.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label222.Size = New System.Drawing.Size(29, 18)
        Label222.TabIndex = 106
        Label222.Text = "secs"
        '
        'Label216
        '
        Label216.AutoSize = True
        Label216.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label216.Location = New System.Drawing.Point(8, 227)
        Label216.Name = "Label216"
        Label216.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label216.Size = New System.Drawing.Size(104, 18)
        Label216.TabIndex = 104
        Label216.Text = "Registration &timer:"
        '
        'advRegisterTimer
        '
        advRegisterTimer.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        advRegisterTimer.Location = New System.Drawing.Point(156, 227)
        advRegisterTimer.Name = "advRegisterTimer"
        advRegisterTimer.Size = New System.Drawing.Size(101, 23)
        advRegisterTimer.TabIndex = 105
        '
        'AdvPnlDomain
        '
        AdvPnlDomain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        AdvPnlDomain.Controls.Add(advDomain)
        AdvPnlDomain.Controls.Add(Label43)
        AdvPnlDomain.Location = New System.Drawing.Point(7, 193)
        AdvPnlDomain.Name = "AdvPnlDomain"
        AdvPnlDomain.Size = New System.Drawing.Size(486, 32)
        AdvPnlDomain.TabIndex = 104
        '
        'advDomain
        '
        advDomain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        advDomain.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        advDomain.Location = New System.Drawing.Point(149, 5)
        advDomain.Name = "advDomain"
        advDomain.Size = New System.Drawing.Size(329, 23)
        advDomain.TabIndex = 103
        '
        'Label43
        '
        Label43.AutoSize = True
        Label43.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label43.Location = New System.Drawing.Point(1, 5)
        Label43.Name = "Label43"
        Label43.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Label43.Size = New System.Drawing.Size(52, 18)
        Label43.TabIndex = 102
        Label43.Text = "Do&main:"
        '
        'advPnlPanasonic
        '
        advPnlPanasonic.AutoSize = True
        advPnlPanasonic.Controls.Add(advAAMode)
        advPnlPanasonic.Controls.Add(Label63)
        advPnlPanasonic.Location = New System.Drawing.Point(7, 261)
        advPnlPanasonic.Name = "advPnlPanasonic"
        advPnlPanasonic.Size = New System.Drawing.Size(486, 72)
        advPnlPanasonic.TabIndex = 102
        '
        'advAAMode
        '
        advAAMode.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        advAAMode.Location = New System.Drawing.Point(3, 24)
        advAAMode.Name = "advAAMode"
        advAAMode.Size = New System.Drawing.Size(475, 43)
        advAAMode.TabIndex = 106
        advAAMode.Text = "Show caller's number while &ringing"
        advAAMode.UseVisualStyleBackColor = True
        '
        'Label63
        '
        Label63.AutoSize = True
    End Sub

End Class
