''' <summary>
''' Modal dialog that asks a session monitor which session to follow. An empty Session Id waits for the
''' next new session. The parent's SessionId changes only when the dialog closes with OK.
''' </summary>
Public Class SessionConfig

    Private m_Parent As frmSessMonitor

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Function Init(ByVal frmParent As frmSessMonitor) As Boolean
        On Error GoTo L0
        GoTo L1
L0:
        Call DealError(Err.Description & "  @  SessionConfig.Init")
        Resume Next
L1:
        m_Parent = frmParent
        txtSessionId.Text = m_Parent.SessionId

        ShowDialog()

        If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
            ' Empty or "(" waits for the next new session (frmSessMonitor.Init).
            m_Parent.SessionId = IIf(Len(Trim(txtSessionId.Text)) = 0, "(", Trim(txtSessionId.Text))
            Init = True
        Else
            Init = False
        End If
    End Function
End Class
