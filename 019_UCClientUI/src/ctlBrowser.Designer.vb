<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlBrowser
    Inherits System.Windows.Forms.WebBrowser

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.ScriptErrorsSuppressed = True
        Me.ResumeLayout(False)

    End Sub

End Class
