Imports UCClient.Common
''' <summary>The editor of a group (frmEdit): each box writes the value its name gives, "txtName" writes "Name".</summary>
Public Class editGroup
    Private Sub editGroup_DrawValues() Handles Me.DrawValues
        On Error GoTo myErr
        Panel1.Parent = TabPage1
        Panel1.Location = New Point(0, 0)
        TabPage1.Text = QT("Group")
        Exit Sub
myErr:
        DealError(Err.Description & "  @  editGroup.DrawValues")
        Resume Next
    End Sub

    Private Sub txt_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtShortName.TextChanged, txtName.TextChanged
        On Error GoTo myErr
        m_NewValues.Value(Mid(sender.name, 4), True) = sender.text
        Exit Sub
myErr:
        DealError(Err.Description & "  @  editGroup.txt_TextChanged")
        Resume Next
    End Sub
End Class
