''' <summary>Help > About: the program's name, version and copyright.</summary>
Public Class frmAbout

    Private Sub frmAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error GoTo L0
        ' Jumps over the handler at L0; an error in any later line goes to DealError, and Resume
        ' Next carries on with the line after the one that failed.
        GoTo L1
L0:     DealError(Err.Description & "  @  frmAbout.Load")
        Resume Next
L1:
        Text = "About " & My.Application.Info.Title
        lblProduct.Text = My.Application.Info.ProductName
        lblVersion.Text = "Version " & My.Application.Info.Version.ToString
        lblCopyright.Text = My.Application.Info.Copyright
    End Sub

    Private Sub OK_Click(sender As Object, e As EventArgs) Handles OK.Click
        Close()
    End Sub
End Class
