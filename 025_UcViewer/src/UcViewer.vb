Imports UCClient

Module UcViewer
    Public WithEvents scSession As New UCClient.Session

    Public gfrmMain As frmMain
    Public sServer As String = "127.0.0.1"

    Public Delegate Sub MonitorEvent_Delegate(sEvent As String, xPacket As UCClient.dbPacket)

    ''' <summary>
    ''' Forms are matched by Name, not type, so renaming a form stops delivery; every open form
    ''' whose MonitorId matches receives the upper-cased event.
    ''' </summary>
    Private Sub scSession_AsyncMonitor(sMonitorId As String, sEvent As String, xPacket As UCClient.dbPacket) Handles scSession.AsyncMonitor
        On Error GoTo L0

        Dim xForm As Form
        Dim xfrmMonitor As frmSessMonitor
        Dim xfrmTable As frmTable

        For Each xForm In Application.OpenForms
            If xForm.Name = "frmTable" Then
                xfrmTable = xForm
                If xfrmTable.MonitorId = sMonitorId Then
                    xfrmTable.MonitorEvent(UCase(sEvent), xPacket)
                End If
            ElseIf xForm.Name = "frmSessMonitor" Then
                xfrmMonitor = xForm
                If xfrmMonitor.MonitorId = sMonitorId Then
                    xfrmMonitor.MonitorEvent(UCase(sEvent), xPacket)
                End If
            End If
        Next xForm
        Exit Sub
' Resume Next lets the loop continue, so one failing form does not block the others.
L0:
        Common.DealError(Err.Description & "  @  UCViewer.scSession_AsyncMonitor")
        Resume Next
    End Sub

    ''' <summary>
    ''' Responses only reach frmTable, matched by request id against MonitorId, with the upper-cased
    ''' result text as the event name.
    ''' </summary>
    Private Sub scSession_AsyncResponse(sRequestId As String, Result As UCClient.dbResult) Handles scSession.AsyncResponse
        On Error GoTo L0

        Dim xForm As Form
        Dim xfrmTable As frmTable

        For Each xForm In Application.OpenForms
            If xForm.Name = "frmTable" Then
                xfrmTable = xForm
                If xfrmTable.MonitorId = sRequestId Then
                    xfrmTable.MonitorEvent(UCase(Result.ToString), Result.Packet)
                End If
            End If
        Next xForm
        Exit Sub
L0:
        Common.DealError(Err.Description & "  @  UCViewer.scSession_AsyncResponse")
        Resume Next
    End Sub

End Module
