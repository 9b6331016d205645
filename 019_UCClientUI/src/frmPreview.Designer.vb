<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPreview
  Inherits System.Windows.Forms.Form

  <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPreview))
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.calContactTel = New System.Windows.Forms.Label()
        Me.ActionPanel = New System.Windows.Forms.Panel()
        Me.btnAction9 = New ctlButton()
        Me.btnAction8 = New ctlButton()
        Me.btnAction7 = New ctlButton()
        Me.btnAction6 = New ctlButton()
        Me.btnAction5 = New ctlButton()
        Me.btnAction4 = New ctlButton()
        Me.btnAction3 = New ctlButton()
        Me.btnAction2 = New ctlButton()
        Me.btnAction1 = New ctlButton()
        Me.FadeTimer = New System.Windows.Forms.Timer(Me.components)
        Me.calContactName = New System.Windows.Forms.Label()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlCall = New System.Windows.Forms.Panel()
        Me.calNotes = New System.Windows.Forms.Label()
        Me.calLocal = New System.Windows.Forms.Label()
        Me.calDDI = New System.Windows.Forms.Label()
        Me.Line = New System.Windows.Forms.Label()
        Me.calPicture = New System.Windows.Forms.PictureBox()
        Me.pnlMessage = New System.Windows.Forms.Panel()
        Me.Message2 = New ctlMessage3()
        Me.Message = New ctlMessage()
        Me.Panel = New System.Windows.Forms.Panel()
        Me.Caption = New System.Windows.Forms.Label()
        Me.btnClose = New ctlRollover()
        Me.ActionPanel.SuspendLayout()
        Me.pnlCall.SuspendLayout()
        CType(Me.calPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMessage.SuspendLayout()
        Me.Panel.SuspendLayout()
        CType(Me.btnClose, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainPanel
        '
        Me.MainPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(265, 98)
        Me.MainPanel.TabIndex = 0
        '
        'calContactTel
        '
        Me.calContactTel.AutoSize = True
        Me.calContactTel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calContactTel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calContactTel.ForeColor = System.Drawing.Color.Navy
        Me.calContactTel.Location = New System.Drawing.Point(6, 19)
        Me.calContactTel.Name = "calContactTel"
        Me.calContactTel.Size = New System.Drawing.Size(0, 15)
        Me.calContactTel.TabIndex = 1
        Me.calContactTel.UseMnemonic = False
        '
        'ActionPanel
        '
        Me.ActionPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ActionPanel.BackColor = System.Drawing.Color.White
        Me.ActionPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ActionPanel.Controls.Add(Me.btnAction9)
        Me.ActionPanel.Controls.Add(Me.btnAction8)
        Me.ActionPanel.Controls.Add(Me.btnAction7)
        Me.ActionPanel.Controls.Add(Me.btnAction6)
        Me.ActionPanel.Controls.Add(Me.btnAction5)
        Me.ActionPanel.Controls.Add(Me.btnAction4)
        Me.ActionPanel.Controls.Add(Me.btnAction3)
        Me.ActionPanel.Controls.Add(Me.btnAction2)
        Me.ActionPanel.Controls.Add(Me.btnAction1)
        Me.ActionPanel.Location = New System.Drawing.Point(0, 72)
        Me.ActionPanel.Name = "ActionPanel"
        Me.ActionPanel.Size = New System.Drawing.Size(265, 26)
        Me.ActionPanel.TabIndex = 6
        '
        'btnAction9
        '
        Me.btnAction9.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAction9.Description = ""
        Me.btnAction9.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAction9.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnAction9.FlatAppearance.BorderSize = 0
        Me.btnAction9.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.btnAction9.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.btnAction9.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnAction9.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAction9.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction9.Location = New System.Drawing.Point(262, 0)
        Me.btnAction9.Name = "btnAction9"
        Me.btnAction9.Size = New System.Drawing.Size(20, 24)
        Me.btnAction9.Style = ctlButton.ButtonStyles.Flat
        Me.btnAction9.TabIndex = 8
        Me.btnAction9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction9.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAction9.UseVisualStyleBackColor = True
        Me.btnAction9.Visible = False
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
        Me.btnAction8.Location = New System.Drawing.Point(242, 0)
        Me.btnAction8.Name = "btnAction8"
        Me.btnAction8.Size = New System.Drawing.Size(20, 24)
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
        Me.btnAction7.Location = New System.Drawing.Point(222, 0)
        Me.btnAction7.Name = "btnAction7"
        Me.btnAction7.Size = New System.Drawing.Size(20, 24)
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
        Me.btnAction6.Location = New System.Drawing.Point(202, 0)
        Me.btnAction6.Name = "btnAction6"
        Me.btnAction6.Size = New System.Drawing.Size(20, 24)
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
        Me.btnAction5.Location = New System.Drawing.Point(182, 0)
        Me.btnAction5.Name = "btnAction5"
        Me.btnAction5.Size = New System.Drawing.Size(20, 24)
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
        Me.btnAction4.Location = New System.Drawing.Point(162, 0)
        Me.btnAction4.Name = "btnAction4"
        Me.btnAction4.Size = New System.Drawing.Size(20, 24)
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
        Me.btnAction3.Location = New System.Drawing.Point(142, 0)
        Me.btnAction3.Name = "btnAction3"
        Me.btnAction3.Size = New System.Drawing.Size(20, 24)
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
        Me.btnAction2.Size = New System.Drawing.Size(72, 24)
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
        Me.btnAction1.Size = New System.Drawing.Size(70, 24)
        Me.btnAction1.Style = ctlButton.ButtonStyles.Flat
        Me.btnAction1.TabIndex = 0
        Me.btnAction1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAction1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAction1.UseVisualStyleBackColor = True
        Me.btnAction1.Visible = False
        '
        'FadeTimer
        '
        Me.FadeTimer.Enabled = True
        Me.FadeTimer.Interval = 5000
        '
        'calContactName
        '
        Me.calContactName.AutoSize = True
        Me.calContactName.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calContactName.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calContactName.ForeColor = System.Drawing.Color.Navy
        Me.calContactName.Location = New System.Drawing.Point(6, 3)
        Me.calContactName.Name = "calContactName"
        Me.calContactName.Size = New System.Drawing.Size(0, 15)
        Me.calContactName.TabIndex = 0
        Me.calContactName.UseMnemonic = False
        '
        'ToolTip
        '
        Me.ToolTip.ShowAlways = True
        '
        'pnlCall
        '
        Me.pnlCall.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlCall.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.pnlCall.Controls.Add(Me.calNotes)
        Me.pnlCall.Controls.Add(Me.calLocal)
        Me.pnlCall.Controls.Add(Me.calDDI)
        Me.pnlCall.Controls.Add(Me.Line)
        Me.pnlCall.Controls.Add(Me.calPicture)
        Me.pnlCall.Controls.Add(Me.calContactTel)
        Me.pnlCall.Controls.Add(Me.calContactName)
        Me.pnlCall.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pnlCall.Location = New System.Drawing.Point(1, 21)
        Me.pnlCall.Name = "pnlCall"
        Me.pnlCall.Size = New System.Drawing.Size(263, 53)
        Me.pnlCall.TabIndex = 5
        Me.pnlCall.Visible = False
        '
        'calNotes
        '
        Me.calNotes.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calNotes.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calNotes.ForeColor = System.Drawing.Color.Black
        Me.calNotes.Image = Global.UCClientUI.My.Resources.Resources.Note16
        Me.calNotes.Location = New System.Drawing.Point(244, 3)
        Me.calNotes.Name = "calNotes"
        Me.calNotes.Size = New System.Drawing.Size(16, 16)
        Me.calNotes.TabIndex = 6
        Me.calNotes.UseMnemonic = False
        Me.calNotes.Visible = False
        '
        'calLocal
        '
        Me.calLocal.AutoSize = True
        Me.calLocal.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calLocal.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calLocal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.calLocal.Location = New System.Drawing.Point(253, 32)
        Me.calLocal.Name = "calLocal"
        Me.calLocal.Size = New System.Drawing.Size(0, 15)
        Me.calLocal.TabIndex = 4
        Me.calLocal.UseMnemonic = False
        Me.calLocal.Visible = False
        '
        'calDDI
        '
        Me.calDDI.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calDDI.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calDDI.ForeColor = System.Drawing.Color.Black
        Me.calDDI.Image = Global.UCClientUI.My.Resources.Resources.DdiIcon16
        Me.calDDI.Location = New System.Drawing.Point(236, 32)
        Me.calDDI.Name = "calDDI"
        Me.calDDI.Size = New System.Drawing.Size(16, 16)
        Me.calDDI.TabIndex = 5
        Me.calDDI.UseMnemonic = False
        Me.calDDI.Visible = False
        '
        'Line
        '
        Me.Line.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Line.BackColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(200, Byte), Integer), CType(CType(200, Byte), Integer))
        Me.Line.Location = New System.Drawing.Point(0, 52)
        Me.Line.Name = "Line"
        Me.Line.Size = New System.Drawing.Size(263, 1)
        Me.Line.TabIndex = 3
        Me.Line.Text = "Label1"
        '
        'calPicture
        '
        Me.calPicture.Location = New System.Drawing.Point(6, 2)
        Me.calPicture.Name = "calPicture"
        Me.calPicture.Size = New System.Drawing.Size(16, 16)
        Me.calPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.calPicture.TabIndex = 2
        Me.calPicture.TabStop = False
        '
        'pnlMessage
        '
        Me.pnlMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlMessage.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.pnlMessage.Controls.Add(Me.Message2)
        Me.pnlMessage.Controls.Add(Me.Message)
        Me.pnlMessage.Location = New System.Drawing.Point(1, 21)
        Me.pnlMessage.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlMessage.Name = "pnlMessage"
        Me.pnlMessage.Size = New System.Drawing.Size(263, 53)
        Me.pnlMessage.TabIndex = 6
        Me.pnlMessage.Visible = False
        '
        'Message2
        '
        Me.Message2.BackColor = System.Drawing.Color.Transparent
        Me.Message2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Message2.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.Message2.FromText = ""
        Me.Message2.Location = New System.Drawing.Point(0, 0)
        Me.Message2.Margin = New System.Windows.Forms.Padding(0)
        Me.Message2.MessageColor = System.Drawing.SystemColors.Window
        Me.Message2.Name = "Message2"
        Me.Message2.Readonly = False
        Me.Message2.Rtf = "{\rtf1\ansi\ansicpg1252\deff0\deflang2057{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}}" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "\viewkind4\uc1\pard\f0\fs17\par" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "}" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.Message2.Size = New System.Drawing.Size(263, 53)
        Me.Message2.TabIndex = 1
        Me.Message2.Visible = False
        '
        'Message
        '
        Me.Message.BackColor = System.Drawing.Color.Transparent
        Me.Message.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Message.Edit = False
        Me.Message.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.Message.Location = New System.Drawing.Point(0, 0)
        Me.Message.Margin = New System.Windows.Forms.Padding(0)
        Me.Message.Name = "Message"
        Me.Message.Size = New System.Drawing.Size(263, 53)
        Me.Message.TabIndex = 0
        '
        'Panel
        '
        Me.Panel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel.BackgroundImage = Global.UCClientUI.My.Resources.Resources.BannerM
        Me.Panel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel.Controls.Add(Me.Caption)
        Me.Panel.Controls.Add(Me.btnClose)
        Me.Panel.Location = New System.Drawing.Point(1, 1)
        Me.Panel.Name = "Panel"
        Me.Panel.Size = New System.Drawing.Size(263, 20)
        Me.Panel.TabIndex = 4
        '
        'Caption
        '
        Me.Caption.AutoSize = True
        Me.Caption.BackColor = System.Drawing.Color.Transparent
        Me.Caption.ForeColor = System.Drawing.Color.White
        Me.Caption.Location = New System.Drawing.Point(6, 3)
        Me.Caption.Name = "Caption"
        Me.Caption.Size = New System.Drawing.Size(0, 13)
        Me.Caption.TabIndex = 2
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.BackColor = System.Drawing.Color.Transparent
        Me.btnClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.Location = New System.Drawing.Point(247, 3)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.RolloverImage = "PreviewClose"
        Me.btnClose.Size = New System.Drawing.Size(14, 14)
        Me.btnClose.TabIndex = 4
        Me.btnClose.TabStop = False
        '
        'frmPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(265, 98)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlCall)
        Me.Controls.Add(Me.pnlMessage)
        Me.Controls.Add(Me.ActionPanel)
        Me.Controls.Add(Me.Panel)
        Me.Controls.Add(Me.MainPanel)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Location = New System.Drawing.Point(-10000, -10000)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPreview"
        Me.Opacity = 0.6R
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.Magenta
        Me.ActionPanel.ResumeLayout(False)
        Me.ActionPanel.PerformLayout()
        Me.pnlCall.ResumeLayout(False)
        Me.pnlCall.PerformLayout()
        CType(Me.calPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMessage.ResumeLayout(False)
        Me.Panel.ResumeLayout(False)
        Me.Panel.PerformLayout()
        CType(Me.btnClose, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

  End Sub
  Friend WithEvents MainPanel As System.Windows.Forms.Panel
  Friend WithEvents btnAction6 As ctlButton
  Friend WithEvents btnAction5 As ctlButton
  Friend WithEvents calContactTel As System.Windows.Forms.Label
  Friend WithEvents btnAction4 As ctlButton
  Friend WithEvents ActionPanel As System.Windows.Forms.Panel
  Friend WithEvents btnAction3 As ctlButton
  Friend WithEvents btnAction2 As ctlButton
  Friend WithEvents btnAction1 As ctlButton
  Friend WithEvents FadeTimer As System.Windows.Forms.Timer
  Friend WithEvents btnClose As ctlRollover
  Friend WithEvents Panel As System.Windows.Forms.Panel
  Friend WithEvents Caption As System.Windows.Forms.Label
  Friend WithEvents calContactName As System.Windows.Forms.Label
  Public WithEvents ToolTip As System.Windows.Forms.ToolTip
  Friend WithEvents pnlCall As System.Windows.Forms.Panel
  Friend WithEvents btnAction7 As ctlButton
  Friend WithEvents calPicture As System.Windows.Forms.PictureBox
  Friend WithEvents pnlMessage As System.Windows.Forms.Panel
  Friend WithEvents Message As ctlMessage
  Friend WithEvents Line As System.Windows.Forms.Label
  Friend WithEvents btnAction8 As ctlButton
  Friend WithEvents Message2 As ctlMessage3
  Friend WithEvents calLocal As System.Windows.Forms.Label
  Friend WithEvents calDDI As System.Windows.Forms.Label
  Friend WithEvents btnAction9 As ctlButton
  Friend WithEvents calNotes As System.Windows.Forms.Label
End Class
