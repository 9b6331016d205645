<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMsgOptions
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
        Me.pnlFont = New System.Windows.Forms.Panel()
        Me.lblBold = New System.Windows.Forms.Label()
        Me.lblUnderline = New System.Windows.Forms.Label()
        Me.lblItalic = New System.Windows.Forms.Label()
        Me.pnlEmo = New System.Windows.Forms.Panel()
        Me.emo4 = New System.Windows.Forms.Label()
        Me.emo1 = New System.Windows.Forms.Label()
        Me.emo3 = New System.Windows.Forms.Label()
        Me.emo2 = New System.Windows.Forms.Label()
        Me.pnlFont.SuspendLayout()
        Me.pnlEmo.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlFont
        '
        Me.pnlFont.BackColor = System.Drawing.Color.White
        Me.pnlFont.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFont.Controls.Add(Me.lblBold)
        Me.pnlFont.Controls.Add(Me.lblUnderline)
        Me.pnlFont.Controls.Add(Me.lblItalic)
        Me.pnlFont.Location = New System.Drawing.Point(0, 0)
        Me.pnlFont.Name = "pnlFont"
        Me.pnlFont.Size = New System.Drawing.Size(71, 23)
        Me.pnlFont.TabIndex = 0
        Me.pnlFont.Visible = False
        '
        'lblBold
        '
        Me.lblBold.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblBold.Image = My.Resources.Resources.FontBold16
        Me.lblBold.Location = New System.Drawing.Point(2, 2)
        Me.lblBold.Name = "lblBold"
        Me.lblBold.Size = New System.Drawing.Size(19, 18)
        Me.lblBold.TabIndex = 1
        '
        'lblUnderline
        '
        Me.lblUnderline.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblUnderline.Image = My.Resources.Resources.FontUnderline16
        Me.lblUnderline.Location = New System.Drawing.Point(49, 2)
        Me.lblUnderline.Name = "lblUnderline"
        Me.lblUnderline.Size = New System.Drawing.Size(19, 18)
        Me.lblUnderline.TabIndex = 3
        '
        'lblItalic
        '
        Me.lblItalic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblItalic.Image = My.Resources.Resources.FontItalic16
        Me.lblItalic.Location = New System.Drawing.Point(26, 2)
        Me.lblItalic.Name = "lblItalic"
        Me.lblItalic.Size = New System.Drawing.Size(19, 18)
        Me.lblItalic.TabIndex = 2
        '
        'pnlEmo
        '
        Me.pnlEmo.BackColor = System.Drawing.Color.White
        Me.pnlEmo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlEmo.Controls.Add(Me.emo4)
        Me.pnlEmo.Controls.Add(Me.emo1)
        Me.pnlEmo.Controls.Add(Me.emo3)
        Me.pnlEmo.Controls.Add(Me.emo2)
        Me.pnlEmo.Location = New System.Drawing.Point(0, 0)
        Me.pnlEmo.Name = "pnlEmo"
        Me.pnlEmo.Size = New System.Drawing.Size(112, 27)
        Me.pnlEmo.TabIndex = 1
        Me.pnlEmo.Visible = False
        '
        'emo4
        '
        Me.emo4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.emo4.Image = My.Resources.Resources.emoConfused
        Me.emo4.Location = New System.Drawing.Point(84, 2)
        Me.emo4.Name = "emo4"
        Me.emo4.Size = New System.Drawing.Size(23, 23)
        Me.emo4.TabIndex = 4
        '
        'emo1
        '
        Me.emo1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.emo1.Image = My.Resources.Resources.emoSmile
        Me.emo1.Location = New System.Drawing.Point(2, 2)
        Me.emo1.Name = "emo1"
        Me.emo1.Size = New System.Drawing.Size(23, 23)
        Me.emo1.TabIndex = 1
        '
        'emo3
        '
        Me.emo3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.emo3.Image = My.Resources.Resources.emoWink
        Me.emo3.Location = New System.Drawing.Point(58, 2)
        Me.emo3.Name = "emo3"
        Me.emo3.Size = New System.Drawing.Size(23, 23)
        Me.emo3.TabIndex = 3
        '
        'emo2
        '
        Me.emo2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.emo2.Image = My.Resources.Resources.emoSad
        Me.emo2.Location = New System.Drawing.Point(30, 2)
        Me.emo2.Name = "emo2"
        Me.emo2.Size = New System.Drawing.Size(23, 23)
        Me.emo2.TabIndex = 2
        '
        'frmMsgOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Magenta
        Me.ClientSize = New System.Drawing.Size(122, 28)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlFont)
        Me.Controls.Add(Me.pnlEmo)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmMsgOptions"
        Me.Opacity = 0.9R
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.Magenta
        Me.pnlFont.ResumeLayout(False)
        Me.pnlEmo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlFont As System.Windows.Forms.Panel
    Friend WithEvents lblBold As System.Windows.Forms.Label
    Friend WithEvents lblUnderline As System.Windows.Forms.Label
    Friend WithEvents lblItalic As System.Windows.Forms.Label
    Friend WithEvents pnlEmo As System.Windows.Forms.Panel
    Friend WithEvents emo1 As System.Windows.Forms.Label
    Friend WithEvents emo3 As System.Windows.Forms.Label
    Friend WithEvents emo2 As System.Windows.Forms.Label
    Friend WithEvents emo4 As System.Windows.Forms.Label
End Class
