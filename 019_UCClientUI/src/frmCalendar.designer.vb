<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCalendar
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCalendar))
        Me.CtlCalendar1 = New ctlCalendar()
        Me.SuspendLayout()
        '
        'CtlCalendar1
        '
        Me.CtlCalendar1.BackColor = System.Drawing.Color.White
        Me.CtlCalendar1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlCalendar1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.CtlCalendar1.Location = New System.Drawing.Point(0, 0)
        Me.CtlCalendar1.Name = "CtlCalendar1"
        Me.CtlCalendar1.Size = New System.Drawing.Size(331, 302)
        Me.CtlCalendar1.TabIndex = 0
        '
        'frmCalendar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(331, 302)
        Me.Controls.Add(Me.CtlCalendar1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCalendar"
        Me.Text = "Calendar"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CtlCalendar1 As ctlCalendar
End Class
