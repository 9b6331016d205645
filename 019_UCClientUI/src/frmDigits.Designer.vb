<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDigits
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
        Me.components = New System.ComponentModel.Container
        Me.Digit1 = New System.Windows.Forms.Button
        Me.Digit2 = New System.Windows.Forms.Button
        Me.Digit3 = New System.Windows.Forms.Button
        Me.Digit6 = New System.Windows.Forms.Button
        Me.Digit5 = New System.Windows.Forms.Button
        Me.Digit4 = New System.Windows.Forms.Button
        Me.Digit9 = New System.Windows.Forms.Button
        Me.Digit8 = New System.Windows.Forms.Button
        Me.Digit7 = New System.Windows.Forms.Button
        Me.Digit11 = New System.Windows.Forms.Button
        Me.Digit0 = New System.Windows.Forms.Button
        Me.Digit10 = New System.Windows.Forms.Button
        Me.Timer250 = New System.Windows.Forms.Timer(Me.components)
        Me.btnClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Digit1
        '
        Me.Digit1.Image = Global.UCClientUI.My.Resources.Resources.Digit1
        Me.Digit1.Location = New System.Drawing.Point(0, 1)
        Me.Digit1.Name = "Digit1"
        Me.Digit1.Size = New System.Drawing.Size(36, 28)
        Me.Digit1.TabIndex = 0
        Me.Digit1.UseVisualStyleBackColor = True
        '
        'Digit2
        '
        Me.Digit2.Image = Global.UCClientUI.My.Resources.Resources.Digit2
        Me.Digit2.Location = New System.Drawing.Point(36, 1)
        Me.Digit2.Name = "Digit2"
        Me.Digit2.Size = New System.Drawing.Size(36, 28)
        Me.Digit2.TabIndex = 1
        Me.Digit2.UseVisualStyleBackColor = True
        '
        'Digit3
        '
        Me.Digit3.Image = Global.UCClientUI.My.Resources.Resources.Digit3
        Me.Digit3.Location = New System.Drawing.Point(72, 1)
        Me.Digit3.Name = "Digit3"
        Me.Digit3.Size = New System.Drawing.Size(36, 28)
        Me.Digit3.TabIndex = 3
        Me.Digit3.UseVisualStyleBackColor = True
        '
        'Digit6
        '
        Me.Digit6.Image = Global.UCClientUI.My.Resources.Resources.Digit6
        Me.Digit6.Location = New System.Drawing.Point(72, 29)
        Me.Digit6.Name = "Digit6"
        Me.Digit6.Size = New System.Drawing.Size(36, 28)
        Me.Digit6.TabIndex = 6
        Me.Digit6.UseVisualStyleBackColor = True
        '
        'Digit5
        '
        Me.Digit5.Image = Global.UCClientUI.My.Resources.Resources.Digit5
        Me.Digit5.Location = New System.Drawing.Point(36, 29)
        Me.Digit5.Name = "Digit5"
        Me.Digit5.Size = New System.Drawing.Size(36, 28)
        Me.Digit5.TabIndex = 5
        Me.Digit5.UseVisualStyleBackColor = True
        '
        'Digit4
        '
        Me.Digit4.Image = Global.UCClientUI.My.Resources.Resources.Digit4
        Me.Digit4.Location = New System.Drawing.Point(0, 29)
        Me.Digit4.Name = "Digit4"
        Me.Digit4.Size = New System.Drawing.Size(36, 28)
        Me.Digit4.TabIndex = 4
        Me.Digit4.UseVisualStyleBackColor = True
        '
        'Digit9
        '
        Me.Digit9.Image = Global.UCClientUI.My.Resources.Resources.Digit9
        Me.Digit9.Location = New System.Drawing.Point(72, 57)
        Me.Digit9.Name = "Digit9"
        Me.Digit9.Size = New System.Drawing.Size(36, 28)
        Me.Digit9.TabIndex = 9
        Me.Digit9.UseVisualStyleBackColor = True
        '
        'Digit8
        '
        Me.Digit8.Image = Global.UCClientUI.My.Resources.Resources.Digit8
        Me.Digit8.Location = New System.Drawing.Point(36, 57)
        Me.Digit8.Name = "Digit8"
        Me.Digit8.Size = New System.Drawing.Size(36, 28)
        Me.Digit8.TabIndex = 8
        Me.Digit8.UseVisualStyleBackColor = True
        '
        'Digit7
        '
        Me.Digit7.Image = Global.UCClientUI.My.Resources.Resources.Digit7
        Me.Digit7.Location = New System.Drawing.Point(0, 57)
        Me.Digit7.Name = "Digit7"
        Me.Digit7.Size = New System.Drawing.Size(36, 28)
        Me.Digit7.TabIndex = 7
        Me.Digit7.UseVisualStyleBackColor = True
        '
        'Digit11
        '
        Me.Digit11.Image = Global.UCClientUI.My.Resources.Resources.DigitH
        Me.Digit11.Location = New System.Drawing.Point(72, 85)
        Me.Digit11.Name = "Digit11"
        Me.Digit11.Size = New System.Drawing.Size(36, 28)
        Me.Digit11.TabIndex = 12
        Me.Digit11.UseVisualStyleBackColor = True
        '
        'Digit0
        '
        Me.Digit0.Image = Global.UCClientUI.My.Resources.Resources.Digit0
        Me.Digit0.Location = New System.Drawing.Point(36, 85)
        Me.Digit0.Name = "Digit0"
        Me.Digit0.Size = New System.Drawing.Size(36, 28)
        Me.Digit0.TabIndex = 11
        Me.Digit0.UseVisualStyleBackColor = True
        '
        'Digit10
        '
        Me.Digit10.Image = Global.UCClientUI.My.Resources.Resources.DigitS
        Me.Digit10.Location = New System.Drawing.Point(0, 85)
        Me.Digit10.Name = "Digit10"
        Me.Digit10.Size = New System.Drawing.Size(36, 28)
        Me.Digit10.TabIndex = 10
        Me.Digit10.UseVisualStyleBackColor = True
        '
        'Timer250
        '
        Me.Timer250.Enabled = True
        Me.Timer250.Interval = 250
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(34, 123)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(38, 26)
        Me.btnClose.TabIndex = 13
        Me.btnClose.Text = "Cancel"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmDigits
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(108, 114)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.Digit11)
        Me.Controls.Add(Me.Digit0)
        Me.Controls.Add(Me.Digit10)
        Me.Controls.Add(Me.Digit9)
        Me.Controls.Add(Me.Digit8)
        Me.Controls.Add(Me.Digit7)
        Me.Controls.Add(Me.Digit6)
        Me.Controls.Add(Me.Digit5)
        Me.Controls.Add(Me.Digit4)
        Me.Controls.Add(Me.Digit3)
        Me.Controls.Add(Me.Digit2)
        Me.Controls.Add(Me.Digit1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDigits"
        Me.Opacity = 0.8
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Digit1 As System.Windows.Forms.Button
    Friend WithEvents Digit2 As System.Windows.Forms.Button
    Friend WithEvents Digit3 As System.Windows.Forms.Button
    Friend WithEvents Digit6 As System.Windows.Forms.Button
    Friend WithEvents Digit5 As System.Windows.Forms.Button
    Friend WithEvents Digit4 As System.Windows.Forms.Button
    Friend WithEvents Digit9 As System.Windows.Forms.Button
    Friend WithEvents Digit8 As System.Windows.Forms.Button
    Friend WithEvents Digit7 As System.Windows.Forms.Button
    Friend WithEvents Digit11 As System.Windows.Forms.Button
    Friend WithEvents Digit0 As System.Windows.Forms.Button
    Friend WithEvents Digit10 As System.Windows.Forms.Button
    Friend WithEvents Timer250 As System.Windows.Forms.Timer
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
