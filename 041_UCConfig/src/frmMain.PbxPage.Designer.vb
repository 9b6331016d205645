Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        'pbxWizardLabel
        '
        Me.pbxWizardLabel.Size = New System.Drawing.Size(480, 49)
        Me.pbxWizardLabel.TabIndex = 54
        Me.pbxWizardLabel.Text = "Please enter the information regarding your Telephone system below. If you don't " &
    "know the answer to any of the questions, then leave the box blank to try the def" &
    "ault value."
        Me.pbxWizardLabel.Visible = False
        '
        'pnlPicture
        '
        Me.pnlPicture.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPicture.Controls.Add(Me.lnkNotes)
        Me.pnlPicture.Controls.Add(Me.pbxPicture)
        Me.pnlPicture.Location = New System.Drawing.Point(312, 95)
        Me.pnlPicture.Name = "pnlPicture"
        Me.pnlPicture.Size = New System.Drawing.Size(175, 185)
        Me.pnlPicture.TabIndex = 58
        '
        'lnkNotes
        '
        Me.lnkNotes.ActiveLinkColor = System.Drawing.Color.Blue
        Me.lnkNotes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lnkNotes.AutoSize = True
        Me.lnkNotes.LinkColor = System.Drawing.Color.Blue
        Me.lnkNotes.Location = New System.Drawing.Point(64, 168)
        Me.lnkNotes.Name = "lnkNotes"
        Me.lnkNotes.Size = New System.Drawing.Size(58, 13)
        Me.lnkNotes.TabIndex = 57
        Me.lnkNotes.TabStop = True
        Me.lnkNotes.Text = "view notes"
        Me.lnkNotes.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'pbxPicture
        '
        Me.pbxPicture.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxPicture.Location = New System.Drawing.Point(0, 0)
        Me.pbxPicture.Name = "pbxPicture"
        Me.pbxPicture.Size = New System.Drawing.Size(175, 169)
        Me.pbxPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbxPicture.TabIndex = 56
        Me.pbxPicture.TabStop = False
        '
        'pbxButtons
        '
        Me.pbxButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxButtons.ColumnCount = 2
        Me.pbxButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pbxButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pbxButtons.Controls.Add(Me.pbxSave, 0, 0)
        Me.pbxButtons.Controls.Add(Me.pbxCancel, 1, 0)
        Me.pbxButtons.Location = New System.Drawing.Point(304, 524)
        Me.pbxButtons.Name = "pbxButtons"
        Me.pbxButtons.RowCount = 1
        Me.pbxButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pbxButtons.Size = New System.Drawing.Size(180, 25)
        Me.pbxButtons.TabIndex = 30
        '
        'pbxSave
        '
        Me.pbxSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbxSave.Image = CType(resources.GetObject("pbxSave.Image"), System.Drawing.Image)
        Me.pbxSave.Location = New System.Drawing.Point(0, 0)
        Me.pbxSave.Margin = New System.Windows.Forms.Padding(0)
        Me.pbxSave.Name = "pbxSave"
        Me.pbxSave.Size = New System.Drawing.Size(90, 25)
        Me.pbxSave.TabIndex = 31
        Me.pbxSave.Text = "&Save"
        Me.pbxSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'pbxCancel
        '
        Me.pbxCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.pbxCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbxCancel.Image = CType(resources.GetObject("pbxCancel.Image"), System.Drawing.Image)
        Me.pbxCancel.Location = New System.Drawing.Point(90, 0)
        Me.pbxCancel.Margin = New System.Windows.Forms.Padding(0)
        Me.pbxCancel.Name = "pbxCancel"
        Me.pbxCancel.Size = New System.Drawing.Size(90, 25)
        Me.pbxCancel.TabIndex = 30
        Me.pbxCancel.Text = "Cancel"
        Me.pbxCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 384)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label1.Size = New System.Drawing.Size(28, 16)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "Log:"
        '
        'pbxStopStart
        '
        Me.pbxStopStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxStopStart.Image = CType(resources.GetObject("pbxStopStart.Image"), System.Drawing.Image)
        Me.pbxStopStart.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.pbxStopStart.Location = New System.Drawing.Point(396, 54)
        Me.pbxStopStart.Name = "pbxStopStart"
        Me.pbxStopStart.Size = New System.Drawing.Size(90, 24)
        Me.pbxStopStart.TabIndex = 0
        Me.pbxStopStart.Text = "S&tart"
        Me.pbxStopStart.UseVisualStyleBackColor = True
        '
        'icnPBX
        '
        Me.icnPBX.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.icnPBX.Image = My.Resources.Resources.EquipmentEP32
        Me.icnPBX.Location = New System.Drawing.Point(455, 11)
        Me.icnPBX.Name = "icnPBX"
        Me.icnPBX.Size = New System.Drawing.Size(32, 32)
        Me.icnPBX.TabIndex = 51
        '
        'lblPBX
        '
        Me.lblPBX.AutoSize = True
        Me.lblPBX.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPBX.Location = New System.Drawing.Point(7, 17)
        Me.lblPBX.Name = "lblPBX"
        Me.lblPBX.Size = New System.Drawing.Size(147, 21)
        Me.lblPBX.TabIndex = 50
        Me.lblPBX.Text = "Telephone system"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(8, 56)
        Me.Label25.Name = "Label25"
        Me.Label25.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label25.Size = New System.Drawing.Size(37, 16)
        Me.Label25.TabIndex = 0
        Me.Label25.Text = "Status"
        '
        'pbxStatus
        '
        Me.pbxStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxStatus.Location = New System.Drawing.Point(132, 56)
        Me.pbxStatus.Name = "pbxStatus"
        Me.pbxStatus.ReadOnly = True
        Me.pbxStatus.Size = New System.Drawing.Size(260, 20)
        Me.pbxStatus.TabIndex = 0
        '
        'pbxType
        '
        Me.pbxType.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.pbxType.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.pbxType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.pbxType.FormattingEnabled = True
        Me.pbxType.Location = New System.Drawing.Point(132, 119)
        Me.pbxType.Name = "pbxType"
        Me.pbxType.Size = New System.Drawing.Size(150, 21)
        Me.pbxType.TabIndex = 1
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(8, 120)
        Me.Label19.Name = "Label19"
        Me.Label19.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label19.Size = New System.Drawing.Size(34, 16)
        Me.Label19.TabIndex = 0
        Me.Label19.Text = "&Type:"
        '
        'lConfig
        '
        Me.lConfig.AutoSize = True
        Me.lConfig.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lConfig.Location = New System.Drawing.Point(8, 94)
        Me.lConfig.Name = "lConfig"
        Me.lConfig.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lConfig.Size = New System.Drawing.Size(82, 16)
        Me.lConfig.TabIndex = 29
        Me.lConfig.Text = "Configuration"
        '
        'pnlPbxProps
        '
        Me.pnlPbxProps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPbxProps.Controls.Add(Me.pnlPbxExplanation)
        Me.pnlPbxProps.Controls.Add(Me.pnlPbxTrunk)
        Me.pnlPbxProps.Controls.Add(Me.pnlPbxAuto)
        Me.pnlPbxProps.Controls.Add(Me.pnlPbxFastDevices)
        Me.pnlPbxProps.Controls.Add(Me.pnlPbxTrunks)
        Me.pnlPbxProps.Controls.Add(Me.pnlPbxTrunkLength)
        Me.pnlPbxProps.Controls.Add(Me.pnlEvlador)
        Me.pnlPbxProps.Controls.Add(Me.pnlPbxAsterisk)
        Me.pnlPbxProps.Controls.Add(Me.pnlPbxDirectory)
        Me.pnlPbxProps.Controls.Add(Me.pnlPbxPassword)
        Me.pnlPbxProps.Controls.Add(Me.pnlPbxUser)
        Me.pnlPbxProps.Controls.Add(Me.pnlPbxPort)
        Me.pnlPbxProps.Controls.Add(Me.pnlPbxIp2)
        Me.pnlPbxProps.Controls.Add(Me.pnlPbxTsapi)
        Me.pnlPbxProps.Controls.Add(Me.pnlPbxIp)
        Me.pnlPbxProps.Controls.Add(Me.pnlPBXVersion)
        Me.pnlPbxProps.Controls.Add(Me.pnlMUX)
        Me.pnlPbxProps.Controls.Add(Me.pnlPbxDemo)
        Me.pnlPbxProps.Location = New System.Drawing.Point(3, 146)
        Me.pnlPbxProps.Name = "pnlPbxProps"
        Me.pnlPbxProps.Size = New System.Drawing.Size(484, 320)
        Me.pnlPbxProps.TabIndex = 55
        '
        'pnlPbxExplanation
        '
        Me.pnlPbxExplanation.Controls.Add(Me.pbxExplanation)
        Me.pnlPbxExplanation.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPbxExplanation.Location = New System.Drawing.Point(0, 732)
        Me.pnlPbxExplanation.Name = "pnlPbxExplanation"
        Me.pnlPbxExplanation.Size = New System.Drawing.Size(484, 91)
        Me.pnlPbxExplanation.TabIndex = 27
        '
        'pbxExplanation
        '
        Me.pbxExplanation.Location = New System.Drawing.Point(5, 4)
        Me.pbxExplanation.Name = "pbxExplanation"
        Me.pbxExplanation.Size = New System.Drawing.Size(272, 87)
        Me.pbxExplanation.TabIndex = 28
        '
        'pnlPbxTrunk
        '
        Me.pnlPbxTrunk.Controls.Add(Me.pbxTrunk)
        Me.pnlPbxTrunk.Controls.Add(Me.Label18)
        Me.pnlPbxTrunk.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPbxTrunk.Location = New System.Drawing.Point(0, 708)
        Me.pnlPbxTrunk.Name = "pnlPbxTrunk"
        Me.pnlPbxTrunk.Size = New System.Drawing.Size(484, 24)
        Me.pnlPbxTrunk.TabIndex = 18
        '
        'pbxTrunk
        '
        Me.pbxTrunk.Location = New System.Drawing.Point(129, 1)
        Me.pbxTrunk.Name = "pbxTrunk"
        Me.pbxTrunk.Size = New System.Drawing.Size(150, 20)
        Me.pbxTrunk.TabIndex = 19
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(5, 1)
        Me.Label18.Name = "Label18"
        Me.Label18.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label18.Size = New System.Drawing.Size(75, 16)
        Me.Label18.TabIndex = 18
        Me.Label18.Text = "Trunk &access:"
        '
        'pnlPbxAuto
        '
        Me.pnlPbxAuto.Controls.Add(Me.pbxBtnForceDir)
        Me.pnlPbxAuto.Controls.Add(Me.pbxAutoCreate)
        Me.pnlPbxAuto.Controls.Add(Me.Label23)
        Me.pnlPbxAuto.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPbxAuto.Location = New System.Drawing.Point(0, 684)
        Me.pnlPbxAuto.Name = "pnlPbxAuto"
        Me.pnlPbxAuto.Size = New System.Drawing.Size(484, 24)
        Me.pnlPbxAuto.TabIndex = 16
        '
        'pbxBtnForceDir
        '
        Me.pbxBtnForceDir.Location = New System.Drawing.Point(153, -1)
        Me.pbxBtnForceDir.Name = "pbxBtnForceDir"
        Me.pbxBtnForceDir.Size = New System.Drawing.Size(102, 23)
        Me.pbxBtnForceDir.TabIndex = 18
        Me.pbxBtnForceDir.Text = "&Force now"
        Me.pbxBtnForceDir.UseVisualStyleBackColor = True
        '
        'pbxAutoCreate
        '
        Me.pbxAutoCreate.AutoSize = True
        Me.pbxAutoCreate.Location = New System.Drawing.Point(129, 4)
        Me.pbxAutoCreate.Name = "pbxAutoCreate"
        Me.pbxAutoCreate.Size = New System.Drawing.Size(15, 14)
        Me.pbxAutoCreate.TabIndex = 17
        Me.pbxAutoCreate.UseVisualStyleBackColor = True
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(5, 1)
        Me.Label23.Name = "Label23"
        Me.Label23.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label23.Size = New System.Drawing.Size(65, 16)
        Me.Label23.TabIndex = 16
        Me.Label23.Text = "Auto &create:"
        '
        'pnlPbxFastDevices
        '
        Me.pnlPbxFastDevices.Controls.Add(Me.pbxFastDevs)
        Me.pnlPbxFastDevices.Controls.Add(Me.Label191)
        Me.pnlPbxFastDevices.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPbxFastDevices.Location = New System.Drawing.Point(0, 660)
        Me.pnlPbxFastDevices.Name = "pnlPbxFastDevices"
        Me.pnlPbxFastDevices.Size = New System.Drawing.Size(484, 24)
        Me.pnlPbxFastDevices.TabIndex = 33
        '
        'pbxFastDevs
        '
        Me.pbxFastDevs.Location = New System.Drawing.Point(129, 1)
        Me.pbxFastDevs.Name = "pbxFastDevs"
        Me.pbxFastDevs.Size = New System.Drawing.Size(150, 20)
        Me.pbxFastDevs.TabIndex = 20
        '
        'Label191
        '
        Me.Label191.AutoSize = True
        Me.Label191.Location = New System.Drawing.Point(5, 1)
        Me.Label191.Name = "Label191"
        Me.Label191.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label191.Size = New System.Drawing.Size(83, 16)
        Me.Label191.TabIndex = 2
        Me.Label191.Text = "&Fastdial devices"
        '
        'pnlPbxTrunks
        '
        Me.pnlPbxTrunks.Controls.Add(Me.pbxLastTrunk)
        Me.pnlPbxTrunks.Controls.Add(Me.LabelLast)
        Me.pnlPbxTrunks.Controls.Add(Me.pbxFirstTrunk)
        Me.pnlPbxTrunks.Controls.Add(Me.LabelFirst)
        Me.pnlPbxTrunks.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPbxTrunks.Location = New System.Drawing.Point(0, 610)
        Me.pnlPbxTrunks.Name = "pnlPbxTrunks"
        Me.pnlPbxTrunks.Size = New System.Drawing.Size(484, 50)
        Me.pnlPbxTrunks.TabIndex = 20
        '
        'pbxLastTrunk
        '
        Me.pbxLastTrunk.Location = New System.Drawing.Point(129, 26)
        Me.pbxLastTrunk.Name = "pbxLastTrunk"
        Me.pbxLastTrunk.Size = New System.Drawing.Size(102, 20)
        Me.pbxLastTrunk.TabIndex = 23
        '
        'LabelLast
        '
        Me.LabelLast.AutoSize = True
        Me.LabelLast.Location = New System.Drawing.Point(5, 26)
        Me.LabelLast.Name = "LabelLast"
        Me.LabelLast.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.LabelLast.Size = New System.Drawing.Size(57, 16)
        Me.LabelLast.TabIndex = 22
        Me.LabelLast.Text = "Last trunk:"
        '
        'pbxFirstTrunk
        '
        Me.pbxFirstTrunk.Location = New System.Drawing.Point(129, 1)
        Me.pbxFirstTrunk.Name = "pbxFirstTrunk"
        Me.pbxFirstTrunk.Size = New System.Drawing.Size(102, 20)
        Me.pbxFirstTrunk.TabIndex = 21
        '
        'LabelFirst
        '
        Me.LabelFirst.AutoSize = True
        Me.LabelFirst.Location = New System.Drawing.Point(5, 1)
        Me.LabelFirst.Name = "LabelFirst"
        Me.LabelFirst.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.LabelFirst.Size = New System.Drawing.Size(56, 16)
        Me.LabelFirst.TabIndex = 20
        Me.LabelFirst.Text = "&First trunk:"
        '
        'pnlPbxTrunkLength
        '
        Me.pnlPbxTrunkLength.Controls.Add(Me.pbxTrunkLength)
        Me.pnlPbxTrunkLength.Controls.Add(Me.lblTrunkLength)
        Me.pnlPbxTrunkLength.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPbxTrunkLength.Location = New System.Drawing.Point(0, 586)
        Me.pnlPbxTrunkLength.Name = "pnlPbxTrunkLength"
        Me.pnlPbxTrunkLength.Size = New System.Drawing.Size(484, 24)
        Me.pnlPbxTrunkLength.TabIndex = 4
        '
        'pbxTrunkLength
        '
        Me.pbxTrunkLength.Location = New System.Drawing.Point(129, 1)
        Me.pbxTrunkLength.Name = "pbxTrunkLength"
        Me.pbxTrunkLength.Size = New System.Drawing.Size(150, 20)
        Me.pbxTrunkLength.TabIndex = 20
        '
        'lblTrunkLength
        '
        Me.lblTrunkLength.AutoSize = True
        Me.lblTrunkLength.Location = New System.Drawing.Point(5, 1)
        Me.lblTrunkLength.Name = "lblTrunkLength"
        Me.lblTrunkLength.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblTrunkLength.Size = New System.Drawing.Size(70, 16)
        Me.lblTrunkLength.TabIndex = 2
        Me.lblTrunkLength.Text = "Trunk &length:"
        '
        'pnlEvlador
        '
        Me.pnlEvlador.Controls.Add(Me.Label51)
        Me.pnlEvlador.Controls.Add(Me.pbxAwPassword)
        Me.pnlEvlador.Controls.Add(Me.Label53)
        Me.pnlEvlador.Controls.Add(Me.pbxAwUser)
        Me.pnlEvlador.Controls.Add(Me.Label54)
        Me.pnlEvlador.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlEvlador.Location = New System.Drawing.Point(0, 483)
        Me.pnlEvlador.Name = "pnlEvlador"
        Me.pnlEvlador.Size = New System.Drawing.Size(484, 103)
        Me.pnlEvlador.TabIndex = 27
        '
        'Label51
        '
        Me.Label51.Location = New System.Drawing.Point(4, 53)
        Me.Label51.Name = "Label51"
        Me.Label51.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label51.Size = New System.Drawing.Size(283, 33)
        Me.Label51.TabIndex = 19
        Me.Label51.Text = "Two sets of credentials are required. The first is for the directory download. Th" &
    "e second is for the TAPI driver."
        '
        'pbxAwPassword
        '
        Me.pbxAwPassword.Location = New System.Drawing.Point(129, 28)
        Me.pbxAwPassword.Name = "pbxAwPassword"
        Me.pbxAwPassword.Size = New System.Drawing.Size(150, 20)
        Me.pbxAwPassword.TabIndex = 17
        Me.pbxAwPassword.UseSystemPasswordChar = True
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(4, 28)
        Me.Label53.Name = "Label53"
        Me.Label53.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label53.Size = New System.Drawing.Size(56, 16)
        Me.Label53.TabIndex = 18
        Me.Label53.Text = "Password:"
        '
        'pbxAwUser
        '
        Me.pbxAwUser.Location = New System.Drawing.Point(129, 4)
        Me.pbxAwUser.Name = "pbxAwUser"
        Me.pbxAwUser.Size = New System.Drawing.Size(150, 20)
        Me.pbxAwUser.TabIndex = 11
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.Location = New System.Drawing.Point(4, 4)
        Me.Label54.Name = "Label54"
        Me.Label54.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label54.Size = New System.Drawing.Size(75, 16)
        Me.Label54.TabIndex = 10
        Me.Label54.Text = "Directory user:"
        '
        'pnlPbxAsterisk
        '
        Me.pnlPbxAsterisk.Controls.Add(Me.pbxBtnAsterisk)
        Me.pnlPbxAsterisk.Controls.Add(Me.Label65)
        Me.pnlPbxAsterisk.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPbxAsterisk.Location = New System.Drawing.Point(0, 456)
        Me.pnlPbxAsterisk.Name = "pnlPbxAsterisk"
        Me.pnlPbxAsterisk.Size = New System.Drawing.Size(484, 27)
        Me.pnlPbxAsterisk.TabIndex = 28
        '
        'pbxBtnAsterisk
        '
        Me.pbxBtnAsterisk.Location = New System.Drawing.Point(129, 2)
        Me.pbxBtnAsterisk.Name = "pbxBtnAsterisk"
        Me.pbxBtnAsterisk.Size = New System.Drawing.Size(102, 24)
        Me.pbxBtnAsterisk.TabIndex = 9
        Me.pbxBtnAsterisk.Text = "&Advanced"
        Me.pbxBtnAsterisk.UseVisualStyleBackColor = True
        '
        'Label65
        '
        Me.Label65.AutoSize = True
        Me.Label65.Location = New System.Drawing.Point(5, 4)
        Me.Label65.Name = "Label65"
        Me.Label65.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label65.Size = New System.Drawing.Size(55, 16)
        Me.Label65.TabIndex = 8
        Me.Label65.Text = "Licensing:"
        '
        'pnlPbxDirectory
        '
        Me.pnlPbxDirectory.Controls.Add(Me.pbxDirectoryUser)
        Me.pnlPbxDirectory.Controls.Add(Me.Label152)
        Me.pnlPbxDirectory.Controls.Add(Me.pbxDirMode)
        Me.pnlPbxDirectory.Controls.Add(Me.lPbxDirMode)
        Me.pnlPbxDirectory.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPbxDirectory.Location = New System.Drawing.Point(0, 399)
        Me.pnlPbxDirectory.Name = "pnlPbxDirectory"
        Me.pnlPbxDirectory.Size = New System.Drawing.Size(484, 57)
        Me.pnlPbxDirectory.TabIndex = 32
        '
        'pbxDirectoryUser
        '
        Me.pbxDirectoryUser.Location = New System.Drawing.Point(129, 30)
        Me.pbxDirectoryUser.Name = "pbxDirectoryUser"
        Me.pbxDirectoryUser.Size = New System.Drawing.Size(150, 20)
        Me.pbxDirectoryUser.TabIndex = 13
        '
        'Label152
        '
        Me.Label152.AutoSize = True
        Me.Label152.Location = New System.Drawing.Point(5, 30)
        Me.Label152.Name = "Label152"
        Me.Label152.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label152.Size = New System.Drawing.Size(75, 16)
        Me.Label152.TabIndex = 12
        Me.Label152.Text = "Directory &user:"
        '
        'pbxDirMode
        '
        Me.pbxDirMode.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.pbxDirMode.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.pbxDirMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.pbxDirMode.FormattingEnabled = True
        Me.pbxDirMode.Location = New System.Drawing.Point(129, 3)
        Me.pbxDirMode.Name = "pbxDirMode"
        Me.pbxDirMode.Size = New System.Drawing.Size(150, 21)
        Me.pbxDirMode.TabIndex = 9
        '
        'lPbxDirMode
        '
        Me.lPbxDirMode.AutoSize = True
        Me.lPbxDirMode.Location = New System.Drawing.Point(5, 4)
        Me.lPbxDirMode.Name = "lPbxDirMode"
        Me.lPbxDirMode.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lPbxDirMode.Size = New System.Drawing.Size(81, 16)
        Me.lPbxDirMode.TabIndex = 8
        Me.lPbxDirMode.Text = "&Directory mode:"
        '
        'pnlPbxPassword
        '
        Me.pnlPbxPassword.Controls.Add(Me.pbxPassword)
        Me.pnlPbxPassword.Controls.Add(Me.lblPassword)
        Me.pnlPbxPassword.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPbxPassword.Location = New System.Drawing.Point(0, 375)
        Me.pnlPbxPassword.Name = "pnlPbxPassword"
        Me.pnlPbxPassword.Size = New System.Drawing.Size(484, 24)
        Me.pnlPbxPassword.TabIndex = 14
        '
        'pbxPassword
        '
        Me.pbxPassword.Location = New System.Drawing.Point(129, 1)
        Me.pbxPassword.Name = "pbxPassword"
        Me.pbxPassword.Size = New System.Drawing.Size(150, 20)
        Me.pbxPassword.TabIndex = 15
        Me.pbxPassword.UseSystemPasswordChar = True
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(5, 1)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblPassword.Size = New System.Drawing.Size(56, 16)
        Me.lblPassword.TabIndex = 14
        Me.lblPassword.Text = "&Password:"
        '
        'pnlPbxUser
        '
        Me.pnlPbxUser.Controls.Add(Me.pbxUser)
        Me.pnlPbxUser.Controls.Add(Me.lblPbxUser)
        Me.pnlPbxUser.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPbxUser.Location = New System.Drawing.Point(0, 351)
        Me.pnlPbxUser.Name = "pnlPbxUser"
        Me.pnlPbxUser.Size = New System.Drawing.Size(484, 24)
        Me.pnlPbxUser.TabIndex = 12
        '
        'pbxUser
        '
        Me.pbxUser.Location = New System.Drawing.Point(129, 1)
        Me.pbxUser.Name = "pbxUser"
        Me.pbxUser.Size = New System.Drawing.Size(150, 20)
        Me.pbxUser.TabIndex = 13
        '
        'lblPbxUser
        '
        Me.lblPbxUser.AutoSize = True
        Me.lblPbxUser.Location = New System.Drawing.Point(5, 1)
        Me.lblPbxUser.Name = "lblPbxUser"
        Me.lblPbxUser.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblPbxUser.Size = New System.Drawing.Size(58, 16)
        Me.lblPbxUser.TabIndex = 12
        Me.lblPbxUser.Text = "&Username:"
        '
        'pnlPbxPort
        '
        Me.pnlPbxPort.Controls.Add(Me.pbxPort)
        Me.pnlPbxPort.Controls.Add(Me.Label58)
        Me.pnlPbxPort.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPbxPort.Location = New System.Drawing.Point(0, 327)
        Me.pnlPbxPort.Name = "pnlPbxPort"
        Me.pnlPbxPort.Size = New System.Drawing.Size(484, 24)
        Me.pnlPbxPort.TabIndex = 10
        '
        'pbxPort
        '
        Me.pbxPort.Location = New System.Drawing.Point(129, 1)
        Me.pbxPort.Name = "pbxPort"
        Me.pbxPort.Size = New System.Drawing.Size(86, 20)
        Me.pbxPort.TabIndex = 11
        '
        'Label58
        '
        Me.Label58.AutoSize = True
        Me.Label58.Location = New System.Drawing.Point(5, 1)
        Me.Label58.Name = "Label58"
        Me.Label58.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label58.Size = New System.Drawing.Size(29, 16)
        Me.Label58.TabIndex = 10
        Me.Label58.Text = "P&ort:"
        '
        'pnlPbxIp2
        '
        Me.pnlPbxIp2.Controls.Add(Me.pbxIP2)
        Me.pnlPbxIp2.Controls.Add(Me.lblIP2)
        Me.pnlPbxIp2.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPbxIp2.Location = New System.Drawing.Point(0, 303)
        Me.pnlPbxIp2.Name = "pnlPbxIp2"
        Me.pnlPbxIp2.Size = New System.Drawing.Size(484, 24)
        Me.pnlPbxIp2.TabIndex = 4
        '
        'pbxIP2
        '
        Me.pbxIP2.Location = New System.Drawing.Point(129, 1)
        Me.pbxIP2.Name = "pbxIP2"
        Me.pbxIP2.Size = New System.Drawing.Size(150, 20)
        Me.pbxIP2.TabIndex = 5
        '
        'lblIP2
        '
        Me.lblIP2.AutoSize = True
        Me.lblIP2.Location = New System.Drawing.Point(5, 1)
        Me.lblIP2.Name = "lblIP2"
        Me.lblIP2.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblIP2.Size = New System.Drawing.Size(60, 16)
        Me.lblIP2.TabIndex = 4
        Me.lblIP2.Text = "I&P address:"
        '
        'pnlPbxTsapi
        '
        Me.pnlPbxTsapi.Controls.Add(Me.pbxTsapiStream)
        Me.pnlPbxTsapi.Controls.Add(Me.Label115)
        Me.pnlPbxTsapi.Controls.Add(Me.Label62)
        Me.pnlPbxTsapi.Controls.Add(Me.pbxTsapiPassword)
        Me.pnlPbxTsapi.Controls.Add(Me.Label57)
        Me.pnlPbxTsapi.Controls.Add(Me.pbxTsapiUser)
        Me.pnlPbxTsapi.Controls.Add(Me.Label60)
        Me.pnlPbxTsapi.Controls.Add(Me.pbxTsapiServer)
        Me.pnlPbxTsapi.Controls.Add(Me.Label61)
        Me.pnlPbxTsapi.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPbxTsapi.Location = New System.Drawing.Point(0, 183)
        Me.pnlPbxTsapi.Name = "pnlPbxTsapi"
        Me.pnlPbxTsapi.Size = New System.Drawing.Size(484, 120)
        Me.pnlPbxTsapi.TabIndex = 26
        '
        'pbxTsapiStream
        '
        Me.pbxTsapiStream.Location = New System.Drawing.Point(129, 24)
        Me.pbxTsapiStream.Name = "pbxTsapiStream"
        Me.pbxTsapiStream.Size = New System.Drawing.Size(326, 20)
        Me.pbxTsapiStream.TabIndex = 9
        '
        'Label115
        '
        Me.Label115.AutoSize = True
        Me.Label115.Location = New System.Drawing.Point(5, 24)
        Me.Label115.Name = "Label115"
        Me.Label115.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label115.Size = New System.Drawing.Size(75, 16)
        Me.Label115.TabIndex = 8
        Me.Label115.Text = "TSAPI strea&m:"
        '
        'Label62
        '
        Me.Label62.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label62.Location = New System.Drawing.Point(5, 71)
        Me.Label62.Name = "Label62"
        Me.Label62.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label62.Size = New System.Drawing.Size(480, 34)
        Me.Label62.TabIndex = 19
        Me.Label62.Text = "Two sets of credentials are required. The first is for the telephone system. The " &
    "second is for the TSAPI server."
        '
        'pbxTsapiPassword
        '
        Me.pbxTsapiPassword.Location = New System.Drawing.Point(350, 47)
        Me.pbxTsapiPassword.Name = "pbxTsapiPassword"
        Me.pbxTsapiPassword.Size = New System.Drawing.Size(95, 20)
        Me.pbxTsapiPassword.TabIndex = 17
        Me.pbxTsapiPassword.UseSystemPasswordChar = True
        '
        'Label57
        '
        Me.Label57.AutoSize = True
        Me.Label57.Location = New System.Drawing.Point(287, 47)
        Me.Label57.Name = "Label57"
        Me.Label57.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label57.Size = New System.Drawing.Size(56, 16)
        Me.Label57.TabIndex = 18
        Me.Label57.Text = "Password:"
        '
        'pbxTsapiUser
        '
        Me.pbxTsapiUser.Location = New System.Drawing.Point(129, 47)
        Me.pbxTsapiUser.Name = "pbxTsapiUser"
        Me.pbxTsapiUser.Size = New System.Drawing.Size(150, 20)
        Me.pbxTsapiUser.TabIndex = 11
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Location = New System.Drawing.Point(5, 47)
        Me.Label60.Name = "Label60"
        Me.Label60.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label60.Size = New System.Drawing.Size(90, 16)
        Me.Label60.TabIndex = 10
        Me.Label60.Text = "TSAPI username:"
        '
        'pbxTsapiServer
        '
        Me.pbxTsapiServer.Location = New System.Drawing.Point(129, 1)
        Me.pbxTsapiServer.Name = "pbxTsapiServer"
        Me.pbxTsapiServer.Size = New System.Drawing.Size(150, 20)
        Me.pbxTsapiServer.TabIndex = 7
        '
        'Label61
        '
        Me.Label61.AutoSize = True
        Me.Label61.Location = New System.Drawing.Point(4, 2)
        Me.Label61.Name = "Label61"
        Me.Label61.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label61.Size = New System.Drawing.Size(73, 16)
        Me.Label61.TabIndex = 6
        Me.Label61.Text = "&TSAPI server:"
        '
        'pnlPbxIp
        '
        Me.pnlPbxIp.Controls.Add(Me.pbxIP)
        Me.pnlPbxIp.Controls.Add(Me.lblIP)
        Me.pnlPbxIp.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPbxIp.Location = New System.Drawing.Point(0, 159)
        Me.pnlPbxIp.Name = "pnlPbxIp"
        Me.pnlPbxIp.Size = New System.Drawing.Size(484, 24)
        Me.pnlPbxIp.TabIndex = 2
        '
        'pbxIP
        '
        Me.pbxIP.Location = New System.Drawing.Point(129, 1)
        Me.pbxIP.Name = "pbxIP"
        Me.pbxIP.Size = New System.Drawing.Size(150, 20)
        Me.pbxIP.TabIndex = 3
        '
        'lblIP
        '
        Me.lblIP.AutoSize = True
        Me.lblIP.Location = New System.Drawing.Point(5, 1)
        Me.lblIP.Name = "lblIP"
        Me.lblIP.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblIP.Size = New System.Drawing.Size(60, 16)
        Me.lblIP.TabIndex = 2
        Me.lblIP.Text = "&IP address:"
        '
        'pnlPBXVersion
        '
        Me.pnlPBXVersion.Controls.Add(Me.pbxVersion)
        Me.pnlPBXVersion.Controls.Add(Me.Label117)
        Me.pnlPBXVersion.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPBXVersion.Location = New System.Drawing.Point(0, 133)
        Me.pnlPBXVersion.Name = "pnlPBXVersion"
        Me.pnlPBXVersion.Size = New System.Drawing.Size(484, 26)
        Me.pnlPBXVersion.TabIndex = 29
        '
        'pbxVersion
        '
        Me.pbxVersion.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.pbxVersion.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.pbxVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.pbxVersion.FormattingEnabled = True
        Me.pbxVersion.Location = New System.Drawing.Point(129, 1)
        Me.pbxVersion.Name = "pbxVersion"
        Me.pbxVersion.Size = New System.Drawing.Size(150, 21)
        Me.pbxVersion.TabIndex = 3
        '
        'Label117
        '
        Me.Label117.AutoSize = True
        Me.Label117.Location = New System.Drawing.Point(5, 1)
        Me.Label117.Name = "Label117"
        Me.Label117.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label117.Size = New System.Drawing.Size(45, 16)
        Me.Label117.TabIndex = 2
        Me.Label117.Text = "&Version:"
        '
        'pnlMUX
        '
        Me.pnlMUX.Controls.Add(Me.pbxMUX)
        Me.pnlMUX.Controls.Add(Me.labelMUX)
        Me.pnlMUX.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMUX.Location = New System.Drawing.Point(0, 109)
        Me.pnlMUX.Name = "pnlMUX"
        Me.pnlMUX.Size = New System.Drawing.Size(484, 24)
        Me.pnlMUX.TabIndex = 30
        '
        'pbxMUX
        '
        Me.pbxMUX.AutoSize = True
        Me.pbxMUX.Location = New System.Drawing.Point(129, 4)
        Me.pbxMUX.Name = "pbxMUX"
        Me.pbxMUX.Size = New System.Drawing.Size(15, 14)
        Me.pbxMUX.TabIndex = 3
        Me.pbxMUX.UseVisualStyleBackColor = True
        '
        'labelMUX
        '
        Me.labelMUX.AutoSize = True
        Me.labelMUX.Location = New System.Drawing.Point(5, 1)
        Me.labelMUX.Name = "labelMUX"
        Me.labelMUX.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.labelMUX.Size = New System.Drawing.Size(89, 16)
        Me.labelMUX.TabIndex = 2
        Me.labelMUX.Text = "Connect to MU&X:"
        '
        'pnlPbxDemo
        '
        Me.pnlPbxDemo.Controls.Add(Me.pbxDemoAuto)
        Me.pnlPbxDemo.Controls.Add(Me.Label67)
        Me.pnlPbxDemo.Controls.Add(Me.pbxDemoNumbers)
        Me.pnlPbxDemo.Controls.Add(Me.Label26)
        Me.pnlPbxDemo.Controls.Add(Me.pbxDemoDuration)
        Me.pnlPbxDemo.Controls.Add(Me.Label127)
        Me.pnlPbxDemo.Controls.Add(Me.pbxDemoExts)
        Me.pnlPbxDemo.Controls.Add(Me.Label128)
        Me.pnlPbxDemo.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPbxDemo.Location = New System.Drawing.Point(0, 0)
        Me.pnlPbxDemo.Name = "pnlPbxDemo"
        Me.pnlPbxDemo.Size = New System.Drawing.Size(484, 109)
        Me.pnlPbxDemo.TabIndex = 31
        '
        'pbxDemoAuto
        '
        Me.pbxDemoAuto.AutoSize = True
        Me.pbxDemoAuto.Location = New System.Drawing.Point(129, 11)
        Me.pbxDemoAuto.Name = "pbxDemoAuto"
        Me.pbxDemoAuto.Size = New System.Drawing.Size(15, 14)
        Me.pbxDemoAuto.TabIndex = 20
        Me.pbxDemoAuto.UseVisualStyleBackColor = True
        '
        'Label67
        '
        Me.Label67.AutoSize = True
        Me.Label67.Location = New System.Drawing.Point(4, 8)
        Me.Label67.Name = "Label67"
        Me.Label67.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label67.Size = New System.Drawing.Size(75, 16)
        Me.Label67.TabIndex = 19
        Me.Label67.Text = "Call &generator:"
        '
        'pbxDemoNumbers
        '
        Me.pbxDemoNumbers.Location = New System.Drawing.Point(129, 53)
        Me.pbxDemoNumbers.Name = "pbxDemoNumbers"
        Me.pbxDemoNumbers.Size = New System.Drawing.Size(326, 20)
        Me.pbxDemoNumbers.TabIndex = 9
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(5, 53)
        Me.Label26.Name = "Label26"
        Me.Label26.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label26.Size = New System.Drawing.Size(91, 16)
        Me.Label26.TabIndex = 8
        Me.Label26.Text = "External &numbers:"
        '
        'pbxDemoDuration
        '
        Me.pbxDemoDuration.Location = New System.Drawing.Point(129, 76)
        Me.pbxDemoDuration.Name = "pbxDemoDuration"
        Me.pbxDemoDuration.Size = New System.Drawing.Size(150, 20)
        Me.pbxDemoDuration.TabIndex = 11
        '
        'Label127
        '
        Me.Label127.AutoSize = True
        Me.Label127.Location = New System.Drawing.Point(5, 76)
        Me.Label127.Name = "Label127"
        Me.Label127.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label127.Size = New System.Drawing.Size(90, 16)
        Me.Label127.TabIndex = 10
        Me.Label127.Text = "Call &length (secs):"
        '
        'pbxDemoExts
        '
        Me.pbxDemoExts.Location = New System.Drawing.Point(129, 30)
        Me.pbxDemoExts.Name = "pbxDemoExts"
        Me.pbxDemoExts.Size = New System.Drawing.Size(326, 20)
        Me.pbxDemoExts.TabIndex = 7
        '
        'Label128
        '
        Me.Label128.AutoSize = True
        Me.Label128.Location = New System.Drawing.Point(4, 31)
        Me.Label128.Name = "Label128"
        Me.Label128.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label128.Size = New System.Drawing.Size(61, 16)
        Me.Label128.TabIndex = 6
        Me.Label128.Text = "&Extensions:"
        '
        'pnlTapiOptions
        '
        Me.pnlTapiOptions.Controls.Add(Me.pnlTapiOptions1)
        Me.pnlTapiOptions.Controls.Add(Me.pnlTapiOptions2)
        Me.pnlTapiOptions.Controls.Add(Me.Label210)
        Me.pnlTapiOptions.Controls.Add(Me.Label211)
        Me.pnlTapiOptions.Controls.Add(Me.tapButtons)
        Me.pnlTapiOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTapiOptions.Location = New System.Drawing.Point(0, 0)
        Me.pnlTapiOptions.Name = "pnlTapiOptions"
        Me.pnlTapiOptions.Padding = New System.Windows.Forms.Padding(5)
        Me.pnlTapiOptions.Size = New System.Drawing.Size(496, 558)
        Me.pnlTapiOptions.TabIndex = 29
        Me.pnlTapiOptions.Visible = False
        '
        'pnlTapiOptions1
        '
        Me.pnlTapiOptions1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTapiOptions1.Controls.Add(Me.Label231)
        Me.pnlTapiOptions1.Controls.Add(Me.tapiSerialValid)
        Me.pnlTapiOptions1.Controls.Add(Me.Label230)
        Me.pnlTapiOptions1.Controls.Add(Me.tapiSerial)
        Me.pnlTapiOptions1.Controls.Add(Me.tapiRelease)
        Me.pnlTapiOptions1.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlTapiOptions1.Location = New System.Drawing.Point(9, 52)
        Me.pnlTapiOptions1.Name = "pnlTapiOptions1"
        Me.pnlTapiOptions1.Size = New System.Drawing.Size(475, 86)
        Me.pnlTapiOptions1.TabIndex = 104
        Me.pnlTapiOptions1.TabStop = False
        Me.pnlTapiOptions1.Text = "License"
        '
        'Label231
        '
        Me.Label231.AutoSize = True
        Me.Label231.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label231.Location = New System.Drawing.Point(8, 24)
        Me.Label231.Name = "Label231"
        Me.Label231.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label231.Size = New System.Drawing.Size(168, 16)
        Me.Label231.TabIndex = 125
        Me.Label231.Text = "Enter your serial number below"
        '
        'tapiSerialValid
        '
        Me.tapiSerialValid.BackColor = System.Drawing.Color.Transparent
        Me.tapiSerialValid.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tapiSerialValid.Location = New System.Drawing.Point(288, 58)
        Me.tapiSerialValid.Name = "tapiSerialValid"
        Me.tapiSerialValid.Size = New System.Drawing.Size(16, 16)
        Me.tapiSerialValid.TabIndex = 124
        '
        'Label230
        '
        Me.Label230.AutoSize = True
        Me.Label230.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label230.Location = New System.Drawing.Point(8, 55)
        Me.Label230.Name = "Label230"
        Me.Label230.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label230.Size = New System.Drawing.Size(81, 16)
        Me.Label230.TabIndex = 31
        Me.Label230.Text = "&Serial number:"
        '
        'tapiSerial
        '
        Me.tapiSerial.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tapiSerial.Location = New System.Drawing.Point(161, 55)
        Me.tapiSerial.Name = "tapiSerial"
        Me.tapiSerial.Size = New System.Drawing.Size(144, 22)
        Me.tapiSerial.TabIndex = 32
        '
        'tapiRelease
        '
        Me.tapiRelease.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tapiRelease.Image = CType(resources.GetObject("tapiRelease.Image"), System.Drawing.Image)
        Me.tapiRelease.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tapiRelease.Location = New System.Drawing.Point(309, 54)
        Me.tapiRelease.Name = "tapiRelease"
        Me.tapiRelease.Size = New System.Drawing.Size(146, 24)
        Me.tapiRelease.TabIndex = 36
        Me.tapiRelease.Text = "Re&lease license"
        Me.tapiRelease.UseVisualStyleBackColor = True
        Me.tapiRelease.Visible = False
        '
        'pnlTapiOptions2
        '
        Me.pnlTapiOptions2.Controls.Add(Me.tapMode2)
        Me.pnlTapiOptions2.Controls.Add(Me.tapRepresentTransfer)
        Me.pnlTapiOptions2.Controls.Add(Me.tapMode1)
        Me.pnlTapiOptions2.Controls.Add(Me.Label208)
        Me.pnlTapiOptions2.Controls.Add(Me.tapNumberName)
        Me.pnlTapiOptions2.Controls.Add(Me.Label212)
        Me.pnlTapiOptions2.Location = New System.Drawing.Point(9, 155)
        Me.pnlTapiOptions2.Name = "pnlTapiOptions2"
        Me.pnlTapiOptions2.Size = New System.Drawing.Size(477, 159)
        Me.pnlTapiOptions2.TabIndex = 103
        '
        'tapMode2
        '
        Me.tapMode2.AutoSize = True
        Me.tapMode2.Location = New System.Drawing.Point(181, 131)
        Me.tapMode2.Name = "tapMode2"
        Me.tapMode2.Size = New System.Drawing.Size(114, 17)
        Me.tapMode2.TabIndex = 105
        Me.tapMode2.Text = "Multiple extensions"
        Me.tapMode2.UseVisualStyleBackColor = True
        Me.tapMode2.Visible = False
        '
        'tapRepresentTransfer
        '
        Me.tapRepresentTransfer.AutoSize = True
        Me.tapRepresentTransfer.Location = New System.Drawing.Point(8, 67)
        Me.tapRepresentTransfer.Name = "tapRepresentTransfer"
        Me.tapRepresentTransfer.Size = New System.Drawing.Size(185, 17)
        Me.tapRepresentTransfer.TabIndex = 10
        Me.tapRepresentTransfer.Text = "&Present calls as new after transfer"
        Me.tapRepresentTransfer.UseVisualStyleBackColor = True
        '
        'tapMode1
        '
        Me.tapMode1.AutoSize = True
        Me.tapMode1.Checked = True
        Me.tapMode1.Location = New System.Drawing.Point(8, 131)
        Me.tapMode1.Name = "tapMode1"
        Me.tapMode1.Size = New System.Drawing.Size(102, 17)
        Me.tapMode1.TabIndex = 104
        Me.tapMode1.TabStop = True
        Me.tapMode1.Text = "Single extension"
        Me.tapMode1.UseVisualStyleBackColor = True
        Me.tapMode1.Visible = False
        '
        'Label208
        '
        Me.Label208.AutoSize = True
        Me.Label208.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label208.Location = New System.Drawing.Point(3, 10)
        Me.Label208.Name = "Label208"
        Me.Label208.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label208.Size = New System.Drawing.Size(127, 18)
        Me.Label208.TabIndex = 99
        Me.Label208.Text = "Number presentation"
        '
        'tapNumberName
        '
        Me.tapNumberName.AutoSize = True
        Me.tapNumberName.Location = New System.Drawing.Point(8, 44)
        Me.tapNumberName.Name = "tapNumberName"
        Me.tapNumberName.Size = New System.Drawing.Size(193, 17)
        Me.tapNumberName.TabIndex = 9
        Me.tapNumberName.Text = "Use extension &number as line name"
        Me.tapNumberName.UseVisualStyleBackColor = True
        '
        'Label212
        '
        Me.Label212.AutoSize = True
        Me.Label212.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label212.Location = New System.Drawing.Point(3, 104)
        Me.Label212.Name = "Label212"
        Me.Label212.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label212.Size = New System.Drawing.Size(39, 18)
        Me.Label212.TabIndex = 20
        Me.Label212.Text = "Mode"
        Me.Label212.Visible = False
        '
        'Label210
        '
        Me.Label210.AutoSize = True
        Me.Label210.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label210.Location = New System.Drawing.Point(7, 17)
        Me.Label210.Name = "Label210"
        Me.Label210.Size = New System.Drawing.Size(70, 21)
        Me.Label210.TabIndex = 30
        Me.Label210.Text = "Options"
        '
        'Label211
        '
        Me.Label211.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label211.Image = CType(resources.GetObject("Label211.Image"), System.Drawing.Image)
        Me.Label211.Location = New System.Drawing.Point(454, 11)
        Me.Label211.Name = "Label211"
        Me.Label211.Size = New System.Drawing.Size(32, 32)
        Me.Label211.TabIndex = 28
        '
        'tapButtons
        '
        Me.tapButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tapButtons.ColumnCount = 2
        Me.tapButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tapButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tapButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tapButtons.Controls.Add(Me.tapSave, 0, 0)
    End Sub

End Class
