''' <summary>
''' A dialog whose OK button closes it with DialogResult.OK and whose Cancel button only closes it.
''' On load it calls ShowHelp with this form and 0. Each handler sends runtime errors to DealError,
''' tagged with its location, and resumes at the next statement.
''' </summary>
Public Class frmGroupEntry

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click

        On Error GoTo ErrorHandler

        GoTo EndSub

ErrorHandler:
        Call DealError(Err.Description & "  @  frmGroupEntry.OK_Click")
        Resume Next

EndSub:

        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Me.Close()

    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click

        On Error GoTo ErrorHandler

        GoTo EndSub

ErrorHandler:
        Call DealError(Err.Description & "  @  frmGroupEntry.Cancel_Click")
        Resume Next

EndSub:

        ' Closing without setting DialogResult lets a caller that used ShowDialog see Cancel.
        Me.Close()

    End Sub

    Private Sub frmGroupEntry_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error GoTo ErrorHandler

        GoTo EndSub

ErrorHandler:
        Call DealError(Err.Description & "  @  frmGroupEntry.Load")
        Resume Next

EndSub:
        ShowHelp(Me, 0)

    End Sub

End Class
