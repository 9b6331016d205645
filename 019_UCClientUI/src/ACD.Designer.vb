<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ACD
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ACD))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlAcd = New System.Windows.Forms.Panel()
        Me.btnDial = New System.Windows.Forms.Button()
        Me.btnDial2 = New System.Windows.Forms.Button()
        Me.btnAnswer = New System.Windows.Forms.Button()
        Me.btnHangup = New System.Windows.Forms.Button()
        Me.btnHold = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.chkOutgoing = New System.Windows.Forms.CheckBox()
        Me.cmbOutgoing = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnAgentState = New System.Windows.Forms.Button()
        Me.btnAssistance = New System.Windows.Forms.Button()
        Me.btnQueues = New System.Windows.Forms.Button()
        Me.pnlCall = New System.Windows.Forms.Panel()
        Me.calRecordPic = New System.Windows.Forms.PictureBox()
        Me.calNotes = New System.Windows.Forms.Label()
        Me.calLocal = New System.Windows.Forms.Label()
        Me.btnCallRight = New System.Windows.Forms.Button()
        Me.btnCallLeft = New System.Windows.Forms.Button()
        Me.calContact = New System.Windows.Forms.Label()
        Me.calDirection = New System.Windows.Forms.Label()
        Me.grdQueues = New System.Windows.Forms.DataGridView()
        Me.colPicture = New System.Windows.Forms.DataGridViewImageColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAgentState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlDial = New System.Windows.Forms.Panel()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.makTel = New System.Windows.Forms.TextBox()
        Me.btnConfirm = New System.Windows.Forms.Button()
        Me.pnlAcd.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.pnlCall.SuspendLayout()
        CType(Me.calRecordPic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdQueues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDial.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlAcd
        '
        Me.pnlAcd.Controls.Add(Me.btnDial)
        Me.pnlAcd.Controls.Add(Me.btnDial2)
        Me.pnlAcd.Controls.Add(Me.btnAnswer)
        Me.pnlAcd.Controls.Add(Me.btnHangup)
        Me.pnlAcd.Controls.Add(Me.btnHold)
        Me.pnlAcd.Controls.Add(Me.Panel3)
        Me.pnlAcd.Controls.Add(Me.Label5)
        Me.pnlAcd.Controls.Add(Me.btnAgentState)
        Me.pnlAcd.Controls.Add(Me.btnAssistance)
        Me.pnlAcd.Controls.Add(Me.btnQueues)
        Me.pnlAcd.Controls.Add(Me.pnlCall)
        Me.pnlAcd.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlAcd.Location = New System.Drawing.Point(0, 0)
        Me.pnlAcd.Name = "pnlAcd"
        Me.pnlAcd.Size = New System.Drawing.Size(1036, 56)
        Me.pnlAcd.TabIndex = 0
        '
        'btnDial
        '
        Me.btnDial.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnDial.FlatAppearance.BorderSize = 0
        Me.btnDial.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDial.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDial.Image = My.Resources.Resources.Dial32
        Me.btnDial.Location = New System.Drawing.Point(264, 0)
        Me.btnDial.Name = "btnDial"
        Me.btnDial.Size = New System.Drawing.Size(74, 56)
        Me.btnDial.TabIndex = 15
        Me.btnDial.Text = "Make call"
        Me.btnDial.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnDial.UseVisualStyleBackColor = True
        '
        'btnDial2
        '
        Me.btnDial2.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnDial2.FlatAppearance.BorderSize = 0
        Me.btnDial2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDial2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDial2.Image = My.Resources.Resources.Pickup32
        Me.btnDial2.Location = New System.Drawing.Point(338, 0)
        Me.btnDial2.Name = "btnDial2"
        Me.btnDial2.Size = New System.Drawing.Size(74, 56)
        Me.btnDial2.TabIndex = 10
        Me.btnDial2.Text = "Pickup"
        Me.btnDial2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnDial2.UseVisualStyleBackColor = True
        '
        'btnAnswer
        '
        Me.btnAnswer.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnAnswer.Enabled = False
        Me.btnAnswer.FlatAppearance.BorderSize = 0
        Me.btnAnswer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAnswer.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAnswer.Image = My.Resources.Resources.Answer32
        Me.btnAnswer.Location = New System.Drawing.Point(412, 0)
        Me.btnAnswer.Name = "btnAnswer"
        Me.btnAnswer.Size = New System.Drawing.Size(74, 56)
        Me.btnAnswer.TabIndex = 14
        Me.btnAnswer.Text = "Answer"
        Me.btnAnswer.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnAnswer.UseVisualStyleBackColor = True
        '
        'btnHangup
        '
        Me.btnHangup.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnHangup.Enabled = False
        Me.btnHangup.FlatAppearance.BorderSize = 0
        Me.btnHangup.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnHangup.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHangup.Image = My.Resources.Resources.Answer32
        Me.btnHangup.Location = New System.Drawing.Point(486, 0)
        Me.btnHangup.Name = "btnHangup"
        Me.btnHangup.Size = New System.Drawing.Size(74, 56)
        Me.btnHangup.TabIndex = 13
        Me.btnHangup.Text = "Hangup"
        Me.btnHangup.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnHangup.UseVisualStyleBackColor = True
        '
        'btnHold
        '
        Me.btnHold.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnHold.Enabled = False
        Me.btnHold.FlatAppearance.BorderSize = 0
        Me.btnHold.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnHold.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHold.Image = My.Resources.Resources.Hold32
        Me.btnHold.Location = New System.Drawing.Point(560, 0)
        Me.btnHold.Name = "btnHold"
        Me.btnHold.Size = New System.Drawing.Size(74, 56)
        Me.btnHold.TabIndex = 12
        Me.btnHold.Text = "Hold"
        Me.btnHold.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnHold.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.chkOutgoing)
        Me.Panel3.Controls.Add(Me.cmbOutgoing)
        Me.Panel3.Controls.Add(Me.Label6)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel3.Location = New System.Drawing.Point(634, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(170, 56)
        Me.Panel3.TabIndex = 10
        '
        'chkOutgoing
        '
        Me.chkOutgoing.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkOutgoing.AutoSize = True
        Me.chkOutgoing.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkOutgoing.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkOutgoing.Location = New System.Drawing.Point(114, 8)
        Me.chkOutgoing.Name = "chkOutgoing"
        Me.chkOutgoing.Size = New System.Drawing.Size(52, 19)
        Me.chkOutgoing.TabIndex = 13
        Me.chkOutgoing.Text = "Auto"
        Me.chkOutgoing.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkOutgoing.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.chkOutgoing.UseVisualStyleBackColor = True
        '
        'cmbOutgoing
        '
        Me.cmbOutgoing.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbOutgoing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOutgoing.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbOutgoing.ForeColor = System.Drawing.Color.Gray
        Me.cmbOutgoing.FormattingEnabled = True
        Me.cmbOutgoing.Location = New System.Drawing.Point(0, 32)
        Me.cmbOutgoing.Name = "cmbOutgoing"
        Me.cmbOutgoing.Size = New System.Drawing.Size(170, 24)
        Me.cmbOutgoing.TabIndex = 12
        '
        'Label6
        '
        Me.Label6.AutoEllipsis = True
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(3, 8)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(75, 15)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Outgoing as:"
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(804, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(10, 56)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = " "
        '
        'btnAgentState
        '
        Me.btnAgentState.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnAgentState.FlatAppearance.BorderSize = 0
        Me.btnAgentState.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAgentState.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAgentState.Image = My.Resources.Resources.Available32
        Me.btnAgentState.Location = New System.Drawing.Point(814, 0)
        Me.btnAgentState.Name = "btnAgentState"
        Me.btnAgentState.Size = New System.Drawing.Size(74, 56)
        Me.btnAgentState.TabIndex = 3
        Me.btnAgentState.Text = "Ava&ilable"
        Me.btnAgentState.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnAgentState.UseVisualStyleBackColor = True
        '
        'btnAssistance
        '
        Me.btnAssistance.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnAssistance.FlatAppearance.BorderSize = 0
        Me.btnAssistance.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAssistance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAssistance.Image = My.Resources.Resources.Sos32
        Me.btnAssistance.Location = New System.Drawing.Point(888, 0)
        Me.btnAssistance.Name = "btnAssistance"
        Me.btnAssistance.Size = New System.Drawing.Size(74, 56)
        Me.btnAssistance.TabIndex = 8
        Me.btnAssistance.Text = "&Assistance"
        Me.btnAssistance.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnAssistance.UseVisualStyleBackColor = True
        '
        'btnQueues
        '
        Me.btnQueues.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnQueues.FlatAppearance.BorderSize = 0
        Me.btnQueues.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnQueues.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnQueues.Image = CType(resources.GetObject("btnQueues.Image"), System.Drawing.Image)
        Me.btnQueues.Location = New System.Drawing.Point(962, 0)
        Me.btnQueues.Name = "btnQueues"
        Me.btnQueues.Size = New System.Drawing.Size(74, 56)
        Me.btnQueues.TabIndex = 16
        Me.btnQueues.Text = "Queues"
        Me.btnQueues.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnQueues.UseVisualStyleBackColor = True
        '
        'pnlCall
        '
        Me.pnlCall.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCall.Controls.Add(Me.calRecordPic)
        Me.pnlCall.Controls.Add(Me.calNotes)
        Me.pnlCall.Controls.Add(Me.calLocal)
        Me.pnlCall.Controls.Add(Me.btnCallRight)
        Me.pnlCall.Controls.Add(Me.btnCallLeft)
        Me.pnlCall.Controls.Add(Me.calContact)
        Me.pnlCall.Controls.Add(Me.calDirection)
        Me.pnlCall.Location = New System.Drawing.Point(0, 0)
        Me.pnlCall.Name = "pnlCall"
        Me.pnlCall.Size = New System.Drawing.Size(265, 56)
        Me.pnlCall.TabIndex = 9
        '
        'calRecordPic
        '
        Me.calRecordPic.BackColor = System.Drawing.Color.Transparent
        Me.calRecordPic.Cursor = System.Windows.Forms.Cursors.Default
        Me.calRecordPic.Image = My.Resources.Resources.Record10
        Me.calRecordPic.Location = New System.Drawing.Point(249, 40)
        Me.calRecordPic.Name = "calRecordPic"
        Me.calRecordPic.Size = New System.Drawing.Size(10, 10)
        Me.calRecordPic.TabIndex = 18
        Me.calRecordPic.TabStop = False
        Me.calRecordPic.Visible = False
        '
        'calNotes
        '
        Me.calNotes.AutoEllipsis = True
        Me.calNotes.AutoSize = True
        Me.calNotes.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calNotes.Location = New System.Drawing.Point(8, 40)
        Me.calNotes.Name = "calNotes"
        Me.calNotes.Size = New System.Drawing.Size(126, 15)
        Me.calNotes.TabIndex = 10
        Me.calNotes.Text = "Notes about the caller."
        '
        'calLocal
        '
        Me.calLocal.AutoEllipsis = True
        Me.calLocal.AutoSize = True
        Me.calLocal.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calLocal.Location = New System.Drawing.Point(24, 20)
        Me.calLocal.Name = "calLocal"
        Me.calLocal.Size = New System.Drawing.Size(90, 15)
        Me.calLocal.TabIndex = 7
        Me.calLocal.Text = "201  Sam Example"
        '
        'btnCallRight
        '
        Me.btnCallRight.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCallRight.FlatAppearance.BorderSize = 0
        Me.btnCallRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCallRight.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCallRight.Image = My.Resources.Resources.PageRight
        Me.btnCallRight.Location = New System.Drawing.Point(252, 0)
        Me.btnCallRight.Name = "btnCallRight"
        Me.btnCallRight.Size = New System.Drawing.Size(12, 12)
        Me.btnCallRight.TabIndex = 5
        Me.btnCallRight.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnCallRight.UseVisualStyleBackColor = True
        '
        'btnCallLeft
        '
        Me.btnCallLeft.FlatAppearance.BorderSize = 0
        Me.btnCallLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCallLeft.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCallLeft.Image = My.Resources.Resources.PageLeft
        Me.btnCallLeft.Location = New System.Drawing.Point(0, 0)
        Me.btnCallLeft.Name = "btnCallLeft"
        Me.btnCallLeft.Size = New System.Drawing.Size(12, 12)
        Me.btnCallLeft.TabIndex = 4
        Me.btnCallLeft.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnCallLeft.UseVisualStyleBackColor = True
        '
        'calContact
        '
        Me.calContact.AutoEllipsis = True
        Me.calContact.AutoSize = True
        Me.calContact.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calContact.Location = New System.Drawing.Point(8, 0)
        Me.calContact.Name = "calContact"
        Me.calContact.Size = New System.Drawing.Size(128, 15)
        Me.calContact.TabIndex = 6
        Me.calContact.Text = "(0100) 000000  Free test"
        '
        'calDirection
        '
        Me.calDirection.AutoEllipsis = True
        Me.calDirection.Font = New System.Drawing.Font("Wingdings", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.calDirection.Location = New System.Drawing.Point(8, 18)
        Me.calDirection.Name = "calDirection"
        Me.calDirection.Size = New System.Drawing.Size(16, 16)
        Me.calDirection.TabIndex = 9
        '
        'grdQueues
        '
        Me.grdQueues.AllowUserToAddRows = False
        Me.grdQueues.AllowUserToDeleteRows = False
        Me.grdQueues.AllowUserToOrderColumns = True
        Me.grdQueues.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.grdQueues.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.grdQueues.BackgroundColor = System.Drawing.Color.White
        Me.grdQueues.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.grdQueues.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.grdQueues.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdQueues.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.grdQueues.ColumnHeadersHeight = 35
        Me.grdQueues.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colPicture, Me.Column4, Me.colName, Me.Column5, Me.colState, Me.colAgentState, Me.Column1, Me.Column2, Me.Column3})
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(245, Byte), Integer))
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdQueues.DefaultCellStyle = DataGridViewCellStyle6
        Me.grdQueues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdQueues.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.grdQueues.Location = New System.Drawing.Point(0, 56)
        Me.grdQueues.MultiSelect = False
        Me.grdQueues.Name = "grdQueues"
        Me.grdQueues.ReadOnly = True
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdQueues.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.grdQueues.RowHeadersVisible = False
        Me.grdQueues.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdQueues.ShowCellErrors = False
        Me.grdQueues.ShowRowErrors = False
        Me.grdQueues.Size = New System.Drawing.Size(1036, 60)
        Me.grdQueues.StandardTab = True
        Me.grdQueues.TabIndex = 11
        '
        'colPicture
        '
        Me.colPicture.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.colPicture.DataPropertyName = "Picture"
        Me.colPicture.HeaderText = ""
        Me.colPicture.Name = "colPicture"
        Me.colPicture.ReadOnly = True
        Me.colPicture.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colPicture.Visible = False
        Me.colPicture.Width = 5
        '
        'Column4
        '
        Me.Column4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.Column4.HeaderText = "Join"
        Me.Column4.Name = "Column4"
        Me.Column4.ReadOnly = True
        Me.Column4.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Column4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.Column4.Width = 51
        '
        'colName
        '
        Me.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colName.DataPropertyName = "Name"
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        '
        'Column5
        '
        Me.Column5.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Column5.DataPropertyName = "DDI"
        Me.Column5.HeaderText = "Telephone"
        Me.Column5.Name = "Column5"
        Me.Column5.ReadOnly = True
        Me.Column5.Width = 83
        '
        'colState
        '
        Me.colState.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colState.DataPropertyName = "State"
        Me.colState.HeaderText = "State"
        Me.colState.Name = "colState"
        Me.colState.ReadOnly = True
        Me.colState.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colState.Width = 57
        '
        'colAgentState
        '
        Me.colAgentState.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colAgentState.DataPropertyName = "AgentState"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colAgentState.DefaultCellStyle = DataGridViewCellStyle3
        Me.colAgentState.HeaderText = "Total Agents"
        Me.colAgentState.Name = "colAgentState"
        Me.colAgentState.ReadOnly = True
        Me.colAgentState.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colAgentState.Width = 85
        '
        'Column1
        '
        Me.Column1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column1.DefaultCellStyle = DataGridViewCellStyle4
        Me.Column1.HeaderText = "Available Agents"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Width = 102
        '
        'Column2
        '
        Me.Column2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column2.DefaultCellStyle = DataGridViewCellStyle5
        Me.Column2.HeaderText = "Calls Waiting"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.Width = 86
        '
        'Column3
        '
        Me.Column3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column3.DefaultCellStyle = DataGridViewCellStyle7
        Me.Column3.HeaderText = "Wait Time"
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        Me.Column3.Width = 74
        '
        'pnlDial
        '
        Me.pnlDial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlDial.BackColor = System.Drawing.Color.White
        Me.pnlDial.Controls.Add(Me.btnBack)
        Me.pnlDial.Controls.Add(Me.Label14)
        Me.pnlDial.Controls.Add(Me.makTel)
        Me.pnlDial.Controls.Add(Me.btnConfirm)
        Me.pnlDial.Location = New System.Drawing.Point(0, 0)
        Me.pnlDial.Name = "pnlDial"
        Me.pnlDial.Size = New System.Drawing.Size(265, 56)
        Me.pnlDial.TabIndex = 16
        '
        'btnBack
        '
        Me.btnBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBack.AutoSize = True
        Me.btnBack.FlatAppearance.BorderSize = 0
        Me.btnBack.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBack.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBack.Image = CType(resources.GetObject("btnBack.Image"), System.Drawing.Image)
        Me.btnBack.Location = New System.Drawing.Point(230, 20)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(32, 32)
        Me.btnBack.TabIndex = 2
        Me.btnBack.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoEllipsis = True
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(8, 5)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(60, 15)
        Me.Label14.TabIndex = 13
        Me.Label14.Text = "Make call:"
        '
        'makTel
        '
        Me.makTel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.makTel.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.makTel.Location = New System.Drawing.Point(11, 23)
        Me.makTel.Name = "makTel"
        Me.makTel.Size = New System.Drawing.Size(183, 27)
        Me.makTel.TabIndex = 0
        '
        'btnConfirm
        '
        Me.btnConfirm.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfirm.AutoSize = True
        Me.btnConfirm.FlatAppearance.BorderSize = 0
        Me.btnConfirm.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnConfirm.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConfirm.Image = CType(resources.GetObject("btnConfirm.Image"), System.Drawing.Image)
        Me.btnConfirm.Location = New System.Drawing.Point(198, 20)
        Me.btnConfirm.Name = "btnConfirm"
        Me.btnConfirm.Size = New System.Drawing.Size(32, 32)
        Me.btnConfirm.TabIndex = 1
        Me.btnConfirm.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnConfirm.UseVisualStyleBackColor = True
        '
        'ACD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.pnlDial)
        Me.Controls.Add(Me.grdQueues)
        Me.Controls.Add(Me.pnlAcd)
        Me.Name = "ACD"
        Me.Size = New System.Drawing.Size(1036, 116)
        Me.pnlAcd.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.pnlCall.ResumeLayout(False)
        Me.pnlCall.PerformLayout()
        CType(Me.calRecordPic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdQueues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDial.ResumeLayout(False)
        Me.pnlDial.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlAcd As System.Windows.Forms.Panel
    Friend WithEvents btnAgentState As System.Windows.Forms.Button
    Friend WithEvents grdQueues As System.Windows.Forms.DataGridView
    Friend WithEvents btnAssistance As System.Windows.Forms.Button
    Friend WithEvents pnlCall As System.Windows.Forms.Panel
    Friend WithEvents btnCallRight As System.Windows.Forms.Button
    Friend WithEvents btnCallLeft As System.Windows.Forms.Button
    Friend WithEvents calLocal As System.Windows.Forms.Label
    Friend WithEvents calContact As System.Windows.Forms.Label
    Friend WithEvents calDirection As System.Windows.Forms.Label
    Friend WithEvents btnAnswer As System.Windows.Forms.Button
    Friend WithEvents btnHangup As System.Windows.Forms.Button
    Friend WithEvents btnHold As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnDial As System.Windows.Forms.Button
    Friend WithEvents btnDial2 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents calNotes As System.Windows.Forms.Label
    Friend WithEvents btnQueues As System.Windows.Forms.Button
    Friend WithEvents cmbOutgoing As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents chkOutgoing As System.Windows.Forms.CheckBox
    Friend WithEvents calRecordPic As System.Windows.Forms.PictureBox
    Friend WithEvents pnlDial As System.Windows.Forms.Panel
    Friend WithEvents makTel As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnConfirm As System.Windows.Forms.Button
    Friend WithEvents colPicture As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colState As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAgentState As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
