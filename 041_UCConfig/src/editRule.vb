Imports UCClient.Common
''' <summary>The editor of a rule (frmEdit): each box writes the value its name gives, "txtName" writes "Name".</summary>
Public Class editRule
    Private Sub editRule_DrawValues() Handles Me.DrawValues
        On Error GoTo myErr
        Panel1.Parent = TabPage1
        Panel1.Location = New Point(0, 0)
        TabPage1.Text = QT("Rule")
        Exit Sub
myErr:
        DealError(Err.Description & "  @  editRule.DrawValues")
        Resume Next
    End Sub

    Private Sub txt_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtName.TextChanged, txtType.TextChanged, txtPrefix.TextChanged, txtReplace.TextChanged
        On Error GoTo myErr
        m_NewValues.Value(Mid(sender.name, 4), True) = sender.text
        Exit Sub
myErr:
        DealError(Err.Description & "  @  editRule.txt_TextChanged")
        Resume Next
    End Sub
End Class
