''' <summary>
''' Displays a calendar for one peer: Show binds the embedded calendar control to the global device
''' and that peer before showing the form, and Load opens help.
''' </summary>
Public Class frmCalendar

    Public Shadows Sub Show(ByVal xPeer As UCClient.dbPacket)
        On Error GoTo Failed
        GoTo Finish
Failed:
        DealError(Err.Description & "  @  frmCalendar.Load")
        Resume Next
Finish:
        CtlCalendar1.Initialize(gDevice, xPeer)
        MyBase.Show()
    End Sub

    Private Sub frmCalendar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo Failed
        GoTo Finish
Failed:
        DealError(Err.Description & "  @  frmCalendar.Load")
        Resume Next
Finish:
        ShowHelp(Me, 0)
    End Sub
End Class
