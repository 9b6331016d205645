Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart2()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.setDialFocus.Text = "&Focus dialing"
        Me.setDialFocus.UseVisualStyleBackColor = True
        Me.setDialAppExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setDialAppExport.Enabled = False
        Me.setDialAppExport.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDialAppExport.Image = My.Resources.Resources.Export16
        Me.setDialAppExport.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.setDialAppExport.Location = New System.Drawing.Point(417, 345)
        Me.setDialAppExport.Name = "setDialAppExport"
        Me.setDialAppExport.Size = New System.Drawing.Size(100, 24)
        Me.setDialAppExport.TabIndex = 60
        Me.setDialAppExport.Text = "E&xport"
        Me.setDialAppExport.UseVisualStyleBackColor = True
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label1.Location = New System.Drawing.Point(46, 461)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 15)
        Me.Label1.TabIndex = 65
        Me.Label1.Text = "&Must start with:"
        Me.setDialValidStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.setDialValidStart.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDialValidStart.Location = New System.Drawing.Point(186, 458)
        Me.setDialValidStart.Name = "setDialValidStart"
        Me.setDialValidStart.Size = New System.Drawing.Size(53, 23)
        Me.setDialValidStart.TabIndex = 66
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label2.Location = New System.Drawing.Point(277, 433)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(101, 15)
        Me.Label2.TabIndex = 63
        Me.Label2.Text = "Ma&ximum length:"
        Me.setDialValidMax.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.setDialValidMax.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDialValidMax.Location = New System.Drawing.Point(417, 430)
        Me.setDialValidMax.Name = "setDialValidMax"
        Me.setDialValidMax.Size = New System.Drawing.Size(53, 23)
        Me.setDialValidMax.TabIndex = 64
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label3.Location = New System.Drawing.Point(46, 433)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 15)
        Me.Label3.TabIndex = 61
        Me.Label3.Text = "Mi&nimum length:"
        Me.setDialValidMin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.setDialValidMin.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDialValidMin.Location = New System.Drawing.Point(186, 430)
        Me.setDialValidMin.Name = "setDialValidMin"
        Me.setDialValidMin.Size = New System.Drawing.Size(53, 23)
        Me.setDialValidMin.TabIndex = 62
        Me.Label22.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label22.Location = New System.Drawing.Point(14, 398)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(323, 15)
        Me.Label22.TabIndex = 55
        Me.Label22.Text = "Choose the criteria to use when searching for valid numbers"
        Me.Label23.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label23.BackColor = System.Drawing.Color.Silver
        Me.Label23.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label23.Location = New System.Drawing.Point(15, 382)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(502, 1)
        Me.Label23.TabIndex = 54
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label21.Location = New System.Drawing.Point(14, 153)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(302, 15)
        Me.Label21.TabIndex = 53
        Me.Label21.Text = "Select the applications and web sites to use dialing from"
        Me.setDialTapi.AutoSize = True
        Me.setDialTapi.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDialTapi.Location = New System.Drawing.Point(244, 73)
        Me.setDialTapi.Name = "setDialTapi"
        Me.setDialTapi.Size = New System.Drawing.Size(178, 19)
        Me.setDialTapi.TabIndex = 51
        Me.setDialTapi.Text = "&TAPI dialing (requires restart)"
        Me.setDialTapi.UseVisualStyleBackColor = True
        Me.Label18.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label18.BackColor = System.Drawing.Color.Silver
        Me.Label18.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label18.Location = New System.Drawing.Point(15, 136)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(502, 1)
        Me.Label18.TabIndex = 51
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label19.Location = New System.Drawing.Point(14, 18)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(199, 15)
        Me.Label19.TabIndex = 50
        Me.Label19.Text = "Select the methods of dialing to use:"
        Me.grdDialing.AllowUserToAddRows = False
        Me.grdDialing.AllowUserToDeleteRows = False
        Me.grdDialing.AllowUserToResizeRows = False
        DataGridViewCellStyle9.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.grdDialing.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle9
        Me.grdDialing.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdDialing.BackgroundColor = System.Drawing.Color.White
        Me.grdDialing.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdDialing.ColumnHeadersHeight = 25
        Me.grdDialing.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.grdDialing.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column10, Me.Column2, Me.Column1, Me.Column8, Me.Column9})
        Me.grdDialing.Location = New System.Drawing.Point(14, 177)
        Me.grdDialing.MultiSelect = False
        Me.grdDialing.Name = "grdDialing"
        Me.grdDialing.ReadOnly = True
        Me.grdDialing.RowHeadersVisible = False
        Me.grdDialing.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdDialing.Size = New System.Drawing.Size(503, 161)
        Me.grdDialing.TabIndex = 55
        Me.Column10.HeaderText = ""
        Me.Column10.Name = "Column10"
        Me.Column10.ReadOnly = True
        Me.Column10.Width = 20
        Me.Column2.HeaderText = "Type"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.Width = 80
        Me.Column1.HeaderText = "Application/Domain"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Width = 140
        Me.Column8.HeaderText = "Form/Page"
        Me.Column8.Name = "Column8"
        Me.Column8.ReadOnly = True
        Me.Column8.Width = 140
        Me.Column9.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column9.HeaderText = "Textbox"
        Me.Column9.Name = "Column9"
        Me.Column9.ReadOnly = True
        Me.setDialWebLink.AutoSize = True
        Me.setDialWebLink.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDialWebLink.Location = New System.Drawing.Point(46, 97)
        Me.setDialWebLink.Name = "setDialWebLink"
        Me.setDialWebLink.Size = New System.Drawing.Size(118, 19)
        Me.setDialWebLink.TabIndex = 52
        Me.setDialWebLink.Text = "&Web page dialing"
        Me.setDialWebLink.UseVisualStyleBackColor = True
        Me.setDialApp.AutoSize = True
        Me.setDialApp.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDialApp.Location = New System.Drawing.Point(244, 49)
        Me.setDialApp.Name = "setDialApp"
        Me.setDialApp.Size = New System.Drawing.Size(126, 19)
        Me.setDialApp.TabIndex = 49
        Me.setDialApp.Text = "Application &dialing"
        Me.setDialApp.UseVisualStyleBackColor = True
        Me.setDialAppImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setDialAppImport.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDialAppImport.Image = My.Resources.Resources.Import16
        Me.setDialAppImport.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.setDialAppImport.Location = New System.Drawing.Point(317, 345)
        Me.setDialAppImport.Name = "setDialAppImport"
        Me.setDialAppImport.Size = New System.Drawing.Size(100, 24)
        Me.setDialAppImport.TabIndex = 59
        Me.setDialAppImport.Text = "&Import"
        Me.setDialAppImport.UseVisualStyleBackColor = True
        Me.setDialAppEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setDialAppEdit.Enabled = False
        Me.setDialAppEdit.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDialAppEdit.Image = My.Resources.Resources.Edit16
        Me.setDialAppEdit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.setDialAppEdit.Location = New System.Drawing.Point(117, 345)
        Me.setDialAppEdit.Name = "setDialAppEdit"
        Me.setDialAppEdit.Size = New System.Drawing.Size(100, 24)
        Me.setDialAppEdit.TabIndex = 57
        Me.setDialAppEdit.Text = "&Edit"
        Me.setDialAppEdit.UseVisualStyleBackColor = True
        Me.setDialAppDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setDialAppDelete.Enabled = False
        Me.setDialAppDelete.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDialAppDelete.Image = My.Resources.Resources.Delete16
        Me.setDialAppDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.setDialAppDelete.Location = New System.Drawing.Point(217, 345)
        Me.setDialAppDelete.Name = "setDialAppDelete"
        Me.setDialAppDelete.Size = New System.Drawing.Size(100, 24)
        Me.setDialAppDelete.TabIndex = 58
        Me.setDialAppDelete.Text = "&Remove"
        Me.setDialAppDelete.UseVisualStyleBackColor = True
        Me.setDialAppAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setDialAppAdd.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDialAppAdd.Image = My.Resources.Resources.Add16
        Me.setDialAppAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.setDialAppAdd.Location = New System.Drawing.Point(17, 345)
        Me.setDialAppAdd.Name = "setDialAppAdd"
        Me.setDialAppAdd.Size = New System.Drawing.Size(100, 24)
        Me.setDialAppAdd.TabIndex = 56
        Me.setDialAppAdd.Text = "&Add"
        Me.setDialAppAdd.UseVisualStyleBackColor = True
        Me.setDialClipboard.AutoSize = True
        Me.setDialClipboard.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDialClipboard.Location = New System.Drawing.Point(46, 49)
        Me.setDialClipboard.Name = "setDialClipboard"
        Me.setDialClipboard.Size = New System.Drawing.Size(117, 19)
        Me.setDialClipboard.TabIndex = 48
        Me.setDialClipboard.Text = "&Clipboard dialing"
        Me.setDialClipboard.UseVisualStyleBackColor = True
        Me.btnDialHelper.Image = My.Resources.Resources.Dialingoptions16
        Me.btnDialHelper.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDialHelper.Location = New System.Drawing.Point(239, 71)
        Me.btnDialHelper.Name = "btnDialHelper"
        Me.btnDialHelper.Size = New System.Drawing.Size(174, 25)
        Me.btnDialHelper.TabIndex = 53
        Me.btnDialHelper.Text = "Dialing &handlers..."
        Me.btnDialHelper.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDialHelper.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDialHelper.UseVisualStyleBackColor = True
        Me.btnDialHelper.Visible = False
        Me.pnlEvents.AutoScroll = True
        Me.pnlEvents.Controls.Add(Me.Label105)
        Me.pnlEvents.Controls.Add(Me.pnlEventsMessage)
        Me.pnlEvents.Controls.Add(Me.pnlEventsCall)
        Me.pnlEvents.Controls.Add(Me.pnlEvents2)
        Me.pnlEvents.Controls.Add(Me.setRingingAction)
        Me.pnlEvents.Controls.Add(Me.setAnswerAction)
        Me.pnlEvents.Controls.Add(Me.setOutboundAction)
        Me.pnlEvents.Controls.Add(Me.Label6)
        Me.pnlEvents.Controls.Add(Me.Label33)
        Me.pnlEvents.Controls.Add(Me.Label32)
        Me.pnlEvents.Controls.Add(Me.Label14)
        Me.pnlEvents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEvents.Location = New System.Drawing.Point(0, 0)
        Me.pnlEvents.Name = "pnlEvents"
        Me.pnlEvents.Size = New System.Drawing.Size(528, 495)
        Me.pnlEvents.TabIndex = 64
        Me.pnlEvents.Visible = False
        Me.Label105.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label105.BackColor = System.Drawing.Color.Silver
        Me.Label105.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label105.Location = New System.Drawing.Point(15, 126)
        Me.Label105.Name = "Label105"
        Me.Label105.Size = New System.Drawing.Size(498, 1)
        Me.Label105.TabIndex = 75
        Me.pnlEventsMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlEventsMessage.Controls.Add(Me.Label36)
        Me.pnlEventsMessage.Controls.Add(Me.btnMessagePlay)
        Me.pnlEventsMessage.Controls.Add(Me.btnMessageLoad)
        Me.pnlEventsMessage.Controls.Add(Me.setMessageSound)
        Me.pnlEventsMessage.Controls.Add(Me.Label58)
        Me.pnlEventsMessage.Location = New System.Drawing.Point(4, 127)
        Me.pnlEventsMessage.Name = "pnlEventsMessage"
        Me.pnlEventsMessage.Size = New System.Drawing.Size(522, 68)
        Me.pnlEventsMessage.TabIndex = 56
        Me.Label36.AutoSize = True
        Me.Label36.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label36.Location = New System.Drawing.Point(9, 10)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(290, 15)
        Me.Label36.TabIndex = 55
        Me.Label36.Text = "Select the sounds to play when messages are received"
        Me.btnMessagePlay.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMessagePlay.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnMessagePlay.Image = My.Resources.Resources.Play16
        Me.btnMessagePlay.Location = New System.Drawing.Point(462, 38)
        Me.btnMessagePlay.Name = "btnMessagePlay"
        Me.btnMessagePlay.Size = New System.Drawing.Size(24, 22)
        Me.btnMessagePlay.TabIndex = 22
        Me.btnMessagePlay.UseVisualStyleBackColor = True
        Me.btnMessageLoad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMessageLoad.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnMessageLoad.Location = New System.Drawing.Point(487, 38)
        Me.btnMessageLoad.Name = "btnMessageLoad"
        Me.btnMessageLoad.Size = New System.Drawing.Size(24, 22)
        Me.btnMessageLoad.TabIndex = 23
        Me.btnMessageLoad.Text = "..."
        Me.btnMessageLoad.UseVisualStyleBackColor = True
        Me.setMessageSound.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setMessageSound.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setMessageSound.Location = New System.Drawing.Point(140, 38)
        Me.setMessageSound.Name = "setMessageSound"
        Me.setMessageSound.Size = New System.Drawing.Size(317, 23)
        Me.setMessageSound.TabIndex = 21
        Me.Label58.AutoSize = True
        Me.Label58.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label58.Location = New System.Drawing.Point(9, 42)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(83, 15)
        Me.Label58.TabIndex = 20
        Me.Label58.Text = "&New message:"
        Me.pnlEventsCall.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlEventsCall.Controls.Add(Me.Label15)
        Me.pnlEventsCall.Controls.Add(Me.Label76)
        Me.pnlEventsCall.Controls.Add(Me.Label40)
        Me.pnlEventsCall.Controls.Add(Me.setRingingSound)
        Me.pnlEventsCall.Controls.Add(Me.btnRingingLoad)
        Me.pnlEventsCall.Controls.Add(Me.Label41)
        Me.pnlEventsCall.Controls.Add(Me.setWaitingSound)
        Me.pnlEventsCall.Controls.Add(Me.btnWaitingLoad)
        Me.pnlEventsCall.Controls.Add(Me.setSoundMute)
        Me.pnlEventsCall.Controls.Add(Me.btnRingingPlay)
        Me.pnlEventsCall.Controls.Add(Me.btnWaitingPlay)
        Me.pnlEventsCall.Location = New System.Drawing.Point(4, 194)
        Me.pnlEventsCall.Name = "pnlEventsCall"
        Me.pnlEventsCall.Size = New System.Drawing.Size(522, 121)
        Me.pnlEventsCall.TabIndex = 56
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label15.Location = New System.Drawing.Point(9, 10)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(262, 15)
        Me.Label15.TabIndex = 36
        Me.Label15.Text = "Select the sounds to play when calls are received"
        Me.Label76.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label76.BackColor = System.Drawing.Color.Silver
        Me.Label76.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label76.Location = New System.Drawing.Point(13, 119)
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(498, 1)
        Me.Label76.TabIndex = 52
        Me.Label40.AutoSize = True
        Me.Label40.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label40.Location = New System.Drawing.Point(9, 39)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(67, 15)
        Me.Label40.TabIndex = 24
        Me.Label40.Text = "On rin&ging:"
        Me.setRingingSound.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setRingingSound.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setRingingSound.Location = New System.Drawing.Point(140, 35)
        Me.setRingingSound.Name = "setRingingSound"
        Me.setRingingSound.Size = New System.Drawing.Size(317, 23)
        Me.setRingingSound.TabIndex = 25
        Me.btnRingingLoad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRingingLoad.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnRingingLoad.Location = New System.Drawing.Point(487, 35)
        Me.btnRingingLoad.Name = "btnRingingLoad"
        Me.btnRingingLoad.Size = New System.Drawing.Size(24, 22)
        Me.btnRingingLoad.TabIndex = 27
        Me.btnRingingLoad.Text = "..."
        Me.btnRingingLoad.UseVisualStyleBackColor = True
        Me.Label41.AutoSize = True
        Me.Label41.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label41.Location = New System.Drawing.Point(9, 65)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(72, 15)
        Me.Label41.TabIndex = 28
        Me.Label41.Text = "Call &waiting:"
        Me.setWaitingSound.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setWaitingSound.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setWaitingSound.Location = New System.Drawing.Point(140, 61)
        Me.setWaitingSound.Name = "setWaitingSound"
        Me.setWaitingSound.Size = New System.Drawing.Size(317, 23)
        Me.setWaitingSound.TabIndex = 29
        Me.btnWaitingLoad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnWaitingLoad.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnWaitingLoad.Location = New System.Drawing.Point(487, 61)
        Me.btnWaitingLoad.Name = "btnWaitingLoad"
        Me.btnWaitingLoad.Size = New System.Drawing.Size(24, 22)
        Me.btnWaitingLoad.TabIndex = 31
        Me.btnWaitingLoad.Text = "..."
        Me.btnWaitingLoad.UseVisualStyleBackColor = True
        Me.setSoundMute.AutoSize = True
        Me.setSoundMute.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setSoundMute.Location = New System.Drawing.Point(140, 93)
        Me.setSoundMute.Name = "setSoundMute"
        Me.setSoundMute.Size = New System.Drawing.Size(211, 19)
        Me.setSoundMute.TabIndex = 32
        Me.setSoundMute.Text = "&Mute speaker when call in progress"
        Me.setSoundMute.UseVisualStyleBackColor = True
        Me.btnRingingPlay.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRingingPlay.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnRingingPlay.Image = My.Resources.Resources.Play16
        Me.btnRingingPlay.Location = New System.Drawing.Point(462, 35)
        Me.btnRingingPlay.Name = "btnRingingPlay"
        Me.btnRingingPlay.Size = New System.Drawing.Size(24, 22)
        Me.btnRingingPlay.TabIndex = 26
        Me.btnRingingPlay.UseVisualStyleBackColor = True
        Me.btnWaitingPlay.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnWaitingPlay.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnWaitingPlay.Image = My.Resources.Resources.Play16
        Me.btnWaitingPlay.Location = New System.Drawing.Point(462, 61)
        Me.btnWaitingPlay.Name = "btnWaitingPlay"
        Me.btnWaitingPlay.Size = New System.Drawing.Size(24, 22)
        Me.btnWaitingPlay.TabIndex = 30
        Me.btnWaitingPlay.UseVisualStyleBackColor = True
        Me.pnlEvents2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlEvents2.Controls.Add(Me.setEventExport)
        Me.pnlEvents2.Controls.Add(Me.Label48)
        Me.pnlEvents2.Controls.Add(Me.Label62)
        Me.pnlEvents2.Controls.Add(Me.grdEvents)
        Me.pnlEvents2.Controls.Add(Me.setEventImport)
        Me.pnlEvents2.Controls.Add(Me.setEventEdit)
        Me.pnlEvents2.Controls.Add(Me.setEventDelete)
        Me.pnlEvents2.Controls.Add(Me.setEventAdd)
        Me.pnlEvents2.Location = New System.Drawing.Point(9, 314)
        Me.pnlEvents2.Name = "pnlEvents2"
        Me.pnlEvents2.Size = New System.Drawing.Size(512, 168)
        Me.pnlEvents2.TabIndex = 74
        Me.setEventExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setEventExport.Enabled = False
        Me.setEventExport.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setEventExport.Image = My.Resources.Resources.Export16
        Me.setEventExport.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.setEventExport.Location = New System.Drawing.Point(407, 127)
        Me.setEventExport.Name = "setEventExport"
        Me.setEventExport.Size = New System.Drawing.Size(100, 24)
        Me.setEventExport.TabIndex = 71
        Me.setEventExport.Text = "E&xport"
        Me.setEventExport.UseVisualStyleBackColor = True
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(42, 92)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(0, 15)
        Me.Label48.TabIndex = 62
        Me.Label62.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label62.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label62.Location = New System.Drawing.Point(4, 0)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(507, 31)
        Me.Label62.TabIndex = 53
        Me.Label62.Text = "Use following external programs when selected events occur"
        Me.Label62.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.grdEvents.AllowUserToAddRows = False
        Me.grdEvents.AllowUserToDeleteRows = False
        Me.grdEvents.AllowUserToResizeRows = False
        DataGridViewCellStyle10.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.grdEvents.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle10
        Me.grdEvents.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdEvents.BackgroundColor = System.Drawing.Color.White
        Me.grdEvents.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdEvents.ColumnHeadersHeight = 25
        Me.grdEvents.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.grdEvents.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn7, Me.DataGridViewTextBoxColumn16, Me.DataGridViewTextBoxColumn18, Me.DataGridViewTextBoxColumn17, Me.Column13})
        Me.grdEvents.Location = New System.Drawing.Point(4, 31)
        Me.grdEvents.MultiSelect = False
        Me.grdEvents.Name = "grdEvents"
        Me.grdEvents.ReadOnly = True
        Me.grdEvents.RowHeadersVisible = False
        Me.grdEvents.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdEvents.Size = New System.Drawing.Size(503, 91)
        Me.grdEvents.TabIndex = 33
        Me.DataGridViewImageColumn7.HeaderText = ""
        Me.DataGridViewImageColumn7.ImageLayout = System.Windows.Forms.DataGridViewImageCellLayout.Stretch
        Me.DataGridViewImageColumn7.Name = "DataGridViewImageColumn7"
        Me.DataGridViewImageColumn7.ReadOnly = True
        Me.DataGridViewImageColumn7.Width = 20
        Me.DataGridViewTextBoxColumn16.HeaderText = "Event"
        Me.DataGridViewTextBoxColumn16.Name = "DataGridViewTextBoxColumn16"
        Me.DataGridViewTextBoxColumn16.ReadOnly = True
        Me.DataGridViewTextBoxColumn18.HeaderText = "Condition"
        Me.DataGridViewTextBoxColumn18.Name = "DataGridViewTextBoxColumn18"
        Me.DataGridViewTextBoxColumn18.ReadOnly = True
        Me.DataGridViewTextBoxColumn18.Visible = False
        Me.DataGridViewTextBoxColumn17.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn17.FillWeight = 50.0!
        Me.DataGridViewTextBoxColumn17.HeaderText = "Program"
        Me.DataGridViewTextBoxColumn17.Name = "DataGridViewTextBoxColumn17"
        Me.DataGridViewTextBoxColumn17.ReadOnly = True
        Me.Column13.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column13.FillWeight = 50.0!
        Me.Column13.HeaderText = "Parameters"
        Me.Column13.Name = "Column13"
        Me.Column13.ReadOnly = True
        Me.setEventImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setEventImport.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setEventImport.Image = My.Resources.Resources.Import16
        Me.setEventImport.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.setEventImport.Location = New System.Drawing.Point(307, 127)
        Me.setEventImport.Name = "setEventImport"
        Me.setEventImport.Size = New System.Drawing.Size(100, 24)
        Me.setEventImport.TabIndex = 70
        Me.setEventImport.Text = "&Import"
        Me.setEventImport.UseVisualStyleBackColor = True
        Me.setEventEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setEventEdit.Enabled = False
        Me.setEventEdit.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setEventEdit.Image = My.Resources.Resources.Edit16
        Me.setEventEdit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.setEventEdit.Location = New System.Drawing.Point(107, 127)
        Me.setEventEdit.Name = "setEventEdit"
        Me.setEventEdit.Size = New System.Drawing.Size(100, 24)
        Me.setEventEdit.TabIndex = 68
        Me.setEventEdit.Text = "&Edit"
        Me.setEventEdit.UseVisualStyleBackColor = True
        Me.setEventDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setEventDelete.Enabled = False
        Me.setEventDelete.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setEventDelete.Image = My.Resources.Resources.Delete16
        Me.setEventDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.setEventDelete.Location = New System.Drawing.Point(207, 127)
        Me.setEventDelete.Name = "setEventDelete"
        Me.setEventDelete.Size = New System.Drawing.Size(100, 24)
        Me.setEventDelete.TabIndex = 69
        Me.setEventDelete.Text = "&Remove"
        Me.setEventDelete.UseVisualStyleBackColor = True
        Me.setEventAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setEventAdd.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setEventAdd.Image = My.Resources.Resources.Add16
        Me.setEventAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.setEventAdd.Location = New System.Drawing.Point(7, 127)
        Me.setEventAdd.Name = "setEventAdd"
        Me.setEventAdd.Size = New System.Drawing.Size(100, 24)
        Me.setEventAdd.TabIndex = 67
        Me.setEventAdd.Text = "&Add"
        Me.setEventAdd.UseVisualStyleBackColor = True
        Me.setRingingAction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setRingingAction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.setRingingAction.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setRingingAction.FormattingEnabled = True
        Me.setRingingAction.Location = New System.Drawing.Point(144, 35)
        Me.setRingingAction.Name = "setRingingAction"
        Me.setRingingAction.Size = New System.Drawing.Size(370, 23)
        Me.setRingingAction.TabIndex = 15
        Me.setAnswerAction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setAnswerAction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.setAnswerAction.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setAnswerAction.FormattingEnabled = True
        Me.setAnswerAction.Location = New System.Drawing.Point(144, 61)
        Me.setAnswerAction.Name = "setAnswerAction"
        Me.setAnswerAction.Size = New System.Drawing.Size(370, 23)
        Me.setAnswerAction.TabIndex = 17
        Me.setOutboundAction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setOutboundAction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.setOutboundAction.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setOutboundAction.FormattingEnabled = True
        Me.setOutboundAction.Location = New System.Drawing.Point(144, 87)
        Me.setOutboundAction.Name = "setOutboundAction"
        Me.setOutboundAction.Size = New System.Drawing.Size(370, 23)
        Me.setOutboundAction.TabIndex = 19
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label6.Location = New System.Drawing.Point(13, 90)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(82, 15)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "On &outbound:"
        Me.Label33.AutoSize = True
        Me.Label33.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label33.Location = New System.Drawing.Point(13, 64)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(66, 15)
        Me.Label33.TabIndex = 16
        Me.Label33.Text = "On &answer:"
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label32.Location = New System.Drawing.Point(13, 38)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(67, 15)
        Me.Label32.TabIndex = 14
        Me.Label32.Text = "On &ringing:"
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label14.Location = New System.Drawing.Point(13, 11)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(265, 15)
        Me.Label14.TabIndex = 35
        Me.Label14.Text = "Select the action to take place when calls happen"
        Me.pnlMobility.AutoScroll = True
        Me.pnlMobility.Controls.Add(Me.Panel8)
        Me.pnlMobility.Controls.Add(Me.Panel12)
        Me.pnlMobility.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMobility.Location = New System.Drawing.Point(0, 0)
        Me.pnlMobility.Name = "pnlMobility"
        Me.pnlMobility.Size = New System.Drawing.Size(528, 495)
        Me.pnlMobility.TabIndex = 66
        Me.pnlMobility.Visible = False
        Me.Panel8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel8.Controls.Add(Me.mobEnable2)
        Me.Panel8.Controls.Add(Me.Label67)
        Me.Panel8.Controls.Add(Me.mobDevice2)
        Me.Panel8.Controls.Add(Me.Label68)
        Me.Panel8.Controls.Add(Me.Label69)
        Me.Panel8.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Panel8.Location = New System.Drawing.Point(8, 180)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(511, 85)
        Me.Panel8.TabIndex = 47
        Me.mobEnable2.AutoSize = True
        Me.mobEnable2.Location = New System.Drawing.Point(16, 13)
        Me.mobEnable2.Name = "mobEnable2"
        Me.mobEnable2.Size = New System.Drawing.Size(121, 19)
        Me.mobEnable2.TabIndex = 50
        Me.mobEnable2.Text = "Use &Mobex device"
        Me.mobEnable2.UseVisualStyleBackColor = True
        Me.Label67.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label67.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label67.Location = New System.Drawing.Point(248, 35)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(260, 42)
        Me.Label67.TabIndex = 27
        Me.Label67.Text = "Enter the extension number of your Mobex device"
        Me.mobDevice2.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mobDevice2.Location = New System.Drawing.Point(97, 40)
        Me.mobDevice2.Name = "mobDevice2"
        Me.mobDevice2.Size = New System.Drawing.Size(128, 23)
        Me.mobDevice2.TabIndex = 52
        Me.Label68.AutoSize = True
        Me.Label68.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label68.Location = New System.Drawing.Point(13, 43)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(60, 15)
        Me.Label68.TabIndex = 51
        Me.Label68.Text = "E&xtension:"
        Me.Label69.BackColor = System.Drawing.Color.Silver
        Me.Label69.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label69.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label69.Location = New System.Drawing.Point(0, 0)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(511, 1)
        Me.Label69.TabIndex = 45
        Me.Panel12.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel12.Controls.Add(Me.pnlPassword2)
        Me.Panel12.Controls.Add(Me.Label70)
        Me.Panel12.Controls.Add(Me.mobSoftphone)
        Me.Panel12.Controls.Add(Me.mobEnable)
        Me.Panel12.Controls.Add(Me.mobDevice)
        Me.Panel12.Controls.Add(Me.Label71)
        Me.Panel12.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Panel12.Location = New System.Drawing.Point(8, 7)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(511, 176)
        Me.Panel12.TabIndex = 44
        Me.pnlPassword2.Controls.Add(Me.mobUser)
        Me.pnlPassword2.Controls.Add(Me.Label127)
        Me.pnlPassword2.Controls.Add(Me.mobPassword)
        Me.pnlPassword2.Controls.Add(Me.Label87)
        Me.pnlPassword2.Location = New System.Drawing.Point(2, 135)
        Me.pnlPassword2.Name = "pnlPassword2"
        Me.pnlPassword2.Size = New System.Drawing.Size(499, 28)
        Me.pnlPassword2.TabIndex = 50
        Me.pnlPassword2.Visible = False
        Me.mobUser.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mobUser.Location = New System.Drawing.Point(95, 4)
        Me.mobUser.Name = "mobUser"
        Me.mobUser.Size = New System.Drawing.Size(128, 23)
        Me.mobUser.TabIndex = 52
        Me.Label127.AutoSize = True
        Me.Label127.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label127.Location = New System.Drawing.Point(11, 7)
        Me.Label127.Name = "Label127"
        Me.Label127.Size = New System.Drawing.Size(33, 15)
        Me.Label127.TabIndex = 51
        Me.Label127.Text = "&User:"
        Me.mobPassword.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mobPassword.Location = New System.Drawing.Point(331, 4)
        Me.mobPassword.Name = "mobPassword"
        Me.mobPassword.Size = New System.Drawing.Size(128, 23)
        Me.mobPassword.TabIndex = 54
        Me.mobPassword.UseSystemPasswordChar = True
        Me.Label87.AutoSize = True
        Me.Label87.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label87.Location = New System.Drawing.Point(246, 7)
        Me.Label87.Name = "Label87"
        Me.Label87.Size = New System.Drawing.Size(60, 15)
        Me.Label87.TabIndex = 53
        Me.Label87.Text = "&Password:"
        Me.Label70.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label70.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label70.Location = New System.Drawing.Point(13, 8)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(496, 52)
        Me.Label70.TabIndex = 51
        Me.Label70.Text = "Mobility requires specific telephone system configuration. To use Mobility please" & _
            " configure the telephone system appropriately and enter the matching configuratio" & _
            "n below. "
        ' mobSoftphone
        Me.mobSoftphone.AutoSize = True
        Me.mobSoftphone.Location = New System.Drawing.Point(248, 115)
        Me.mobSoftphone.Name = "mobSoftphone"
        Me.mobSoftphone.Size = New System.Drawing.Size(102, 19)
        Me.mobSoftphone.TabIndex = 49
        Me.mobSoftphone.Text = "Use so&ftphone"
        Me.mobSoftphone.UseVisualStyleBackColor = True
        Me.mobSoftphone.Visible = False
        Me.mobEnable.AutoSize = True
        Me.mobEnable.Location = New System.Drawing.Point(16, 85)
        Me.mobEnable.Name = "mobEnable"
        Me.mobEnable.Size = New System.Drawing.Size(139, 19)
        Me.mobEnable.TabIndex = 46
        Me.mobEnable.Text = "&Use second extension"
        Me.mobEnable.UseVisualStyleBackColor = True
        Me.mobDevice.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.mobDevice.Location = New System.Drawing.Point(97, 112)
        Me.mobDevice.Name = "mobDevice"
        Me.mobDevice.Size = New System.Drawing.Size(128, 23)
        Me.mobDevice.TabIndex = 48
        Me.Label71.AutoSize = True
        Me.Label71.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label71.Location = New System.Drawing.Point(13, 115)
        Me.Label71.Name = "Label71"
        Me.Label71.Size = New System.Drawing.Size(60, 15)
        Me.Label71.TabIndex = 47
        Me.Label71.Text = "&Extension:"
        Me.pnlAudio.AutoScroll = True
        Me.pnlAudio.Controls.Add(Me.GroupBox2)
        Me.pnlAudio.Controls.Add(Me.GroupBox1)
        Me.pnlAudio.Controls.Add(Me.Panel13)
        Me.pnlAudio.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlAudio.Location = New System.Drawing.Point(0, 0)
        Me.pnlAudio.Name = "pnlAudio"
        Me.pnlAudio.Size = New System.Drawing.Size(528, 495)
        Me.pnlAudio.TabIndex = 67
        Me.pnlAudio.Visible = False
        Me.GroupBox2.Controls.Add(Me.LstCodecs)
        Me.GroupBox2.Location = New System.Drawing.Point(19, 339)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(462, 85)
        Me.GroupBox2.TabIndex = 72
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Co&decs"
        Me.LstCodecs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LstCodecs.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LstCodecs.CheckOnClick = True
        Me.LstCodecs.ColumnWidth = 150
        Me.LstCodecs.FormattingEnabled = True
        Me.LstCodecs.IntegralHeight = False
        Me.LstCodecs.Location = New System.Drawing.Point(6, 22)
        Me.LstCodecs.MultiColumn = True
        Me.LstCodecs.Name = "LstCodecs"
        Me.LstCodecs.Size = New System.Drawing.Size(451, 57)
        Me.LstCodecs.TabIndex = 73
        Me.GroupBox1.Controls.Add(Me.cmbNR)
        Me.GroupBox1.Controls.Add(Me.cmbAGC)
        Me.GroupBox1.Controls.Add(Me.cmbEcho)
        Me.GroupBox1.Controls.Add(Me.Label38)
        Me.GroupBox1.Controls.Add(Me.Label88)
        Me.GroupBox1.Controls.Add(Me.Label89)
        Me.GroupBox1.Location = New System.Drawing.Point(19, 206)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(462, 122)
        Me.GroupBox1.TabIndex = 66
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "&Options"
        Me.cmbNR.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbNR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNR.FormattingEnabled = True
        Me.cmbNR.Location = New System.Drawing.Point(181, 84)
        Me.cmbNR.Name = "cmbNR"
        Me.cmbNR.Size = New System.Drawing.Size(269, 23)
        Me.cmbNR.TabIndex = 72
        Me.cmbAGC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbAGC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAGC.FormattingEnabled = True
        Me.cmbAGC.Location = New System.Drawing.Point(181, 55)
        Me.cmbAGC.Name = "cmbAGC"
        Me.cmbAGC.Size = New System.Drawing.Size(269, 23)
        Me.cmbAGC.TabIndex = 70
        Me.cmbEcho.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbEcho.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEcho.FormattingEnabled = True
        Me.cmbEcho.Location = New System.Drawing.Point(181, 26)
        Me.cmbEcho.Name = "cmbEcho"
        Me.cmbEcho.Size = New System.Drawing.Size(269, 23)
        Me.cmbEcho.TabIndex = 64
        Me.Label38.AutoSize = True
        Me.Label38.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label38.Location = New System.Drawing.Point(7, 89)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(94, 15)
        Me.Label38.TabIndex = 69
        Me.Label38.Text = "&Noise reduction:"
        Me.Label88.AutoSize = True
        Me.Label88.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label88.Location = New System.Drawing.Point(7, 60)
        Me.Label88.Name = "Label88"
        Me.Label88.Size = New System.Drawing.Size(103, 15)
        Me.Label88.TabIndex = 69
        Me.Label88.Text = "&Auto gain control:"
        Me.Label89.AutoSize = True
        Me.Label89.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label89.Location = New System.Drawing.Point(7, 31)
        Me.Label89.Name = "Label89"
        Me.Label89.Size = New System.Drawing.Size(103, 15)
        Me.Label89.TabIndex = 67
        Me.Label89.Text = "&Echo cancellation:"
        Me.Panel13.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel13.Controls.Add(Me.setNetwork)
        Me.Panel13.Controls.Add(Me.Label114)
        Me.Panel13.Controls.Add(Me.btnCamera)
        Me.Panel13.Controls.Add(Me.setCamera)
        Me.Panel13.Controls.Add(Me.Label94)
        Me.Panel13.Controls.Add(Me.btnRinger)
        Me.Panel13.Controls.Add(Me.btnSpeaker)
        Me.Panel13.Controls.Add(Me.btnMicrophone)
        Me.Panel13.Controls.Add(Me.setRinger)
        Me.Panel13.Controls.Add(Me.setSpeaker)
        Me.Panel13.Controls.Add(Me.setMicrophone)
        Me.Panel13.Controls.Add(Me.Label93)
        Me.Panel13.Controls.Add(Me.Label91)
        Me.Panel13.Controls.Add(Me.Label92)
        Me.Panel13.Controls.Add(Me.Label90)
        Me.Panel13.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Panel13.Location = New System.Drawing.Point(8, 7)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(511, 189)
        Me.Panel13.TabIndex = 44
        Me.setNetwork.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setNetwork.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.setNetwork.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.setNetwork.FormattingEnabled = True
        Me.setNetwork.Location = New System.Drawing.Point(154, 127)
        Me.setNetwork.Name = "setNetwork"
        Me.setNetwork.Size = New System.Drawing.Size(348, 23)
        Me.setNetwork.TabIndex = 65
        Me.Label114.AutoSize = True
        Me.Label114.Location = New System.Drawing.Point(6, 127)
        Me.Label114.Name = "Label114"
        Me.Label114.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label114.Size = New System.Drawing.Size(81, 18)
        Me.Label114.TabIndex = 64
        Me.Label114.Text = "&Network card:"
        Me.btnCamera.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCamera.Location = New System.Drawing.Point(478, 154)
        Me.btnCamera.Name = "btnCamera"
        Me.btnCamera.Size = New System.Drawing.Size(25, 25)
        Me.btnCamera.TabIndex = 63
    End Sub

End Class
