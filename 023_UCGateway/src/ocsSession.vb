' Wraps one SIP signaling session: incoming INFO bodies are logged, passed to
' Sip.ProcessSipMessage, and any non-empty result is returned in a 200 response as CSTA XML, while
' SendInfoMessage pushes CSTA XML out the other way. Every event and send is logged through
' DebugOutput, which appends to a log file named after the remote URI and, when bDebug is set,
' mirrors entries to a per-session debug form on that form's thread. Terminate sets Disconnected
' and clears SignalSess, so later sends return early.
Imports Microsoft.Rtc.Collaboration
Imports Microsoft.Rtc.Collaboration.AudioVideo
Imports Microsoft.Rtc.Signaling
Imports Microsoft.Rtc.Sip
Imports System.Text

Friend Class ocsSession
    Public WithEvents SignalSess As SignalingSession = Nothing
    Public frm As frmDebug2 = Nothing
    ''' <summary>
    ''' Kept with a leading comma; Mid(Devices, 2) strips it for display, so ",A,B" shows as "A,B".
    ''' </summary>
    Public Devices As String = ","
    Public Disconnected As Boolean = False
    Private m_Filename As String
    Public Delegate Sub Delegate_ShowDebugForm()
    Public Delegate Sub Delegate_DebugOutput(ByVal sText As String, ByVal iLevel As Integer, ByVal bLogged As Boolean)

    Public Sub New(ByVal _Signaling As SignalingSession)
        SignalSess = _Signaling
        If bDebug Then
            frm = New frmDebug2
            gfrmDebug.Invoke(New Delegate_ShowDebugForm(AddressOf ShowDebugForm))
        End If

        ' "sip:user@host;transport=tls" becomes "user@host"; appending ";" before InStr keeps the
        ' whole name when there are no parameters.
        m_Filename = Replace(SignalSess.RemoteParticipant.Uri, "sip:", "", 1, -1, CompareMethod.Text)
        m_Filename = Left(m_Filename, InStr(m_Filename & ";", ";") - 1)
        m_Filename = gLogDir & LogFileName(m_Filename) & ".log"
        DebugOutput("Debug: " & gLogDir & "," & gDebug, 1)
    End Sub

    Private Shared Function LogFileName(ByVal sName As String) As String
        For Each c As Char In System.IO.Path.GetInvalidFileNameChars()
            sName = sName.Replace(c, "_"c)
        Next
        Return sName
    End Function

    Public Sub ShowDebugForm()
        On Error GoTo ErrorHandler
        frm.Text = SignalSess.RemoteParticipant.Uri
        frm.Show()
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  ocsSession.ShowDebugForm")
        Resume Next
    End Sub


    Public Sub DebugOutput(ByVal sText As String, ByVal iLevel As Integer,
                           Optional ByVal bLogged As Boolean = False)
        On Error GoTo ErrorHandler
        ' bLogged is True only on the re-entry queued by BeginInvoke below, which stops the same
        ' line being written to the file twice.
        If iLevel <= gDebug And Not bLogged Then
            ' A failed file write is ignored rather than sent to ErrorHandler, so screen output
            ' still happens.
            On Error Resume Next
            My.Computer.FileSystem.WriteAllText(m_Filename, Now & vbTab & sText & vbCrLf, True)
            On Error GoTo ErrorHandler
        End If

        If Not bDebug Then Exit Sub
        If frm Is Nothing Then Exit Sub

        ' Form controls must be touched on their own thread, so calls from SIP event threads are
        ' queued there and return immediately.
        If frm.InvokeRequired Then
            frm.BeginInvoke(New Delegate_DebugOutput(AddressOf DebugOutput), New Object() {sText, iLevel, True})
            Exit Sub
        End If

        frm.Label1.Text = Mid(Devices, 2)
        frm.list.Items.Add(Now & "  " & sText)
        ' The title check makes the disconnect notice and the " (Disconnected)" suffix happen
        ' once, on the first output after Disconnected is set.
        If Disconnected AndAlso InStr(frm.Text, " (Disconnected)") = 0 Then
            SendText("Client disconnected: " & Mid(Devices, 2))
            frm.Text &= " (Disconnected)"
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  ocsSession.DebugOutput")
        Resume Next
    End Sub

    Public Sub Terminate()
        On Error GoTo ErrorHandler
        ' Set before logging so the DebugOutput call below already shows the disconnect on the
        ' form.
        Disconnected = True
        DebugOutput("Terminate", 1)
        SignalSess.Terminate()
        ' Cleared so SendInfoMessage exits early on later calls instead of using an ended session.
        SignalSess = Nothing
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  ocsSession.Terminate")
        Resume Next
    End Sub

    Public Sub SendInfoMessage(ByVal sText As String)
        Dim lErr As Integer = 0
        Dim sErr As String = ""

        ' The jump skips over both handlers; ErrorHandler reports a fault and resumes at the line
        ' after it.
        On Error GoTo ErrorHandler
        GoTo Process

ErrorHandler:
        DealError(Err.Description & "  @  ocsSession.SendInfoMessage")
        Resume Next

        'Show the error message in the debug window
SendError:
        ' Reached only from the send below; recording the description makes Len(sErr) non-zero, so
        ' resuming at the next line terminates the session.
        sErr = Err.Description
        lErr = Err.Number
        DebugOutput(sErr & " (SendInfoMessage: " & lErr & ")", 2)
        Resume Next

Process:
        sText = "<?xml version='1.0' ?>" & sText
        If SignalSess Is Nothing Then Exit Sub

        ' A missing or closed connection ends the session rather than queuing the message.
        If Not SignalSess.Connection Is Nothing AndAlso SignalSess.Connection.IsConnected Then
            DebugOutput("Send: " & sText, 1)
            On Error GoTo SendError
            SignalSess.SendMessage(MessageType.Info, New System.Net.Mime.ContentType("application/csta+xml"), System.Text.Encoding.UTF8.GetBytes(sText))

            'If the resuest cannot be sent
            If Len(sErr) > 0 Then Terminate()
        Else
            'Terminate the session if the connection is not active
            Terminate()
        End If
    End Sub

    Private Sub Signaling_InvitationAccepted(ByVal sender As Object,
                                             ByVal e As InvitationAcceptedEventArgs) _
                                            Handles SignalSess.InvitationAccepted
        DebugOutput("#InvitationAccepted", 1)
    End Sub

    Private Sub Signaling_InvitationCompleted(ByVal sender As Object,
                                              ByVal e As SipRequestReceivedEventArgs) _
                                              Handles SignalSess.InvitationCompleted
        DebugOutput("#InvitationCompleted", 1)
    End Sub

    Private Sub Signaling_MessageReceived(ByVal sender As Object, ByVal e As MessageReceivedEventArgs) Handles SignalSess.MessageReceived
        On Error GoTo ErrorHandler
        GoTo ProcessMessage
ErrorHandler:
        DealError(Err.Description & "  @  Signaling_MessageReceived")
        Resume Next

ProcessMessage:
        Dim sResp As String = ""
        DebugOutput("Rcvd: " & e.RequestData.GetMessageBodyString, 1)
        ' An empty result sends no response from this handler.
        sResp = Sip.ProcessSipMessage(e.RequestData.GetMessageBodyString, Me)
        If Len(sResp) > 0 Then
            DebugOutput("Resp: " & sResp, 1)
            e.SendResponse(200, New System.Net.Mime.ContentType("application/csta+xml"), "<?xml version='1.0' encoding='UTF-8' ?>" & sResp, Nothing)
        End If
    End Sub

    Private Sub Signaling_ProvisionalResponseReceived(ByVal sender As Object, ByVal e As SipResponseReceivedEventArgs) Handles SignalSess.ProvisionalResponseReceived
        DebugOutput("#ProvisionalResponseReceived", 1)
    End Sub

    Private Sub Signaling_Redirecting(ByVal sender As Object, ByVal e As RedirectingEventArgs) Handles SignalSess.Redirecting
        DebugOutput("#Redirecting", 1)
    End Sub

    Private Sub Signaling_ReferReceived(ByVal sender As Object, ByVal e As ReferReceivedEventArgs) Handles SignalSess.ReferReceived
        DebugOutput("#ReferReceived", 1)
    End Sub

    Private Sub Signaling_ReInviteReceived(ByVal sender As Object, ByVal e As SipRequestReceivedEventArgs) Handles SignalSess.ReInviteReceived
        DebugOutput("#ReInviteReceived", 1)
    End Sub

    Private Sub Signaling_RenegotiationToRefreshNeeded(ByVal sender As Object, ByVal e As EventArgs) Handles SignalSess.RenegotiationToRefreshNeeded
        DebugOutput("#RenegotiationToRefreshNeeded", 1)
    End Sub

    Private Sub Signaling_StateChanged(ByVal sender As Object, ByVal e As SignalingStateChangedEventArgs) Handles SignalSess.StateChanged
        DebugOutput("#StateChanged: " & e.State.ToString, 1)
    End Sub

    Private Sub Signaling_TerminatedByRemote(ByVal sender As Object, ByVal e As SipRequestReceivedEventArgs) Handles SignalSess.TerminatedByRemote
        On Error GoTo ErrorHandler
        GoTo Process
ErrorHandler:
        DealError(Err.Description & "  @  Signaling_TerminatedByRemote")
        Resume Next

Process:
        ' Terminate runs first, so its own log line comes before this one, and it also ends the
        ' local session object.
        Terminate()
        DebugOutput("#TerminatedByRemote", 1)
    End Sub

End Class
