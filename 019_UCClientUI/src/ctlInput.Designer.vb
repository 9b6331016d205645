<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlInput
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
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BackLabel1 = New System.Windows.Forms.Label()
        Me.BackLabel2 = New System.Windows.Forms.Label()
        Me.cmbValue = New System.Windows.Forms.ComboBox()
        Me.lnkValue = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'txtValue
        '
        Me.txtValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtValue.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtValue.Location = New System.Drawing.Point(97, 2)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(322, 16)
        Me.txtValue.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 15)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Label:"
        '
        'BackLabel1
        '
        Me.BackLabel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BackLabel1.BackColor = System.Drawing.Color.White
        Me.BackLabel1.Location = New System.Drawing.Point(95, 0)
        Me.BackLabel1.Name = "BackLabel1"
        Me.BackLabel1.Size = New System.Drawing.Size(326, 20)
        Me.BackLabel1.TabIndex = 7
        '
        'BackLabel2
        '
        Me.BackLabel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BackLabel2.BackColor = System.Drawing.Color.White
        Me.BackLabel2.Location = New System.Drawing.Point(96, 1)
        Me.BackLabel2.Name = "BackLabel2"
        Me.BackLabel2.Size = New System.Drawing.Size(324, 18)
        Me.BackLabel2.TabIndex = 8
        '
        'cmbValue
        '
        Me.cmbValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbValue.FormattingEnabled = True
        Me.cmbValue.Location = New System.Drawing.Point(95, 0)
        Me.cmbValue.Name = "cmbValue"
        Me.cmbValue.Size = New System.Drawing.Size(326, 23)
        Me.cmbValue.TabIndex = 9
        Me.cmbValue.Visible = False
        '
        'lnkValue
        '
        Me.lnkValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkValue.AutoEllipsis = True
        Me.lnkValue.BackColor = System.Drawing.Color.White
        Me.lnkValue.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkValue.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lnkValue.ForeColor = System.Drawing.Color.Navy
        Me.lnkValue.Location = New System.Drawing.Point(97, 2)
        Me.lnkValue.Name = "lnkValue"
        Me.lnkValue.Size = New System.Drawing.Size(322, 16)
        Me.lnkValue.TabIndex = 10
        Me.lnkValue.Visible = False
        '
        'ctlInput
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.lnkValue)
        Me.Controls.Add(Me.txtValue)
        Me.Controls.Add(Me.cmbValue)
        Me.Controls.Add(Me.BackLabel2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BackLabel1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "ctlInput"
        Me.Size = New System.Drawing.Size(422, 28)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BackLabel1 As System.Windows.Forms.Label
    Friend WithEvents BackLabel2 As System.Windows.Forms.Label
    Friend WithEvents cmbValue As System.Windows.Forms.ComboBox
    Friend WithEvents lnkValue As System.Windows.Forms.Label
End Class
