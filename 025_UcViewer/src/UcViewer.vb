' Holds the one shared UCClient.Session and routes its asynchronous callbacks to the windows that
' asked for them. Monitor and response callbacks scan Application.OpenForms and pass an
' upper-cased event name and the packet to every form of a known kind whose MonitorId equals the
' incoming id. System link events update the main window through BeginInvoke instead. gfrmMain
' must be assigned before these connection events can reach it.
Imports UCClient

Module UcViewer
    Public WithEvents scSession As New UCClient.Session

    Public gfrmMain As frmMain
    Public sServer As String = "127.0.0.1"

    Public Delegate Sub MonitorEvent_Delegate(sEvent As String, xPacket As UCClient.dbPacket)
    Public Delegate Sub Delegate_Monitor(sMonitorId As String, sEvent As String, xPacket As UCClient.dbPacket)

    Private Sub scSession_AsyncMonitor(sMonitorId As String, sEvent As String, xPacket As UCClient.dbPacket) Handles scSession.AsyncMonitor
        On Error GoTo L0

        Dim xForm As Form
        Dim xfrmMonitor As frmSessMonitor
        Dim xfrmTable As frmTable
        Dim xfrmStatistic As frmStatistic

        ' Forms are matched by their Name property, not by type, so a renamed form is skipped.
        ' Every matching form receives the event, which means two windows with the same MonitorId
        ' both get it.
        For Each xForm In Application.OpenForms
            If xForm.Name = "frmTable" Then
                xfrmTable = xForm
                If xfrmTable.MonitorId = sMonitorId Then
                    xfrmTable.MonitorEvent(UCase(sEvent), xPacket)
                End If
            ElseIf xForm.Name = "frmStatistic" Then
                xfrmStatistic = xForm
                If xfrmStatistic.MonitorId = sMonitorId Then
                    ' frmStatistic's MonitorEvent also takes the id as its first argument, unlike
                    ' the other two forms.
                    xfrmStatistic.MonitorEvent(sMonitorId, UCase(sEvent), xPacket)
                End If
            ElseIf xForm.Name = "frmSessMonitor" Then
                xfrmMonitor = xForm
                If xfrmMonitor.MonitorId = sMonitorId Then
                    xfrmMonitor.MonitorEvent(UCase(sEvent), xPacket)
                End If
            End If
        Next xForm
        Exit Sub
L0:
        ' Resume Next continues after the failing statement, so an error while handling one form
        ' does not stop the remaining forms from being visited.
        Common.DealError(Err.Description & "  @  UCViewer.scSession_AsyncMonitor")
        Resume Next
    End Sub

    Private Sub scSession_AsyncResponse(sRequestId As String, Result As UCClient.dbResult) Handles scSession.AsyncResponse
        On Error GoTo L0

        Dim xForm As Form
        Dim xfrmTable As frmTable
        Dim xfrmStatistic As frmStatistic

        ' A reply is matched by request id against MonitorId and delivered like a monitor event,
        ' with the upper-cased Result.ToString as the event name. frmSessMonitor never receives
        ' replies here.
        For Each xForm In Application.OpenForms
            If xForm.Name = "frmTable" Then
                xfrmTable = xForm
                If xfrmTable.MonitorId = sRequestId Then
                    xfrmTable.MonitorEvent(UCase(Result.ToString), Result.Packet)
                End If
            ElseIf xForm.Name = "frmStatistic" Then
                xfrmStatistic = xForm
                If xfrmStatistic.MonitorId = sRequestId Then
                    xfrmStatistic.MonitorEvent(sRequestId, UCase(Result.ToString), Result.Packet)
                End If
            End If
        Next xForm
        Exit Sub
L0:
        Common.DealError(Err.Description & "  @  UCViewer.scSession_AsyncResponse")
        Resume Next
    End Sub

    ''' <summary>The link's own events show in the main window's title.</summary>
    Private Sub scSession_AsyncEvent(sEventCategory As String, sEventName As String, xPacket As UCClient.dbPacket) Handles scSession.AsyncEvent
        On Error GoTo L0

        ' The category is compared without regard to case, but the event names below must match
        ' exactly in upper case.
        If gfrmMain Is Nothing OrElse UCase(sEventCategory) <> "SYSTEM" Then Exit Sub
        Select Case sEventName
            Case "CONNECTED", "READY"
                ' BeginInvoke queues Connected onto the thread that owns gfrmMain's handle and
                ' returns without waiting. True is passed for CONNECTED or READY, and False for
                ' DISCONNECTED or CONNECTIONFAILED.
                gfrmMain.BeginInvoke(New frmMain.Connected_Delegate(AddressOf gfrmMain.Connected), True)
            Case "DISCONNECTED", "CONNECTIONFAILED"
                gfrmMain.BeginInvoke(New frmMain.Connected_Delegate(AddressOf gfrmMain.Connected), False)
        End Select
        Exit Sub
L0:
        Common.DealError(Err.Description & "  @  UCViewer.scSession_AsyncEvent")
        Resume Next
    End Sub

End Module
