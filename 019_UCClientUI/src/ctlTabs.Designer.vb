<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlTabs
    Inherits System.Windows.Forms.TabControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'ctlTabs
        '
        Me.ItemSize = New System.Drawing.Size(30, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
