Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart5()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        '
        'Label63
        '
        Me.Label63.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label63.Location = New System.Drawing.Point(1, 8)
        Me.Label63.Name = "Label63"
        Me.Label63.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label63.Size = New System.Drawing.Size(94, 18)
        Me.Label63.TabIndex = 101
        Me.Label63.Text = "Auto Attendant"
        '
        'Label161
        '
        Me.Label161.AutoSize = True
        Me.Label161.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label161.Location = New System.Drawing.Point(8, 144)
        Me.Label161.Name = "Label161"
        Me.Label161.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label161.Size = New System.Drawing.Size(39, 18)
        Me.Label161.TabIndex = 99
        Me.Label161.Text = "Audio"
        '
        'Label203
        '
        Me.Label203.AutoSize = True
        Me.Label203.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label203.Location = New System.Drawing.Point(8, 170)
        Me.Label203.Name = "Label203"
        Me.Label203.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label203.Size = New System.Drawing.Size(99, 18)
        Me.Label203.TabIndex = 100
        Me.Label203.Text = "&Public IP address:"
        '
        'advPublicIP
        '
        Me.advPublicIP.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.advPublicIP.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.advPublicIP.Location = New System.Drawing.Point(156, 170)
        Me.advPublicIP.Name = "advPublicIP"
        Me.advPublicIP.Size = New System.Drawing.Size(329, 23)
        Me.advPublicIP.TabIndex = 101
        '
        'Label162
        '
        Me.Label162.AutoSize = True
        Me.Label162.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label162.Location = New System.Drawing.Point(7, 17)
        Me.Label162.Name = "Label162"
        Me.Label162.Size = New System.Drawing.Size(86, 21)
        Me.Label162.TabIndex = 30
        Me.Label162.Text = "Advanced"
        '
        'Label192
        '
        Me.Label192.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label192.Image = CType(resources.GetObject("Label192.Image"), System.Drawing.Image)
        Me.Label192.Location = New System.Drawing.Point(454, 11)
        Me.Label192.Name = "Label192"
        Me.Label192.Size = New System.Drawing.Size(32, 32)
        Me.Label192.TabIndex = 28
        '
        'Label206
        '
        Me.Label206.AutoSize = True
        Me.Label206.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label206.Location = New System.Drawing.Point(8, 60)
        Me.Label206.Name = "Label206"
        Me.Label206.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label206.Size = New System.Drawing.Size(45, 18)
        Me.Label206.TabIndex = 20
        Me.Label206.Text = "Mobile"
        '
        'advButtons
        '
        Me.advButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.advButtons.ColumnCount = 2
        Me.advButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.advButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.advButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.advButtons.Controls.Add(Me.advSave, 0, 0)
        Me.advButtons.Controls.Add(Me.advCancel, 1, 0)
        Me.advButtons.Enabled = False
        Me.advButtons.Location = New System.Drawing.Point(304, 524)
        Me.advButtons.Name = "advButtons"
        Me.advButtons.RowCount = 1
        Me.advButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.advButtons.Size = New System.Drawing.Size(180, 25)
        Me.advButtons.TabIndex = 98
        '
        'advSave
        '
        Me.advSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.advSave.Image = CType(resources.GetObject("advSave.Image"), System.Drawing.Image)
        Me.advSave.Location = New System.Drawing.Point(0, 0)
        Me.advSave.Margin = New System.Windows.Forms.Padding(0)
        Me.advSave.Name = "advSave"
        Me.advSave.Size = New System.Drawing.Size(90, 25)
        Me.advSave.TabIndex = 109
        Me.advSave.Text = "&Save"
        Me.advSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'advCancel
        '
        Me.advCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.advCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.advCancel.Image = CType(resources.GetObject("advCancel.Image"), System.Drawing.Image)
        Me.advCancel.Location = New System.Drawing.Point(90, 0)
        Me.advCancel.Margin = New System.Windows.Forms.Padding(0)
        Me.advCancel.Name = "advCancel"
        Me.advCancel.Size = New System.Drawing.Size(90, 25)
        Me.advCancel.TabIndex = 110
        Me.advCancel.Text = "Cancel"
        Me.advCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(8, 86)
        Me.Label17.Name = "Label17"
        Me.Label17.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label17.Size = New System.Drawing.Size(124, 18)
        Me.Label17.TabIndex = 21
        Me.Label17.Text = "&Dial Through number:"
        '
        'advDISA
        '
        Me.advDISA.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.advDISA.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.advDISA.Location = New System.Drawing.Point(156, 86)
        Me.advDISA.Name = "advDISA"
        Me.advDISA.Size = New System.Drawing.Size(329, 23)
        Me.advDISA.TabIndex = 22
        '
        'pnlPartner
        '
        Me.pnlPartner.Controls.Add(Me.parDefaultCdcWebServiceUrl)
        Me.pnlPartner.Controls.Add(Me.Label214)
        Me.pnlPartner.Controls.Add(Me.parCdcSwitchWebServiceUrl)
        Me.pnlPartner.Controls.Add(Me.Label215)
        Me.pnlPartner.Controls.Add(Me.Label151)
        Me.pnlPartner.Controls.Add(Me.parUserIdReplace)
        Me.pnlPartner.Controls.Add(Me.Label213)
        Me.pnlPartner.Controls.Add(Me.Label209)
        Me.pnlPartner.Controls.Add(Me.parLog)
        Me.pnlPartner.Controls.Add(Me.Label217)
        Me.pnlPartner.Controls.Add(Me.Label218)
        Me.pnlPartner.Controls.Add(Me.Label219)
        Me.pnlPartner.Controls.Add(Me.parStatus)
        Me.pnlPartner.Controls.Add(Me.parActivate)
        Me.pnlPartner.Controls.Add(Me.Label220)
        Me.pnlPartner.Controls.Add(Me.parUserIdMatch)
        Me.pnlPartner.Controls.Add(Me.Label221)
        Me.pnlPartner.Controls.Add(Me.parButtons)
        Me.pnlPartner.Controls.Add(Me.Label223)
        Me.pnlPartner.Controls.Add(Me.Label224)
        Me.pnlPartner.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPartner.Location = New System.Drawing.Point(0, 0)
        Me.pnlPartner.Name = "pnlPartner"
        Me.pnlPartner.Padding = New System.Windows.Forms.Padding(5)
        Me.pnlPartner.Size = New System.Drawing.Size(496, 558)
        Me.pnlPartner.TabIndex = 31
        Me.pnlPartner.Visible = False
        '
        'parDefaultCdcWebServiceUrl
        '
        Me.parDefaultCdcWebServiceUrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.parDefaultCdcWebServiceUrl.Location = New System.Drawing.Point(122, 240)
        Me.parDefaultCdcWebServiceUrl.Name = "parDefaultCdcWebServiceUrl"
        Me.parDefaultCdcWebServiceUrl.Size = New System.Drawing.Size(362, 20)
        Me.parDefaultCdcWebServiceUrl.TabIndex = 134
        '
        'Label214
        '
        Me.Label214.AutoSize = True
        Me.Label214.Location = New System.Drawing.Point(7, 240)
        Me.Label214.Name = "Label214"
        Me.Label214.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label214.Size = New System.Drawing.Size(106, 16)
        Me.Label214.TabIndex = 133
        Me.Label214.Text = "&Default service URL:"
        '
        'parCdcSwitchWebServiceUrl
        '
        Me.parCdcSwitchWebServiceUrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.parCdcSwitchWebServiceUrl.Location = New System.Drawing.Point(122, 214)
        Me.parCdcSwitchWebServiceUrl.Name = "parCdcSwitchWebServiceUrl"
        Me.parCdcSwitchWebServiceUrl.Size = New System.Drawing.Size(362, 20)
        Me.parCdcSwitchWebServiceUrl.TabIndex = 132
        '
        'Label215
        '
        Me.Label215.AutoSize = True
        Me.Label215.Location = New System.Drawing.Point(7, 214)
        Me.Label215.Name = "Label215"
        Me.Label215.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label215.Size = New System.Drawing.Size(71, 16)
        Me.Label215.TabIndex = 131
        Me.Label215.Text = "Service &URL:"
        '
        'Label151
        '
        Me.Label151.AutoSize = True
        Me.Label151.Location = New System.Drawing.Point(282, 188)
        Me.Label151.Name = "Label151"
        Me.Label151.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label151.Size = New System.Drawing.Size(59, 16)
        Me.Label151.TabIndex = 130
        Me.Label151.Text = "Default: $1"
        '
        'parUserIdReplace
        '
        Me.parUserIdReplace.Location = New System.Drawing.Point(122, 188)
        Me.parUserIdReplace.Name = "parUserIdReplace"
        Me.parUserIdReplace.Size = New System.Drawing.Size(153, 20)
        Me.parUserIdReplace.TabIndex = 129
        '
        'Label213
        '
        Me.Label213.AutoSize = True
        Me.Label213.Location = New System.Drawing.Point(7, 188)
        Me.Label213.Name = "Label213"
        Me.Label213.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label213.Size = New System.Drawing.Size(84, 16)
        Me.Label213.TabIndex = 128
        Me.Label213.Text = "User ID &replace:"
        '
        'Label209
        '
        Me.Label209.AutoSize = True
        Me.Label209.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label209.Location = New System.Drawing.Point(8, 282)
        Me.Label209.Name = "Label209"
        Me.Label209.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label209.Size = New System.Drawing.Size(28, 16)
        Me.Label209.TabIndex = 127
        Me.Label209.Text = "Log:"
        '
        'parLog
        '
        Me.parLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.parLog.FormattingEnabled = True
        Me.parLog.IntegralHeight = False
        Me.parLog.Location = New System.Drawing.Point(122, 286)
        Me.parLog.Name = "parLog"
        Me.parLog.Size = New System.Drawing.Size(362, 227)
        Me.parLog.TabIndex = 126
        '
        'Label217
        '
        Me.Label217.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label217.BackColor = System.Drawing.Color.Transparent
        Me.Label217.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label217.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label217.Location = New System.Drawing.Point(7, 60)
        Me.Label217.Name = "Label217"
        Me.Label217.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label217.Size = New System.Drawing.Size(477, 32)
        Me.Label217.TabIndex = 122
        Me.Label217.Text = "Configure this section to provide the remote partner gateway."
        '
        'Label218
        '
        Me.Label218.AutoSize = True
        Me.Label218.Location = New System.Drawing.Point(282, 162)
        Me.Label218.Name = "Label218"
        Me.Label218.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label218.Size = New System.Drawing.Size(66, 16)
        Me.Label218.TabIndex = 117
        Me.Label218.Text = "Default: ^(.*)"
        '
        'Label219
        '
        Me.Label219.AutoSize = True
        Me.Label219.Location = New System.Drawing.Point(7, 116)
        Me.Label219.Name = "Label219"
        Me.Label219.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label219.Size = New System.Drawing.Size(40, 16)
        Me.Label219.TabIndex = 114
        Me.Label219.Text = "Status:"
        '
        'parStatus
        '
        Me.parStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.parStatus.Location = New System.Drawing.Point(122, 116)
        Me.parStatus.Name = "parStatus"
        Me.parStatus.ReadOnly = True
        Me.parStatus.Size = New System.Drawing.Size(362, 20)
        Me.parStatus.TabIndex = 113
        '
        'parActivate
        '
        Me.parActivate.AutoSize = True
        Me.parActivate.Location = New System.Drawing.Point(122, 94)
        Me.parActivate.Name = "parActivate"
        Me.parActivate.Size = New System.Drawing.Size(108, 17)
        Me.parActivate.TabIndex = 1
        Me.parActivate.Text = "&Activate gateway"
        Me.parActivate.UseVisualStyleBackColor = True
        '
        'Label220
        '
        Me.Label220.AutoSize = True
        Me.Label220.BackColor = System.Drawing.Color.Transparent
        Me.Label220.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label220.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label220.Location = New System.Drawing.Point(7, 95)
        Me.Label220.Name = "Label220"
        Me.Label220.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label220.Size = New System.Drawing.Size(46, 13)
        Me.Label220.TabIndex = 0
        Me.Label220.Text = "Service:"
        '
        'parUserIdMatch
        '
        Me.parUserIdMatch.Location = New System.Drawing.Point(122, 162)
        Me.parUserIdMatch.Name = "parUserIdMatch"
        Me.parUserIdMatch.Size = New System.Drawing.Size(153, 20)
        Me.parUserIdMatch.TabIndex = 5
        '
        'Label221
        '
        Me.Label221.AutoSize = True
        Me.Label221.Location = New System.Drawing.Point(7, 162)
        Me.Label221.Name = "Label221"
        Me.Label221.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label221.Size = New System.Drawing.Size(78, 16)
        Me.Label221.TabIndex = 4
        Me.Label221.Text = "User ID &match:"
        '
        'parButtons
        '
        Me.parButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.parButtons.ColumnCount = 2
        Me.parButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.parButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.parButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.parButtons.Controls.Add(Me.parSave, 0, 0)
        Me.parButtons.Controls.Add(Me.parCancel, 1, 0)
        Me.parButtons.Enabled = False
        Me.parButtons.Location = New System.Drawing.Point(304, 524)
        Me.parButtons.Name = "parButtons"
        Me.parButtons.RowCount = 1
        Me.parButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.parButtons.Size = New System.Drawing.Size(180, 25)
        Me.parButtons.TabIndex = 106
        '
        'parSave
        '
        Me.parSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.parSave.Image = CType(resources.GetObject("parSave.Image"), System.Drawing.Image)
        Me.parSave.Location = New System.Drawing.Point(0, 0)
        Me.parSave.Margin = New System.Windows.Forms.Padding(0)
        Me.parSave.Name = "parSave"
        Me.parSave.Size = New System.Drawing.Size(90, 25)
        Me.parSave.TabIndex = 10
        Me.parSave.Text = "&Save"
        Me.parSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'parCancel
        '
        Me.parCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.parCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.parCancel.Image = CType(resources.GetObject("parCancel.Image"), System.Drawing.Image)
        Me.parCancel.Location = New System.Drawing.Point(90, 0)
        Me.parCancel.Margin = New System.Windows.Forms.Padding(0)
        Me.parCancel.Name = "parCancel"
        Me.parCancel.Size = New System.Drawing.Size(90, 25)
        Me.parCancel.TabIndex = 9
        Me.parCancel.Text = "Cancel"
        Me.parCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'Label223
        '
        Me.Label223.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label223.Image = My.Resources.Resources.Services24
        Me.Label223.Location = New System.Drawing.Point(455, 11)
        Me.Label223.Name = "Label223"
        Me.Label223.Size = New System.Drawing.Size(32, 32)
        Me.Label223.TabIndex = 31
        '
        'Label224
        '
        Me.Label224.AutoSize = True
        Me.Label224.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label224.Location = New System.Drawing.Point(7, 17)
        Me.Label224.Name = "Label224"
        Me.Label224.Size = New System.Drawing.Size(136, 21)
        Me.Label224.TabIndex = 30
        Me.Label224.Text = "Partner Gateway"
        '
        'pnlOCS
        '
        Me.pnlOCS.Controls.Add(Me.ocsI164)
        Me.pnlOCS.Controls.Add(Me.ocsE164)
        Me.pnlOCS.Controls.Add(Me.Label22)
        Me.pnlOCS.Controls.Add(Me.Label121)
        Me.pnlOCS.Controls.Add(Me.ocsLog)
        Me.pnlOCS.Controls.Add(Me.pnlTLS)
        Me.pnlOCS.Controls.Add(Me.ocsBtnInfo)
        Me.pnlOCS.Controls.Add(Me.Label98)
        Me.pnlOCS.Controls.Add(Me.Label97)
        Me.pnlOCS.Controls.Add(Me.Label95)
        Me.pnlOCS.Controls.Add(Me.Label92)
        Me.pnlOCS.Controls.Add(Me.ocsStatus)
        Me.pnlOCS.Controls.Add(Me.ocsActivate)
        Me.pnlOCS.Controls.Add(Me.Label90)
        Me.pnlOCS.Controls.Add(Me.ocsTcpPort)
        Me.pnlOCS.Controls.Add(Me.Label91)
        Me.pnlOCS.Controls.Add(Me.ocsButtons)
        Me.pnlOCS.Controls.Add(Me.Label73)
        Me.pnlOCS.Controls.Add(Me.Label74)
        Me.pnlOCS.Controls.Add(Me.Label76)
        Me.pnlOCS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlOCS.Location = New System.Drawing.Point(0, 0)
        Me.pnlOCS.Name = "pnlOCS"
        Me.pnlOCS.Padding = New System.Windows.Forms.Padding(5)
        Me.pnlOCS.Size = New System.Drawing.Size(496, 558)
        Me.pnlOCS.TabIndex = 14
        Me.pnlOCS.Visible = False
        '
        'ocsI164
        '
        Me.ocsI164.AutoSize = True
        Me.ocsI164.Location = New System.Drawing.Point(122, 189)
        Me.ocsI164.Name = "ocsI164"
        Me.ocsI164.Size = New System.Drawing.Size(171, 17)
        Me.ocsI164.TabIndex = 4
        Me.ocsI164.Text = "Use E.164 for &internal numbers"
        Me.ocsI164.UseVisualStyleBackColor = True
        '
        'ocsE164
        '
        Me.ocsE164.AutoSize = True
        Me.ocsE164.Location = New System.Drawing.Point(122, 171)
        Me.ocsE164.Name = "ocsE164"
        Me.ocsE164.Size = New System.Drawing.Size(174, 17)
        Me.ocsE164.TabIndex = 3
        Me.ocsE164.Text = "Use &E.164 for external numbers"
        Me.ocsE164.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.BackColor = System.Drawing.Color.Transparent
        Me.Label22.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label22.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label22.Location = New System.Drawing.Point(7, 172)
        Me.Label22.Name = "Label22"
        Me.Label22.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label22.Size = New System.Drawing.Size(79, 13)
        Me.Label22.TabIndex = 2
        Me.Label22.Text = "Number format:"
        '
        'Label121
        '
        Me.Label121.AutoSize = True
        Me.Label121.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label121.Location = New System.Drawing.Point(8, 343)
        Me.Label121.Name = "Label121"
        Me.Label121.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label121.Size = New System.Drawing.Size(28, 16)
        Me.Label121.TabIndex = 127
        Me.Label121.Text = "Log:"
        '
        'ocsLog
        '
        Me.ocsLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ocsLog.FormattingEnabled = True
        Me.ocsLog.IntegralHeight = False
        Me.ocsLog.Location = New System.Drawing.Point(122, 341)
        Me.ocsLog.Name = "ocsLog"
        Me.ocsLog.Size = New System.Drawing.Size(362, 172)
        Me.ocsLog.TabIndex = 126
        '
        'pnlTLS
        '
        Me.pnlTLS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTLS.Controls.Add(Me.Label96)
        Me.pnlTLS.Controls.Add(Me.ocsCertificate)
        Me.pnlTLS.Controls.Add(Me.Label94)
        Me.pnlTLS.Controls.Add(Me.ocsTlsPort)
        Me.pnlTLS.Controls.Add(Me.Label93)
        Me.pnlTLS.Controls.Add(Me.ocsCertificateSelect)
        Me.pnlTLS.Location = New System.Drawing.Point(2, 241)
        Me.pnlTLS.Name = "pnlTLS"
        Me.pnlTLS.Size = New System.Drawing.Size(486, 58)
        Me.pnlTLS.TabIndex = 125
        '
        'Label96
        '
        Me.Label96.AutoSize = True
        Me.Label96.Location = New System.Drawing.Point(5, 25)
        Me.Label96.Name = "Label96"
        Me.Label96.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label96.Size = New System.Drawing.Size(57, 16)
        Me.Label96.TabIndex = 6
        Me.Label96.Text = "&Certificate:"
        '
        'ocsCertificate
        '
        Me.ocsCertificate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ocsCertificate.Location = New System.Drawing.Point(120, 25)
        Me.ocsCertificate.Name = "ocsCertificate"
        Me.ocsCertificate.ReadOnly = True
        Me.ocsCertificate.Size = New System.Drawing.Size(270, 20)
        Me.ocsCertificate.TabIndex = 7
        '
        'Label94
        '
        Me.Label94.AutoSize = True
        Me.Label94.Location = New System.Drawing.Point(218, 0)
        Me.Label94.Name = "Label94"
        Me.Label94.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label94.Size = New System.Drawing.Size(85, 16)
        Me.Label94.TabIndex = 118
        Me.Label94.Text = "(Default: {5071})"
        '
        'ocsTlsPort
        '
        Me.ocsTlsPort.Location = New System.Drawing.Point(120, 0)
        Me.ocsTlsPort.Name = "ocsTlsPort"
        Me.ocsTlsPort.Size = New System.Drawing.Size(89, 20)
        Me.ocsTlsPort.TabIndex = 5
        '
        'Label93
        '
        Me.Label93.AutoSize = True
        Me.Label93.Location = New System.Drawing.Point(5, 0)
        Me.Label93.Name = "Label93"
        Me.Label93.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label93.Size = New System.Drawing.Size(51, 16)
        Me.Label93.TabIndex = 4
        Me.Label93.Text = "&TLS port:"
        '
        'ocsCertificateSelect
        '
        Me.ocsCertificateSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ocsCertificateSelect.Image = CType(resources.GetObject("ocsCertificateSelect.Image"), System.Drawing.Image)
        Me.ocsCertificateSelect.Location = New System.Drawing.Point(396, 22)
        Me.ocsCertificateSelect.Name = "ocsCertificateSelect"
        Me.ocsCertificateSelect.Size = New System.Drawing.Size(90, 25)
        Me.ocsCertificateSelect.TabIndex = 8
        Me.ocsCertificateSelect.Text = "Se&lect"
        Me.ocsCertificateSelect.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ocsCertificateSelect.UseVisualStyleBackColor = True
        '
        'ocsBtnInfo
        '
        Me.ocsBtnInfo.Image = CType(resources.GetObject("ocsBtnInfo.Image"), System.Drawing.Image)
        Me.ocsBtnInfo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ocsBtnInfo.Location = New System.Drawing.Point(121, 301)
        Me.ocsBtnInfo.Name = "ocsBtnInfo"
        Me.ocsBtnInfo.Size = New System.Drawing.Size(143, 25)
        Me.ocsBtnInfo.TabIndex = 124
        Me.ocsBtnInfo.Text = "&View"
        Me.ocsBtnInfo.UseVisualStyleBackColor = True
        Me.ocsBtnInfo.Visible = False
        '
        'Label98
        '
        Me.Label98.AutoSize = True
        Me.Label98.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label98.Location = New System.Drawing.Point(7, 60)
        Me.Label98.Name = "Label98"
        Me.Label98.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label98.Size = New System.Drawing.Size(56, 16)
        Me.Label98.TabIndex = 123
        Me.Label98.Text = "Gateway"
        '
        'Label97
        '
        Me.Label97.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label97.BackColor = System.Drawing.Color.Transparent
        Me.Label97.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label97.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label97.Location = New System.Drawing.Point(7, 84)
        Me.Label97.Name = "Label97"
        Me.Label97.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label97.Size = New System.Drawing.Size(477, 32)
        Me.Label97.TabIndex = 122
        Me.Label97.Text = "Configure this section to provide a Remote Call Control (RCC) gateway to Microso" & _
    "ft Lync or Microsoft Office Communication Server."
        '
        'Label95
        '
        Me.Label95.AutoSize = True
        Me.Label95.Location = New System.Drawing.Point(220, 216)
        Me.Label95.Name = "Label95"
        Me.Label95.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label95.Size = New System.Drawing.Size(85, 16)
        Me.Label95.TabIndex = 117
        Me.Label95.Text = "(Default: {5070})"
        '
        'Label92
        '
        Me.Label92.AutoSize = True
        Me.Label92.Location = New System.Drawing.Point(7, 144)
        Me.Label92.Name = "Label92"
        Me.Label92.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label92.Size = New System.Drawing.Size(40, 16)
        Me.Label92.TabIndex = 114
        Me.Label92.Text = "Status:"
        '
        'ocsStatus
        '
        Me.ocsStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ocsStatus.Location = New System.Drawing.Point(122, 144)
        Me.ocsStatus.Name = "ocsStatus"
        Me.ocsStatus.ReadOnly = True
        Me.ocsStatus.Size = New System.Drawing.Size(362, 20)
        Me.ocsStatus.TabIndex = 113
        '
        'ocsActivate
        '
        Me.ocsActivate.AutoSize = True
        Me.ocsActivate.Location = New System.Drawing.Point(122, 122)
        Me.ocsActivate.Name = "ocsActivate"
        Me.ocsActivate.Size = New System.Drawing.Size(108, 17)
        Me.ocsActivate.TabIndex = 1
        Me.ocsActivate.Text = "&Activate gateway"
        Me.ocsActivate.UseVisualStyleBackColor = True
        '
        'Label90
        '
        Me.Label90.AutoSize = True
        Me.Label90.BackColor = System.Drawing.Color.Transparent
        Me.Label90.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label90.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label90.Location = New System.Drawing.Point(7, 123)
        Me.Label90.Name = "Label90"
        Me.Label90.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label90.Size = New System.Drawing.Size(46, 13)
        Me.Label90.TabIndex = 0
        Me.Label90.Text = "Service:"
        '
        'ocsTcpPort
        '
        Me.ocsTcpPort.Location = New System.Drawing.Point(122, 216)
        Me.ocsTcpPort.Name = "ocsTcpPort"
        Me.ocsTcpPort.Size = New System.Drawing.Size(89, 20)
        Me.ocsTcpPort.TabIndex = 5
        '
        'Label91
        '
        Me.Label91.AutoSize = True
        Me.Label91.Location = New System.Drawing.Point(7, 216)
        Me.Label91.Name = "Label91"
        Me.Label91.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label91.Size = New System.Drawing.Size(52, 16)
        Me.Label91.TabIndex = 4
        Me.Label91.Text = "TC&P port:"
        '
        'ocsButtons
        '
        Me.ocsButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ocsButtons.ColumnCount = 2
        Me.ocsButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ocsButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ocsButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ocsButtons.Controls.Add(Me.ocsSave, 0, 0)
        Me.ocsButtons.Controls.Add(Me.ocsCancel, 1, 0)
        Me.ocsButtons.Enabled = False
        Me.ocsButtons.Location = New System.Drawing.Point(304, 524)
        Me.ocsButtons.Name = "ocsButtons"
        Me.ocsButtons.RowCount = 1
        Me.ocsButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ocsButtons.Size = New System.Drawing.Size(180, 25)
        Me.ocsButtons.TabIndex = 106
        '
        'ocsSave
        '
        Me.ocsSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ocsSave.Image = CType(resources.GetObject("ocsSave.Image"), System.Drawing.Image)
        Me.ocsSave.Location = New System.Drawing.Point(0, 0)
        Me.ocsSave.Margin = New System.Windows.Forms.Padding(0)
        Me.ocsSave.Name = "ocsSave"
        Me.ocsSave.Size = New System.Drawing.Size(90, 25)
        Me.ocsSave.TabIndex = 10
        Me.ocsSave.Text = "&Save"
        Me.ocsSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'ocsCancel
        '
        Me.ocsCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ocsCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ocsCancel.Image = CType(resources.GetObject("ocsCancel.Image"), System.Drawing.Image)
        Me.ocsCancel.Location = New System.Drawing.Point(90, 0)
        Me.ocsCancel.Margin = New System.Windows.Forms.Padding(0)
        Me.ocsCancel.Name = "ocsCancel"
        Me.ocsCancel.Size = New System.Drawing.Size(90, 25)
        Me.ocsCancel.TabIndex = 9
        Me.ocsCancel.Text = "Cancel"
        Me.ocsCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'Label73
        '
        Me.Label73.AutoSize = True
        Me.Label73.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label73.Location = New System.Drawing.Point(7, 307)
        Me.Label73.Name = "Label73"
        Me.Label73.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label73.Size = New System.Drawing.Size(53, 16)
        Me.Label73.TabIndex = 33
        Me.Label73.Text = "Checklist:"
        Me.Label73.Visible = False
        '
        'Label74
        '
        Me.Label74.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label74.Image = My.Resources.Resources.ServiceSG24
        Me.Label74.Location = New System.Drawing.Point(455, 11)
        Me.Label74.Name = "Label74"
        Me.Label74.Size = New System.Drawing.Size(32, 32)
        Me.Label74.TabIndex = 31
        '
        'Label76
        '
        Me.Label76.AutoSize = True
        Me.Label76.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label76.Location = New System.Drawing.Point(7, 17)
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(163, 21)
        Me.Label76.TabIndex = 30
        Me.Label76.Text = "Remote Call Control"
        '
        'pnlSite
        '
        Me.pnlSite.Controls.Add(Me.siteTenantId)
        Me.pnlSite.Controls.Add(Me.lcmbTenant)
        Me.pnlSite.Controls.Add(Me.pnlRegion)
        Me.pnlSite.Controls.Add(Me.siteTest)
        Me.pnlSite.Controls.Add(Me.siteRemove)
        Me.pnlSite.Controls.Add(Me.lSite)
        Me.pnlSite.Controls.Add(Me.icnSite)
        Me.pnlSite.Controls.Add(Me.Label14)
        Me.pnlSite.Controls.Add(Me.siteName)
        Me.pnlSite.Controls.Add(Me.siteButtons)
        Me.pnlSite.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSite.Location = New System.Drawing.Point(0, 0)
        Me.pnlSite.Name = "pnlSite"
        Me.pnlSite.Padding = New System.Windows.Forms.Padding(5)
        Me.pnlSite.Size = New System.Drawing.Size(496, 558)
        Me.pnlSite.TabIndex = 0
        Me.pnlSite.Visible = False
        '
        'siteTenantId
        '
        Me.siteTenantId.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.siteTenantId.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.siteTenantId.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.siteTenantId.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.siteTenantId.FormattingEnabled = True
        Me.siteTenantId.Location = New System.Drawing.Point(122, 89)
        Me.siteTenantId.Name = "siteTenantId"
        Me.siteTenantId.Size = New System.Drawing.Size(363, 21)
        Me.siteTenantId.TabIndex = 112
        Me.siteTenantId.Visible = False
        '
        'lcmbTenant
        '
        Me.lcmbTenant.AutoSize = True
        Me.lcmbTenant.Location = New System.Drawing.Point(8, 92)
        Me.lcmbTenant.Name = "lcmbTenant"
        Me.lcmbTenant.Size = New System.Drawing.Size(44, 13)
        Me.lcmbTenant.TabIndex = 111
        Me.lcmbTenant.Text = "&Tenant:"
        Me.lcmbTenant.Visible = False
        '
        'pnlRegion
        '
        Me.pnlRegion.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlRegion.Controls.Add(Me.siteDialExplain)
        Me.pnlRegion.Controls.Add(Me.lsiteInter)
        Me.pnlRegion.Controls.Add(Me.siteInter)
        Me.pnlRegion.Controls.Add(Me.lSiteLocal)
        Me.pnlRegion.Controls.Add(Me.siteLocal)
        Me.pnlRegion.Controls.Add(Me.siteTapi)
        Me.pnlRegion.Controls.Add(Me.siteLanguage)
        Me.pnlRegion.Controls.Add(Me.lLanguage)
        Me.pnlRegion.Controls.Add(Me.siteArea)
        Me.pnlRegion.Controls.Add(Me.lSiteArea)
        Me.pnlRegion.Controls.Add(Me.siteCountry)
        Me.pnlRegion.Controls.Add(Me.Label16)
        Me.pnlRegion.Controls.Add(Me.Label15)
        Me.pnlRegion.Location = New System.Drawing.Point(0, 122)
        Me.pnlRegion.Name = "pnlRegion"
        Me.pnlRegion.Size = New System.Drawing.Size(497, 399)
        Me.pnlRegion.TabIndex = 109
        '
        'siteDialExplain
        '
        Me.siteDialExplain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.siteDialExplain.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.siteDialExplain.Location = New System.Drawing.Point(122, 186)
        Me.siteDialExplain.Name = "siteDialExplain"
        Me.siteDialExplain.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.siteDialExplain.Size = New System.Drawing.Size(360, 95)
        Me.siteDialExplain.TabIndex = 106
        '
        'lsiteInter
        '
        Me.lsiteInter.AutoSize = True
        Me.lsiteInter.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lsiteInter.Location = New System.Drawing.Point(8, 112)
        Me.lsiteInter.Name = "lsiteInter"
        Me.lsiteInter.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lsiteInter.Size = New System.Drawing.Size(81, 18)
        Me.lsiteInter.TabIndex = 21
        Me.lsiteInter.Text = "&Intersite code:"
        '
        'siteInter
        '
        Me.siteInter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.siteInter.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.siteInter.Location = New System.Drawing.Point(122, 112)
        Me.siteInter.Name = "siteInter"
        Me.siteInter.Size = New System.Drawing.Size(368, 23)
        Me.siteInter.TabIndex = 22
        '
        'lSiteLocal
        '
        Me.lSiteLocal.AutoSize = True
        Me.lSiteLocal.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lSiteLocal.Location = New System.Drawing.Point(8, 139)
        Me.lSiteLocal.Name = "lSiteLocal"
        Me.lSiteLocal.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lSiteLocal.Size = New System.Drawing.Size(88, 18)
        Me.lSiteLocal.TabIndex = 23
        Me.lSiteLocal.Text = "L&ocal numbers:"
        '
        'siteLocal
        '
        Me.siteLocal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.siteLocal.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.siteLocal.Location = New System.Drawing.Point(122, 139)
        Me.siteLocal.Name = "siteLocal"
        Me.siteLocal.Size = New System.Drawing.Size(368, 23)
        Me.siteLocal.TabIndex = 24
        '
        'siteTapi
        '
        Me.siteTapi.AutoSize = True
        Me.siteTapi.Location = New System.Drawing.Point(123, 166)
        Me.siteTapi.Name = "siteTapi"
        Me.siteTapi.Size = New System.Drawing.Size(237, 17)
        Me.siteTapi.TabIndex = 25
        Me.siteTapi.Text = "Use Windows settings (&TAPI) for dialing rules"
        Me.siteTapi.UseVisualStyleBackColor = True
        '
        'siteLanguage
        '
        Me.siteLanguage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.siteLanguage.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.siteLanguage.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.siteLanguage.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.siteLanguage.FormattingEnabled = True
        Me.siteLanguage.Location = New System.Drawing.Point(122, 31)
        Me.siteLanguage.Name = "siteLanguage"
        Me.siteLanguage.Size = New System.Drawing.Size(368, 23)
        Me.siteLanguage.TabIndex = 3
        '
        'lLanguage
        '
        Me.lLanguage.AutoSize = True
        Me.lLanguage.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lLanguage.Location = New System.Drawing.Point(8, 31)
        Me.lLanguage.Name = "lLanguage"
        Me.lLanguage.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lLanguage.Size = New System.Drawing.Size(62, 18)
        Me.lLanguage.TabIndex = 2
        Me.lLanguage.Text = "&Language:"
        '
        'siteArea
        '
        Me.siteArea.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.siteArea.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.siteArea.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.siteArea.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.siteArea.FormattingEnabled = True
        Me.siteArea.Location = New System.Drawing.Point(122, 85)
        Me.siteArea.Name = "siteArea"
        Me.siteArea.Size = New System.Drawing.Size(368, 23)
        Me.siteArea.TabIndex = 12
        '
        'lSiteArea
        '
        Me.lSiteArea.AutoSize = True
        Me.lSiteArea.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lSiteArea.Location = New System.Drawing.Point(8, 85)
        Me.lSiteArea.Name = "lSiteArea"
        Me.lSiteArea.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lSiteArea.Size = New System.Drawing.Size(63, 18)
        Me.lSiteArea.TabIndex = 11
        Me.lSiteArea.Text = "&Area code:"
        '
        'siteCountry
        '
        Me.siteCountry.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.siteCountry.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.siteCountry.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.siteCountry.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.siteCountry.FormattingEnabled = True
        Me.siteCountry.Location = New System.Drawing.Point(122, 58)
        Me.siteCountry.Name = "siteCountry"
        Me.siteCountry.Size = New System.Drawing.Size(368, 23)
        Me.siteCountry.TabIndex = 10
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(8, 58)
        Me.Label16.Name = "Label16"
        Me.Label16.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label16.Size = New System.Drawing.Size(53, 18)
        Me.Label16.TabIndex = 9
        Me.Label16.Text = "&Country:"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(8, 5)
        Me.Label15.Name = "Label15"
        Me.Label15.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label15.Size = New System.Drawing.Size(46, 18)
        Me.Label15.TabIndex = 20
        Me.Label15.Text = "Region"
        '
        'siteTest
        '
        Me.siteTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.siteTest.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.siteTest.Image = CType(resources.GetObject("siteTest.Image"), System.Drawing.Image)
        Me.siteTest.Location = New System.Drawing.Point(85, 524)
        Me.siteTest.Margin = New System.Windows.Forms.Padding(0)
        Me.siteTest.Name = "siteTest"
        Me.siteTest.Size = New System.Drawing.Size(126, 25)
        Me.siteTest.TabIndex = 107
        Me.siteTest.Text = "Number &Test"
        Me.siteTest.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.siteTest.Visible = False
        '
        'siteRemove
        '
        Me.siteRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.siteRemove.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.siteRemove.Image = CType(resources.GetObject("siteRemove.Image"), System.Drawing.Image)
        Me.siteRemove.Location = New System.Drawing.Point(213, 524)
        Me.siteRemove.Margin = New System.Windows.Forms.Padding(0)
        Me.siteRemove.Name = "siteRemove"
        Me.siteRemove.Size = New System.Drawing.Size(90, 25)
        Me.siteRemove.TabIndex = 108
        Me.siteRemove.Text = "Remove"
        Me.siteRemove.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.siteRemove.Visible = False
        '
        'lSite
        '
        Me.lSite.AutoSize = True
        Me.lSite.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lSite.Location = New System.Drawing.Point(7, 17)
        Me.lSite.Name = "lSite"
        Me.lSite.Size = New System.Drawing.Size(39, 21)
        Me.lSite.TabIndex = 30
        Me.lSite.Text = "Site"
        '
        'icnSite
        '
        Me.icnSite.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.icnSite.Image = CType(resources.GetObject("icnSite.Image"), System.Drawing.Image)
        Me.icnSite.Location = New System.Drawing.Point(454, 11)
        Me.icnSite.Name = "icnSite"
        Me.icnSite.Size = New System.Drawing.Size(32, 32)
        Me.icnSite.TabIndex = 28
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(8, 61)
        Me.Label14.Name = "Label14"
        Me.Label14.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label14.Size = New System.Drawing.Size(42, 18)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Nam&e:"
        '
        'siteName
        '
        Me.siteName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.siteName.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.siteName.Location = New System.Drawing.Point(122, 61)
        Me.siteName.Name = "siteName"
        Me.siteName.Size = New System.Drawing.Size(363, 23)
        Me.siteName.TabIndex = 1
        '
        'siteButtons
        '
        Me.siteButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.siteButtons.ColumnCount = 2
        Me.siteButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.siteButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.siteButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.siteButtons.Controls.Add(Me.siteSave, 0, 0)
        Me.siteButtons.Controls.Add(Me.siteCancel, 1, 0)
        Me.siteButtons.Enabled = False
    End Sub

End Class
