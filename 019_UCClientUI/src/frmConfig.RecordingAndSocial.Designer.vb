Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The last part of the designer code: the recording and social pages' grids and buttons,
    ''' the button bar (Panel3) and the form itself.
    ''' </summary>
    Private Sub InitializeComponentPart5()
        Me.Label52.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label52.Location = New System.Drawing.Point(14, 380)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(504, 30)
        Me.Label52.TabIndex = 59
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label53.Location = New System.Drawing.Point(14, 14)
        Me.Label53.Name = "Label53"
        Me.Label53.TabIndex = 47
        Me.Label53.Text = "Recording"
        '
        'Label57
        '
        Me.Label57.AutoSize = True
        Me.Label57.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label57.Location = New System.Drawing.Point(14, 86)
        Me.Label57.Name = "Label57"
        Me.Label57.TabIndex = 50
        Me.Label57.Text = "Pause recording while these applications are in use:"
        '
        'setRecEnable
        '
        Me.setRecEnable.AutoSize = True
        Me.setRecEnable.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setRecEnable.Location = New System.Drawing.Point(17, 38)
        Me.setRecEnable.Name = "setRecEnable"
        Me.setRecEnable.TabIndex = 48
        Me.setRecEnable.Text = "&Show recording controls"
        Me.setRecEnable.UseVisualStyleBackColor = True
        '
        'setRecMute
        '
        Me.setRecMute.AutoSize = True
        Me.setRecMute.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setRecMute.Location = New System.Drawing.Point(17, 61)
        Me.setRecMute.Name = "setRecMute"
        Me.setRecMute.TabIndex = 49
        Me.setRecMute.Text = "&Pause recording in these applications"
        Me.setRecMute.UseVisualStyleBackColor = True
        '
        'grdRecording
        '
        Me.grdRecording.AllowUserToAddRows = False
        Me.grdRecording.AllowUserToDeleteRows = False
        Me.grdRecording.AllowUserToResizeRows = False
        Me.grdRecording.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdRecording.BackgroundColor = System.Drawing.Color.White
        Me.grdRecording.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdRecording.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn6, Me.DataGridViewTextBoxColumn13, Me.DataGridViewTextBoxColumn14, Me.DataGridViewTextBoxColumn15})
        Me.grdRecording.Location = New System.Drawing.Point(17, 106)
        Me.grdRecording.MultiSelect = False
        Me.grdRecording.Name = "grdRecording"
        Me.grdRecording.ReadOnly = True
        Me.grdRecording.RowHeadersVisible = False
        Me.grdRecording.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdRecording.Size = New System.Drawing.Size(501, 158)
        Me.grdRecording.TabIndex = 51
        Me.DataGridViewImageColumn6.HeaderText = ""
        Me.DataGridViewImageColumn6.Name = "DataGridViewImageColumn6"
        Me.DataGridViewImageColumn6.ReadOnly = True
        Me.DataGridViewImageColumn6.Width = 20
        Me.DataGridViewTextBoxColumn13.HeaderText = "Type"
        Me.DataGridViewTextBoxColumn13.Name = "DataGridViewTextBoxColumn13"
        Me.DataGridViewTextBoxColumn13.ReadOnly = True
        Me.DataGridViewTextBoxColumn14.HeaderText = "Application/Domain"
        Me.DataGridViewTextBoxColumn14.Name = "DataGridViewTextBoxColumn14"
        Me.DataGridViewTextBoxColumn14.ReadOnly = True
        Me.DataGridViewTextBoxColumn14.Width = 200
        Me.DataGridViewTextBoxColumn15.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn15.HeaderText = "Form/Page"
        Me.DataGridViewTextBoxColumn15.Name = "DataGridViewTextBoxColumn15"
        Me.DataGridViewTextBoxColumn15.ReadOnly = True
        '
        'setRecAdd, setRecEdit, setRecDelete, setRecImport
        '
        SetPageButton(Me.setRecAdd, "setRecAdd", "&Add", My.Resources.Resources.Add16, 17, 270, True)
        SetPageButton(Me.setRecEdit, "setRecEdit", "&Edit", My.Resources.Resources.Edit16, 117, 270, False)
        SetPageButton(Me.setRecDelete, "setRecDelete", "&Delete", My.Resources.Resources.Delete16, 217, 270, False)
        SetPageButton(Me.setRecImport, "setRecImport", "&Import", My.Resources.Resources.Import16, 318, 270, True)
        '
        'pnlSocial
        '
        Me.pnlSocial.AutoScroll = True
        Me.pnlSocial.Controls.Add(Me.Label59)
        Me.pnlSocial.Controls.Add(Me.grdSocial)
        Me.pnlSocial.Controls.Add(Me.setSocAdd)
        Me.pnlSocial.Controls.Add(Me.setSocEdit)
        Me.pnlSocial.Controls.Add(Me.setSocDelete)
        Me.pnlSocial.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSocial.Location = New System.Drawing.Point(0, 0)
        Me.pnlSocial.Name = "pnlSocial"
        Me.pnlSocial.Size = New System.Drawing.Size(528, 495)
        Me.pnlSocial.TabIndex = 11
        Me.pnlSocial.Visible = False
        Me.Label59.AutoSize = True
        Me.Label59.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label59.Location = New System.Drawing.Point(14, 14)
        Me.Label59.Name = "Label59"
        Me.Label59.Text = "Social networks"
        Me.grdSocial.AllowUserToAddRows = False
        Me.grdSocial.AllowUserToDeleteRows = False
        Me.grdSocial.AllowUserToResizeRows = False
        Me.grdSocial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdSocial.BackgroundColor = System.Drawing.Color.White
        Me.grdSocial.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdSocial.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn8, Me.DataGridViewTextBoxColumn19, Me.DataGridViewTextBoxColumn20, Me.DataGridViewTextBoxColumn21})
        Me.grdSocial.Location = New System.Drawing.Point(17, 40)
        Me.grdSocial.MultiSelect = False
        Me.grdSocial.Name = "grdSocial"
        Me.grdSocial.ReadOnly = True
        Me.grdSocial.RowHeadersVisible = False
        Me.grdSocial.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdSocial.Size = New System.Drawing.Size(501, 200)
        Me.grdSocial.TabIndex = 1
        Me.DataGridViewImageColumn8.HeaderText = ""
        Me.DataGridViewImageColumn8.Name = "DataGridViewImageColumn8"
        Me.DataGridViewImageColumn8.Width = 20
        Me.DataGridViewTextBoxColumn19.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn19.Name = "DataGridViewTextBoxColumn19"
        Me.DataGridViewTextBoxColumn19.Width = 150
        Me.DataGridViewTextBoxColumn20.HeaderText = "Type"
        Me.DataGridViewTextBoxColumn20.Name = "DataGridViewTextBoxColumn20"
        Me.DataGridViewTextBoxColumn21.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn21.HeaderText = "Account"
        Me.DataGridViewTextBoxColumn21.Name = "DataGridViewTextBoxColumn21"
        SetPageButton(Me.setSocAdd, "setSocAdd", "&Add", My.Resources.Resources.Add16, 17, 246, True)
        SetPageButton(Me.setSocEdit, "setSocEdit", "&Edit", My.Resources.Resources.Edit16, 117, 246, False)
        SetPageButton(Me.setSocDelete, "setSocDelete", "&Delete", My.Resources.Resources.Delete16, 217, 246, False)
        '
        'Panel3: the button bar
        '
        Me.Panel3.Controls.Add(Me.btnDelete)
        Me.Panel3.Controls.Add(Me.btnSave)
        Me.Panel3.Controls.Add(Me.btnCancel)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(775, 40)
        Me.Panel3.TabIndex = 1
        SetPageButton(Me.btnDelete, "btnDelete", "&Delete", Nothing, 8, 8, True)
        Me.btnDelete.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.btnDelete.Visible = False
        SetPageButton(Me.btnSave, "btnSave", "&Save", Nothing, 561, 8, True)
        SetPageButton(Me.btnCancel, "btnCancel", "&Cancel", Nothing, 667, 8, True)
        '
        'frmConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(775, 580)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.Panel3)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MinimizeBox = False
        Me.Name = "frmConfig"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Private Sub SetPageButton(ByVal btn As Button, ByVal sName As String, ByVal sText As String, ByVal img As Image, ByVal x As Integer, ByVal y As Integer, ByVal bEnabled As Boolean)
        btn.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        btn.Image = img
        btn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        btn.Location = New System.Drawing.Point(x, y)
        btn.Name = sName
        btn.Size = New System.Drawing.Size(100, 24)
        btn.Text = sText
        btn.Enabled = bEnabled
        btn.UseVisualStyleBackColor = True
    End Sub
End Class
