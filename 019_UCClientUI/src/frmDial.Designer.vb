<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDial
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.LabelLR = New System.Windows.Forms.Label()
        Me.LabelTR = New System.Windows.Forms.Label()
        Me.LabelBL = New System.Windows.Forms.Label()
        Me.LabelBR = New System.Windows.Forms.Label()
        Me.btnDial = New System.Windows.Forms.Button()
        Me.LabelC = New System.Windows.Forms.Label()
        Me.btnHangup = New System.Windows.Forms.Button()
        Me.Timer500 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.LabelBR2 = New System.Windows.Forms.Label()
        Me.LabelBR1 = New System.Windows.Forms.Label()
        Me.LabelB = New System.Windows.Forms.Label()
        Me.mnuDial = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SuspendLayout()
        '
        'LabelLR
        '
        Me.LabelLR.BackColor = System.Drawing.Color.Magenta
        Me.LabelLR.Location = New System.Drawing.Point(0, 0)
        Me.LabelLR.Name = "LabelLR"
        Me.LabelLR.Size = New System.Drawing.Size(1, 1)
        Me.LabelLR.TabIndex = 0
        '
        'LabelTR
        '
        Me.LabelTR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelTR.BackColor = System.Drawing.Color.Magenta
        Me.LabelTR.Location = New System.Drawing.Point(138, 0)
        Me.LabelTR.Name = "LabelTR"
        Me.LabelTR.Size = New System.Drawing.Size(1, 1)
        Me.LabelTR.TabIndex = 1
        '
        'LabelBL
        '
        Me.LabelBL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelBL.BackColor = System.Drawing.Color.Magenta
        Me.LabelBL.Location = New System.Drawing.Point(0, 27)
        Me.LabelBL.Name = "LabelBL"
        Me.LabelBL.Size = New System.Drawing.Size(1, 1)
        Me.LabelBL.TabIndex = 2
        '
        'LabelBR
        '
        Me.LabelBR.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelBR.BackColor = System.Drawing.Color.Magenta
        Me.LabelBR.Location = New System.Drawing.Point(73, 24)
        Me.LabelBR.Name = "LabelBR"
        Me.LabelBR.Size = New System.Drawing.Size(66, 4)
        Me.LabelBR.TabIndex = 3
        '
        'btnDial
        '
        Me.btnDial.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDial.Image = My.Resources.Resources.MakeCall16
        Me.btnDial.Location = New System.Drawing.Point(72, 1)
        Me.btnDial.Name = "btnDial"
        Me.btnDial.Size = New System.Drawing.Size(22, 22)
        Me.btnDial.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.btnDial, "Dial")
        Me.btnDial.UseVisualStyleBackColor = True
        '
        'LabelC
        '
        Me.LabelC.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelC.BackColor = System.Drawing.Color.Magenta
        Me.LabelC.Location = New System.Drawing.Point(2, 2)
        Me.LabelC.Name = "LabelC"
        Me.LabelC.Size = New System.Drawing.Size(69, 24)
        Me.LabelC.TabIndex = 5
        '
        'btnHangup
        '
        Me.btnHangup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnHangup.Image = My.Resources.Resources.Hangup16
        Me.btnHangup.Location = New System.Drawing.Point(94, 1)
        Me.btnHangup.Name = "btnHangup"
        Me.btnHangup.Size = New System.Drawing.Size(22, 22)
        Me.btnHangup.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.btnHangup, "Hangup")
        Me.btnHangup.UseVisualStyleBackColor = True
        '
        'Timer500
        '
        Me.Timer500.Enabled = True
        Me.Timer500.Interval = 1000
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Image = My.Resources.Resources.Hide16
        Me.btnDelete.Location = New System.Drawing.Point(116, 1)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(22, 22)
        Me.btnDelete.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.btnDelete, "Hide")
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'LabelBR2
        '
        Me.LabelBR2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelBR2.BackColor = System.Drawing.Color.Magenta
        Me.LabelBR2.Location = New System.Drawing.Point(138, 23)
        Me.LabelBR2.Name = "LabelBR2"
        Me.LabelBR2.Size = New System.Drawing.Size(1, 1)
        Me.LabelBR2.TabIndex = 8
        '
        'LabelBR1
        '
        Me.LabelBR1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelBR1.BackColor = System.Drawing.Color.Magenta
        Me.LabelBR1.Location = New System.Drawing.Point(72, 27)
        Me.LabelBR1.Name = "LabelBR1"
        Me.LabelBR1.Size = New System.Drawing.Size(1, 1)
        Me.LabelBR1.TabIndex = 9
        '
        'LabelB
        '
        Me.LabelB.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelB.BackColor = System.Drawing.Color.Magenta
        Me.LabelB.Location = New System.Drawing.Point(0, 5)
        Me.LabelB.Name = "LabelB"
        Me.LabelB.Size = New System.Drawing.Size(71, 21)
        Me.LabelB.TabIndex = 10
        Me.LabelB.Visible = False
        '
        'mnuDial
        '
        Me.mnuDial.Name = "mnuDial"
        Me.mnuDial.Size = New System.Drawing.Size(61, 4)
        '
        'frmDial
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(118, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(139, 28)
        Me.Controls.Add(Me.LabelB)
        Me.Controls.Add(Me.LabelBR1)
        Me.Controls.Add(Me.LabelBR2)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnHangup)
        Me.Controls.Add(Me.LabelC)
        Me.Controls.Add(Me.btnDial)
        Me.Controls.Add(Me.LabelBR)
        Me.Controls.Add(Me.LabelBL)
        Me.Controls.Add(Me.LabelTR)
        Me.Controls.Add(Me.LabelLR)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmDial"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.Magenta
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelLR As System.Windows.Forms.Label
    Friend WithEvents LabelTR As System.Windows.Forms.Label
    Friend WithEvents LabelBL As System.Windows.Forms.Label
    Friend WithEvents LabelBR As System.Windows.Forms.Label
    Friend WithEvents btnDial As System.Windows.Forms.Button
    Friend WithEvents LabelC As System.Windows.Forms.Label
    Friend WithEvents btnHangup As System.Windows.Forms.Button
    Friend WithEvents Timer500 As System.Windows.Forms.Timer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents LabelBR2 As System.Windows.Forms.Label
    Friend WithEvents LabelBR1 As System.Windows.Forms.Label
    Friend WithEvents LabelB As System.Windows.Forms.Label
    Friend WithEvents mnuDial As System.Windows.Forms.ContextMenuStrip
End Class
