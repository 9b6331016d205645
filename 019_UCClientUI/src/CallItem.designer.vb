<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CallItem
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
        Me.components = New System.ComponentModel.Container()
        Me.Call1 = New System.Windows.Forms.Panel()
        Me.pnlLocal1 = New System.Windows.Forms.Panel()
        Me.calTrunk1 = New System.Windows.Forms.Label()
        Me.CallDirLabel1 = New System.Windows.Forms.Label()
        Me.calRecordPic1 = New System.Windows.Forms.PictureBox()
        Me.calDirection1 = New System.Windows.Forms.Label()
        Me.calLocal1 = New System.Windows.Forms.Label()
        Me.calLocalLabel1 = New System.Windows.Forms.Label()
        Me.Line1 = New System.Windows.Forms.Label()
        Me.ActionPanel = New System.Windows.Forms.Panel()
        Me.btnAction8 = New ctlButton()
        Me.btnAction7 = New ctlButton()
        Me.btnAction6 = New ctlButton()
        Me.btnAction5 = New ctlButton()
        Me.btnAction4 = New ctlButton()
        Me.btnAction3 = New ctlButton()
        Me.btnAction2 = New ctlButton()
        Me.btnAction1 = New ctlButton()
        Me.calContact1 = New System.Windows.Forms.Panel()
        Me.calContactName1 = New System.Windows.Forms.Label()
        Me.HLine1 = New System.Windows.Forms.Label()
        Me.calDuration1 = New System.Windows.Forms.Label()
        Me.calContactPic1 = New System.Windows.Forms.PictureBox()
        Me.calContactTel1 = New System.Windows.Forms.Label()
        Me.pnlPicture = New System.Windows.Forms.Panel()
        Me.labHighlight = New System.Windows.Forms.Label()
        Me.calPicture1 = New System.Windows.Forms.PictureBox()
        Me.conState1 = New System.Windows.Forms.Label()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Call1.SuspendLayout()
        Me.pnlLocal1.SuspendLayout()
        CType(Me.calRecordPic1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ActionPanel.SuspendLayout()
        Me.calContact1.SuspendLayout()
        CType(Me.calContactPic1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPicture.SuspendLayout()
        CType(Me.calPicture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Call1
        '
        Me.Call1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Call1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Call1.Controls.Add(Me.pnlLocal1)
        Me.Call1.Controls.Add(Me.Line1)
        Me.Call1.Controls.Add(Me.ActionPanel)
        Me.Call1.Controls.Add(Me.calContact1)
        Me.Call1.Controls.Add(Me.pnlPicture)
        Me.Call1.Controls.Add(Me.conState1)
        Me.Call1.Location = New System.Drawing.Point(1, 1)
        Me.Call1.Name = "Call1"
        Me.Call1.Size = New System.Drawing.Size(243, 108)
        Me.Call1.TabIndex = 30
        '
        'pnlLocal1
        '
        Me.pnlLocal1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlLocal1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pnlLocal1.Controls.Add(Me.CallDirLabel1)
        Me.pnlLocal1.Controls.Add(Me.calDirection1)
        Me.pnlLocal1.Controls.Add(Me.calTrunk1)
        Me.pnlLocal1.Controls.Add(Me.calRecordPic1)
        Me.pnlLocal1.Controls.Add(Me.calLocal1)
        Me.pnlLocal1.Controls.Add(Me.calLocalLabel1)
        Me.pnlLocal1.Location = New System.Drawing.Point(52, 58)
        Me.pnlLocal1.Name = "pnlLocal1"
        Me.pnlLocal1.Size = New System.Drawing.Size(191, 51)
        Me.pnlLocal1.TabIndex = 17
        '
        'calTrunk1
        '
        Me.calTrunk1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.calTrunk1.AutoSize = True
        Me.calTrunk1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.calTrunk1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calTrunk1.Location = New System.Drawing.Point(158, 33)
        Me.calTrunk1.Name = "calTrunk1"
        Me.calTrunk1.Size = New System.Drawing.Size(31, 13)
        Me.calTrunk1.TabIndex = 22
        Me.calTrunk1.Text = "7001"
        Me.calTrunk1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CallDirLabel1
        '
        Me.CallDirLabel1.AutoSize = True
        Me.CallDirLabel1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CallDirLabel1.Location = New System.Drawing.Point(0, 33)
        Me.CallDirLabel1.Name = "CallDirLabel1"
        Me.CallDirLabel1.Size = New System.Drawing.Size(57, 13)
        Me.CallDirLabel1.TabIndex = 19
        Me.CallDirLabel1.Text = "Direction:"
        '
        'calRecordPic1
        '
        Me.calRecordPic1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.calRecordPic1.BackColor = System.Drawing.Color.Transparent
        Me.calRecordPic1.Cursor = System.Windows.Forms.Cursors.Default
        Me.calRecordPic1.Image = My.Resources.Resources.Record10
        Me.calRecordPic1.Location = New System.Drawing.Point(176, 1)
        Me.calRecordPic1.Name = "calRecordPic1"
        Me.calRecordPic1.Size = New System.Drawing.Size(12, 12)
        Me.calRecordPic1.TabIndex = 17
        Me.calRecordPic1.TabStop = False
        '
        'calDirection1
        '
        Me.calDirection1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.calDirection1.AutoSize = True
        Me.calDirection1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calDirection1.Location = New System.Drawing.Point(56, 33)
        Me.calDirection1.Name = "calDirection1"
        Me.calDirection1.Size = New System.Drawing.Size(41, 13)
        Me.calDirection1.TabIndex = 20
        Me.calDirection1.Text = "(None)"
        '
        'calLocal1
        '
        Me.calLocal1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.calLocal1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calLocal1.Location = New System.Drawing.Point(56, 5)
        Me.calLocal1.Name = "calLocal1"
        Me.calLocal1.Size = New System.Drawing.Size(132, 28)
        Me.calLocal1.TabIndex = 9
        Me.calLocal1.Text = "(Unknown)"
        '
        'calLocalLabel1
        '
        Me.calLocalLabel1.AutoSize = True
        Me.calLocalLabel1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calLocalLabel1.Location = New System.Drawing.Point(0, 5)
        Me.calLocalLabel1.Name = "calLocalLabel1"
        Me.calLocalLabel1.Size = New System.Drawing.Size(39, 13)
        Me.calLocalLabel1.TabIndex = 7
        Me.calLocalLabel1.Text = "Caller:"
        '
        'Line1
        '
        Me.Line1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Line1.BackColor = System.Drawing.Color.LightGray
        Me.Line1.Location = New System.Drawing.Point(0, 81)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(245, 1)
        Me.Line1.TabIndex = 8
        Me.Line1.Visible = False
        '
        'ActionPanel
        '
        Me.ActionPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ActionPanel.BackColor = System.Drawing.Color.GhostWhite
        Me.ActionPanel.Controls.Add(Me.btnAction8)
        Me.ActionPanel.Controls.Add(Me.btnAction7)
        Me.ActionPanel.Controls.Add(Me.btnAction6)
        Me.ActionPanel.Controls.Add(Me.btnAction5)
        Me.ActionPanel.Controls.Add(Me.btnAction4)
        Me.ActionPanel.Controls.Add(Me.btnAction3)
        Me.ActionPanel.Controls.Add(Me.btnAction2)
        Me.ActionPanel.Controls.Add(Me.btnAction1)
        Me.ActionPanel.Location = New System.Drawing.Point(0, 82)
        Me.ActionPanel.Name = "ActionPanel"
        Me.ActionPanel.Size = New System.Drawing.Size(243, 26)
        Me.ActionPanel.TabIndex = 22
        Me.ActionPanel.Visible = False
        '
        'btnAction8
        '
        Me.btnAction8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAction8.Description = ""
        Me.btnAction8.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAction8.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnAction8.FlatAppearance.BorderSize = 0
        Me.btnAction8.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.btnAction8.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.btnAction8.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnAction8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAction8.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction8.Location = New System.Drawing.Point(190, 0)
        Me.btnAction8.Name = "btnAction8"
        Me.btnAction8.Size = New System.Drawing.Size(20, 26)
        Me.btnAction8.Style = ctlButton.ButtonStyles.Flat
        Me.btnAction8.TabIndex = 7
        Me.btnAction8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction8.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAction8.UseVisualStyleBackColor = True
        Me.btnAction8.Visible = False
        '
        'btnAction7
        '
        Me.btnAction7.AutoSize = True
        Me.btnAction7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAction7.Description = ""
        Me.btnAction7.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAction7.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnAction7.FlatAppearance.BorderSize = 0
        Me.btnAction7.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.btnAction7.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.btnAction7.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnAction7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAction7.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction7.Location = New System.Drawing.Point(170, 0)
        Me.btnAction7.Name = "btnAction7"
        Me.btnAction7.Size = New System.Drawing.Size(20, 26)
        Me.btnAction7.Style = ctlButton.ButtonStyles.Flat
        Me.btnAction7.TabIndex = 6
        Me.btnAction7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction7.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAction7.UseVisualStyleBackColor = True
        Me.btnAction7.Visible = False
        '
        'btnAction6
        '
        Me.btnAction6.AutoSize = True
        Me.btnAction6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAction6.Description = ""
        Me.btnAction6.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAction6.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnAction6.FlatAppearance.BorderSize = 0
        Me.btnAction6.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.btnAction6.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.btnAction6.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnAction6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAction6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction6.Location = New System.Drawing.Point(150, 0)
        Me.btnAction6.Name = "btnAction6"
        Me.btnAction6.Size = New System.Drawing.Size(20, 26)
        Me.btnAction6.Style = ctlButton.ButtonStyles.Flat
        Me.btnAction6.TabIndex = 5
        Me.btnAction6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction6.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAction6.UseVisualStyleBackColor = True
        Me.btnAction6.Visible = False
        '
        'btnAction5
        '
        Me.btnAction5.AutoSize = True
        Me.btnAction5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAction5.Description = ""
        Me.btnAction5.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAction5.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnAction5.FlatAppearance.BorderSize = 0
        Me.btnAction5.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.btnAction5.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.btnAction5.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnAction5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAction5.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction5.Location = New System.Drawing.Point(130, 0)
        Me.btnAction5.Name = "btnAction5"
        Me.btnAction5.Size = New System.Drawing.Size(20, 26)
        Me.btnAction5.Style = ctlButton.ButtonStyles.Flat
        Me.btnAction5.TabIndex = 4
        Me.btnAction5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction5.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAction5.UseVisualStyleBackColor = True
        Me.btnAction5.Visible = False
        '
        'btnAction4
        '
        Me.btnAction4.AutoSize = True
        Me.btnAction4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAction4.Description = ""
        Me.btnAction4.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAction4.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnAction4.FlatAppearance.BorderSize = 0
        Me.btnAction4.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.btnAction4.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.btnAction4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnAction4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAction4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction4.Location = New System.Drawing.Point(110, 0)
        Me.btnAction4.Name = "btnAction4"
        Me.btnAction4.Size = New System.Drawing.Size(20, 26)
        Me.btnAction4.Style = ctlButton.ButtonStyles.Flat
        Me.btnAction4.TabIndex = 3
        Me.btnAction4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction4.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAction4.UseVisualStyleBackColor = True
        Me.btnAction4.Visible = False
        '
        'btnAction3
        '
        Me.btnAction3.AutoSize = True
        Me.btnAction3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAction3.Description = ""
        Me.btnAction3.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAction3.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnAction3.FlatAppearance.BorderSize = 0
        Me.btnAction3.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.btnAction3.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.btnAction3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnAction3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAction3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction3.Location = New System.Drawing.Point(90, 0)
        Me.btnAction3.Name = "btnAction3"
        Me.btnAction3.Size = New System.Drawing.Size(20, 26)
        Me.btnAction3.Style = ctlButton.ButtonStyles.Flat
        Me.btnAction3.TabIndex = 2
        Me.btnAction3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAction3.UseVisualStyleBackColor = True
        Me.btnAction3.Visible = False
        '
        'btnAction2
        '
        Me.btnAction2.AutoSize = True
        Me.btnAction2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAction2.Description = ""
        Me.btnAction2.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAction2.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnAction2.FlatAppearance.BorderSize = 0
        Me.btnAction2.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.btnAction2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.btnAction2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnAction2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAction2.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAction2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction2.Location = New System.Drawing.Point(70, 0)
        Me.btnAction2.Name = "btnAction2"
        Me.btnAction2.Size = New System.Drawing.Size(20, 26)
        Me.btnAction2.Style = ctlButton.ButtonStyles.Flat
        Me.btnAction2.TabIndex = 1
        Me.btnAction2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAction2.UseVisualStyleBackColor = True
        Me.btnAction2.Visible = False
        '
        'btnAction1
        '
        Me.btnAction1.AutoSize = True
        Me.btnAction1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAction1.Description = ""
        Me.btnAction1.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAction1.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnAction1.FlatAppearance.BorderSize = 0
        Me.btnAction1.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.btnAction1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.btnAction1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnAction1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAction1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAction1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction1.Location = New System.Drawing.Point(0, 0)
        Me.btnAction1.Name = "btnAction1"
        Me.btnAction1.Size = New System.Drawing.Size(70, 26)
        Me.btnAction1.Style = ctlButton.ButtonStyles.Flat
        Me.btnAction1.TabIndex = 0
        Me.btnAction1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAction1.UseVisualStyleBackColor = True
        Me.btnAction1.Visible = False
        '
        'calContact1
        '
        Me.calContact1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.calContact1.BackColor = System.Drawing.Color.GhostWhite
        Me.calContact1.Controls.Add(Me.calContactName1)
        Me.calContact1.Controls.Add(Me.HLine1)
        Me.calContact1.Controls.Add(Me.calDuration1)
        Me.calContact1.Controls.Add(Me.calContactPic1)
        Me.calContact1.Controls.Add(Me.calContactTel1)
        Me.calContact1.Location = New System.Drawing.Point(0, 0)
        Me.calContact1.Name = "calContact1"
        Me.calContact1.Size = New System.Drawing.Size(243, 58)
        Me.calContact1.TabIndex = 14
        '
        'calContactName1
        '
        Me.calContactName1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.calContactName1.AutoEllipsis = True
        Me.calContactName1.BackColor = System.Drawing.Color.Transparent
        Me.calContactName1.Cursor = System.Windows.Forms.Cursors.Default
        Me.calContactName1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calContactName1.ForeColor = System.Drawing.Color.Navy
        Me.calContactName1.Location = New System.Drawing.Point(6, 6)
        Me.calContactName1.Name = "calContactName1"
        Me.calContactName1.Size = New System.Drawing.Size(233, 23)
        Me.calContactName1.TabIndex = 14
        Me.calContactName1.UseMnemonic = False
        '
        'HLine1
        '
        Me.HLine1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HLine1.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(223, Byte), Integer))
        Me.HLine1.Location = New System.Drawing.Point(0, 56)
        Me.HLine1.Name = "HLine1"
        Me.HLine1.Size = New System.Drawing.Size(243, 1)
        Me.HLine1.TabIndex = 17
        '
        'calDuration1
        '
        Me.calDuration1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.calDuration1.BackColor = System.Drawing.Color.Transparent
        Me.calDuration1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calDuration1.Location = New System.Drawing.Point(178, 30)
        Me.calDuration1.Name = "calDuration1"
        Me.calDuration1.Size = New System.Drawing.Size(60, 21)
        Me.calDuration1.TabIndex = 22
        Me.calDuration1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'calContactPic1
        '
        Me.calContactPic1.BackColor = System.Drawing.Color.Transparent
        Me.calContactPic1.Cursor = System.Windows.Forms.Cursors.Default
        Me.calContactPic1.Location = New System.Drawing.Point(6, 31)
        Me.calContactPic1.Name = "calContactPic1"
        Me.calContactPic1.Size = New System.Drawing.Size(19, 18)
        Me.calContactPic1.TabIndex = 16
        Me.calContactPic1.TabStop = False
        '
        'calContactTel1
        '
        Me.calContactTel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.calContactTel1.AutoEllipsis = True
        Me.calContactTel1.BackColor = System.Drawing.Color.Transparent
        Me.calContactTel1.Cursor = System.Windows.Forms.Cursors.Default
        Me.calContactTel1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calContactTel1.ForeColor = System.Drawing.Color.Navy
        Me.calContactTel1.Location = New System.Drawing.Point(27, 29)
        Me.calContactTel1.Name = "calContactTel1"
        Me.calContactTel1.Size = New System.Drawing.Size(151, 23)
        Me.calContactTel1.TabIndex = 15
        Me.calContactTel1.UseMnemonic = False
        '
        'pnlPicture
        '
        Me.pnlPicture.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pnlPicture.Controls.Add(Me.labHighlight)
        Me.pnlPicture.Controls.Add(Me.calPicture1)
        Me.pnlPicture.Location = New System.Drawing.Point(0, 57)
        Me.pnlPicture.Name = "pnlPicture"
        Me.pnlPicture.Size = New System.Drawing.Size(51, 51)
        Me.pnlPicture.TabIndex = 16
        '
        'labHighlight
        '
        Me.labHighlight.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labHighlight.BackColor = System.Drawing.Color.White
        Me.labHighlight.Cursor = System.Windows.Forms.Cursors.Default
        Me.labHighlight.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labHighlight.ForeColor = System.Drawing.Color.Black
        Me.labHighlight.Location = New System.Drawing.Point(4, 4)
        Me.labHighlight.Name = "labHighlight"
        Me.labHighlight.Size = New System.Drawing.Size(37, 37)
        Me.labHighlight.TabIndex = 23
        Me.labHighlight.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.labHighlight.UseMnemonic = False
        Me.labHighlight.Visible = False
        '
        'calPicture1
        '
        Me.calPicture1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.calPicture1.Location = New System.Drawing.Point(3, 3)
        Me.calPicture1.Name = "calPicture1"
        Me.calPicture1.Size = New System.Drawing.Size(37, 37)
        Me.calPicture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.calPicture1.TabIndex = 0
        Me.calPicture1.TabStop = False
        '
        'conState1
        '
        Me.conState1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.conState1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conState1.Location = New System.Drawing.Point(6, 44)
        Me.conState1.Name = "conState1"
        Me.conState1.Size = New System.Drawing.Size(5, 15)
        Me.conState1.TabIndex = 21
        Me.conState1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ToolTip
        '
        Me.ToolTip.ShowAlways = True
        '
        'CallItem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Controls.Add(Me.Call1)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CallItem"
        Me.Size = New System.Drawing.Size(245, 111)
        Me.Call1.ResumeLayout(False)
        Me.pnlLocal1.ResumeLayout(False)
        Me.pnlLocal1.PerformLayout()
        CType(Me.calRecordPic1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ActionPanel.ResumeLayout(False)
        Me.ActionPanel.PerformLayout()
        Me.calContact1.ResumeLayout(False)
        CType(Me.calContactPic1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPicture.ResumeLayout(False)
        CType(Me.calPicture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Call1 As System.Windows.Forms.Panel
    Friend WithEvents calContact1 As System.Windows.Forms.Panel
    Friend WithEvents calContactName1 As System.Windows.Forms.Label
    Friend WithEvents HLine1 As System.Windows.Forms.Label
    Friend WithEvents calDuration1 As System.Windows.Forms.Label
    Friend WithEvents calContactPic1 As System.Windows.Forms.PictureBox
    Friend WithEvents calContactTel1 As System.Windows.Forms.Label
    Friend WithEvents pnlPicture As System.Windows.Forms.Panel
    Friend WithEvents calPicture1 As System.Windows.Forms.PictureBox
    Friend WithEvents pnlLocal1 As System.Windows.Forms.Panel
    Friend WithEvents calRecordPic1 As System.Windows.Forms.PictureBox
    Friend WithEvents calDirection1 As System.Windows.Forms.Label
    Friend WithEvents CallDirLabel1 As System.Windows.Forms.Label
    Friend WithEvents calLocal1 As System.Windows.Forms.Label
    Friend WithEvents calLocalLabel1 As System.Windows.Forms.Label
    Friend WithEvents conState1 As System.Windows.Forms.Label
    Friend WithEvents ActionPanel As System.Windows.Forms.Panel
    Friend WithEvents btnAction8 As ctlButton
    Friend WithEvents btnAction7 As ctlButton
    Friend WithEvents btnAction6 As ctlButton
    Friend WithEvents btnAction5 As ctlButton
    Friend WithEvents btnAction4 As ctlButton
    Friend WithEvents btnAction3 As ctlButton
    Friend WithEvents btnAction2 As ctlButton
    Friend WithEvents btnAction1 As ctlButton
    Friend WithEvents Line1 As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents labHighlight As System.Windows.Forms.Label
    Friend WithEvents calTrunk1 As System.Windows.Forms.Label

End Class
