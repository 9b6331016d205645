''' <summary>
''' Edits a computer record in the inherited edit form: drawing values moves Panel1 onto TabPage1,
''' titled "Computer", and each txtName edit is stored in m_NewValues.
''' </summary>
Public Class editComputer : Inherits frmEdit

    Private Sub editGroup_DrawValues() Handles Me.DrawValues
        On Error GoTo err_
        ' Normal flow jumps past the handler; a later error is reported through DealError, then
        ' Resume Next continues after the failing statement.
        GoTo proc_exit
err_:
        DealError(Err.Description & "  @  editGroup.DrawValues")
        Resume Next
proc_exit:


        Panel1.Parent = TabPage1
        Panel1.Location = New Point(0, 0)

        TabPage1.Text = "Computer"
    End Sub


    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        On Error GoTo err_
        GoTo proc_exit
err_:
        DealError(Err.Description & "  @  editGroup.txt_TextChanged")
        Resume Next
proc_exit:


        ' Dropping the first three characters turns "txtName" into the key "Name".
        Dim strVarName As String = Mid(sender.name, 4)
        m_NewValues.Value(strVarName) = sender.text
    End Sub
End Class
