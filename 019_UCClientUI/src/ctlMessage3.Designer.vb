<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlMessage3
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.rtb = New System.Windows.Forms.RichTextBox()
        Me.btnEmo = New System.Windows.Forms.Button()
        Me.btnFont = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'rtb
        '
        Me.rtb.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtb.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtb.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtb.Location = New System.Drawing.Point(3, 3)
        Me.rtb.Name = "rtb"
        Me.rtb.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtb.Size = New System.Drawing.Size(170, 168)
        Me.rtb.TabIndex = 0
        Me.rtb.Text = ""
        '
        'btnEmo
        '
        Me.btnEmo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnEmo.BackColor = System.Drawing.Color.White
        Me.btnEmo.FlatAppearance.BorderSize = 0
        Me.btnEmo.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.btnEmo.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnEmo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEmo.Image = My.Resources.Resources.Smiley
        Me.btnEmo.Location = New System.Drawing.Point(150, 148)
        Me.btnEmo.Name = "btnEmo"
        Me.btnEmo.Size = New System.Drawing.Size(23, 23)
        Me.btnEmo.TabIndex = 6
        Me.btnEmo.UseVisualStyleBackColor = False
        Me.btnEmo.Visible = False
        '
        'btnFont
        '
        Me.btnFont.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFont.BackColor = System.Drawing.Color.White
        Me.btnFont.FlatAppearance.BorderSize = 0
        Me.btnFont.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.btnFont.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnFont.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFont.Image = My.Resources.Resources.Font
        Me.btnFont.Location = New System.Drawing.Point(150, 5)
        Me.btnFont.Name = "btnFont"
        Me.btnFont.Size = New System.Drawing.Size(23, 23)
        Me.btnFont.TabIndex = 5
        Me.btnFont.UseVisualStyleBackColor = False
        '
        'ctlMessage3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.btnFont)
        Me.Controls.Add(Me.btnEmo)
        Me.Controls.Add(Me.rtb)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ctlMessage3"
        Me.Size = New System.Drawing.Size(175, 173)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents rtb As System.Windows.Forms.RichTextBox
    Friend WithEvents btnFont As System.Windows.Forms.Button
    Friend WithEvents btnEmo As System.Windows.Forms.Button
End Class
