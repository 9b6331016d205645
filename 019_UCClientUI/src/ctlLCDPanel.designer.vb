<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlLCDPanel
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
        Me.Label1A = New System.Windows.Forms.Label()
        Me.Label1B = New System.Windows.Forms.Label()
        Me.Label2A = New System.Windows.Forms.Label()
        Me.Label2B = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'Label1A
        '
        Me.Label1A.AutoSize = True
        Me.Label1A.BackColor = System.Drawing.Color.Transparent
        Me.Label1A.ForeColor = System.Drawing.Color.Black
        Me.Label1A.Location = New System.Drawing.Point(-1, -1)
        Me.Label1A.Name = "Label1A"
        Me.Label1A.Size = New System.Drawing.Size(0, 13)
        Me.Label1A.TabIndex = 0
        '
        'Label1B
        '
        Me.Label1B.AutoSize = True
        Me.Label1B.BackColor = System.Drawing.Color.Transparent
        Me.Label1B.ForeColor = System.Drawing.Color.DimGray
        Me.Label1B.Location = New System.Drawing.Point(0, 0)
        Me.Label1B.Name = "Label1B"
        Me.Label1B.Size = New System.Drawing.Size(0, 13)
        Me.Label1B.TabIndex = 1
        '
        'Label2A
        '
        Me.Label2A.AutoSize = True
        Me.Label2A.BackColor = System.Drawing.Color.Transparent
        Me.Label2A.ForeColor = System.Drawing.Color.Black
        Me.Label2A.Location = New System.Drawing.Point(207, -1)
        Me.Label2A.Name = "Label2A"
        Me.Label2A.Size = New System.Drawing.Size(0, 13)
        Me.Label2A.TabIndex = 2
        '
        'Label2B
        '
        Me.Label2B.AutoSize = True
        Me.Label2B.BackColor = System.Drawing.Color.Transparent
        Me.Label2B.ForeColor = System.Drawing.Color.DimGray
        Me.Label2B.Location = New System.Drawing.Point(208, 0)
        Me.Label2B.Name = "Label2B"
        Me.Label2B.Size = New System.Drawing.Size(0, 13)
        Me.Label2B.TabIndex = 3
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'ctlLCDPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(138, Byte), Integer), CType(CType(157, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.Controls.Add(Me.Label2A)
        Me.Controls.Add(Me.Label2B)
        Me.Controls.Add(Me.Label1A)
        Me.Controls.Add(Me.Label1B)
        Me.DoubleBuffered = True
        Me.ForeColor = System.Drawing.SystemColors.Control
        Me.Name = "ctlLCDPanel"
        Me.Size = New System.Drawing.Size(300, 18)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1A As System.Windows.Forms.Label
    Friend WithEvents Label1B As System.Windows.Forms.Label
    Friend WithEvents Label2A As System.Windows.Forms.Label
    Friend WithEvents Label2B As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

End Class
