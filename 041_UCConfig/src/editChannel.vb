' Moves the matching panel onto the first tab and copies each edited text box or check box value
' into m_NewValues, keyed by the control name.
Imports UCClient.Common
Public Class editChannel
    Private Sub editMatching_DrawValues() Handles Me.DrawValues
        On Error GoTo myErr

        ' Jumping past the handler means any later error reports through DealError and then Resume
        ' Next continues with the following statement.
        GoTo myExit
myErr:
        DealError(Err.Description & "  @  editMatching.DrawValues")
        Resume Next
myExit:
        panel1.Parent = TabPage1
        panel1.Location = New Point(0, 0)
        TabPage1.Text = "Matching"
        m_NewValues.Value("Type") = "Channel trunk matching"
    End Sub

    Private Sub txt_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtNotes.TextChanged, txtTrunks.TextChanged, txtChannels.TextChanged
        On Error GoTo myErr
        Dim S As String
        GoTo myExit
myErr:
        DealError(Err.Description & "  @  editMatching.txt_TextChanged")
        Resume Next
myExit:
        ' Mid from position 4 drops the three-letter prefix, so txtTrunks gives the key "Trunks".
        S = Mid(sender.name, 4)
        m_NewValues.Value(S, True) = sender.text
    End Sub

    Private Sub txt_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkExact.CheckedChanged
        On Error GoTo myErr
        Dim S As String
        GoTo myExit
myErr:
        DealError(Err.Description & "  @  editMatching.txt_TextChanged")
        Resume Next
myExit:
        ' chkExact gives the key "Exact", which stores the Boolean checked state.
        S = Mid(sender.name, 4)
        m_NewValues.Value(S, True) = sender.checked
    End Sub
End Class
