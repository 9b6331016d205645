' Turns CSTA responses from a SIP-connected device into device and connection events, and builds
' the outgoing SIP requests that carry CSTA XML. SendCsta puts the command and device short name
' in the Via branch. ProcessResponse reads that device back out to find the line. It also chains
' queries: monitor start, then forwarding, then do-not-disturb, then message-waiting (skipped for
' two brands), then snapshot. SendAck acknowledges a received request. SendQueue raises WaitCseq
' and sends one queued command. Each send bumps the shared Cseq, and a switching-devices response
' fixes the To header used by later sends.
Option Strict Off
Option Explicit On

Imports System.Text
Imports UCClient

Partial Public Class Equipment
	Implements UCClient.Interfaces.IEquipment

    Partial Public Class uaCstaDevice

        Public Sub ProcessResponse(ByVal ep As System.Net.IPEndPoint, ByVal xHeader As UCClient.dbPacket, ByVal xPacket As UCClient.dbPacket)
            On Error GoTo EarlyExit
            If Len(xPacket.name) = 0 Then Exit Sub
            ' Any response except an error code counts as proof the device is alive and refreshes
            ' LastRegistered.
            If UCase(xPacket.name) <> "CSTAERRORCODE" Then LastRegistered = Now

            Dim oL As uaCstaLine
            Dim sMid As String = xHeader.Value("Via")
            ' Gets the device part of a branch built by SendCsta as "Command:Device:Guid". For
            ' "branch=GETDND:201:ab12", the text after "Branch=" (matched without regard to case)
            ' is "GETDND:201:ab12". Dropping up to the first colon leaves "201:ab12", and cutting
            ' at the next colon leaves "201". When there is no branch, each appended sentinel
            ' makes the result an empty string instead of an error.
            sMid = Mid(sMid, InStr(sMid & "Branch=", "Branch=", CompareMethod.Text) + 7)
            sMid = Mid(sMid, InStr(sMid & ":", ":", CompareMethod.Text) + 1)
            sMid = Left(sMid, InStr(sMid & ":", ":") - 1)
            oL = GetLine(sMid)

            ' Runs even when no line matched, and stores the To header that SendCsta copies into
            ' every later request.
            Select Case UCase(xPacket.name)
                Case "GETSWITCHINGFUNCTIONDEVICESRESPONSE"
                    Me.To = xHeader.Value("To")
            End Select

            ' Every case below needs the matched line, so responses for unknown devices end here.
            If oL Is Nothing Then Exit Sub

            Select Case UCase(xPacket.name)
                Case "MONITORSTARTRESPONSE"
                    oL.MonitorId = xPacket.Value("monitorCrossRefID")
                    oL.Active = True
                    gEquipment.PostDeviceEvent("Update", oL.FullDeviceId, New dbPacket("Values", "STATE=ONLINE"))

                    ' A monitor id starts the status-query chain. Without one, the chain is
                    ' skipped and the code asks straight for a snapshot.
                    If Len(oL.MonitorId) > 0 Then
                        SendCsta("GETFORWARD", oL.ShortName, "<GetForwarding><device>" & oL.DeviceId & "</device></GetForwarding>")
                    Else
                        Snapshot(oL.ShortName)
                    End If

                Case "MONITORSTOPRESPONSE"

                Case "GETFORWARDINGRESPONSE"
                    ' A missing forwardStatus defaults to FALSE, so forwarding reports OFF. When
                    ' forwarding is on but no forwardDN is given, "ON" is passed to GetTel
                    ' instead.
                    If UCase(xPacket.Value("forwardingList\forwardListItem\forwardStatus", "FALSE")) = "FALSE" Then
                        gEquipment.PostDeviceEvent("Update", oL.FullDeviceId, New UCClient.dbValues("ForwardState=OFF"))
                    Else
                        gEquipment.PostDeviceEvent("Update", oL.FullDeviceId, New UCClient.dbValues("ForwardState=" & GetTel(xPacket.Value("forwardingList\forwardListItem\forwardDN", "ON"), Nothing)))
                    End If
                    ' Next link in the chain: the do-not-disturb response below goes on to the
                    ' message-waiting query.
                    SendCsta("GETDND", oL.ShortName, "<GetDoNotDisturb><device>" & oL.DeviceId & "</device></GetDoNotDisturb>")

                Case "GETDONOTDISTURBRESPONSE"
                    If UCase(xPacket.Value("doNotDisturbOn", "FALSE")) = "FALSE" Then
                        gEquipment.PostDeviceEvent("Update", oL.FullDeviceId, New UCClient.dbValues("DndState=OFF"))
                    Else
                        gEquipment.PostDeviceEvent("Update", oL.FullDeviceId, New UCClient.dbValues("DndState=ON"))
                    End If

                    ' For the Snom and Yealink brands there is no message-waiting query. The
                    ' snapshot that the message-waiting response would trigger is therefore not
                    ' requested from this chain.
                    If Brand <> BrandSnom And Brand <> BrandYealink Then SendCsta("GETMESSAGE", oL.ShortName, "<GetMessageWaitingIndicator><device>" & oL.DeviceId & "</device></GetMessageWaitingIndicator>")

                Case "GETMESSAGEWAITINGINDICATORRESPONSE"
                    If UCase(xPacket.Value("messageWaitingOn", "FALSE")) = "FALSE" Then
                        gEquipment.PostDeviceEvent("Update", oL.FullDeviceId, New UCClient.dbValues("MessageState=OFF"))
                    Else
                        gEquipment.PostDeviceEvent("Update", oL.FullDeviceId, New UCClient.dbValues("MessageState=" & GetTel(xPacket.Value("forwardDN", "ON"), Nothing)))
                    End If
                    Snapshot(oL.ShortName)

                Case "SNAPSHOTDEVICERESPONSE"
                    ' Unmonitored lines ignore snapshots, which also skips the MonitorWait step at
                    ' the end of this case.
                    If Not oL.Monitored Then Exit Sub
                    Dim sValue As String = Nothing
                    Dim xCalls As UCClient.dbPacket = xPacket.SubPacket("crossRefIDorSnapshotData\snapshotData", True)
                    ' No snapshot data means no calls, so the device is reported on-hook.
                    If xCalls.Count = 0 Then
                        gEquipment.PostDeviceEvent("Update", oL.FullDeviceId, New UCClient.dbValues("State=ONHOOK"))
                    Else
                        ' Snapshots whose Via contains "KEEPALIVE." skip the call-state mapping.
                        If InStr(xHeader.Value("Via"), "KEEPALIVE.") = 0 Then
                            Dim sCallId As String
                            Dim sDeviceId As String
                            Dim xPacket2 As New UCClient.dbPacket

                            sDeviceId = xCalls.Value("snapshotDeviceResponseInfo\connectionIdentifier\deviceID")
                            sCallId = xCalls.Value("snapshotDeviceResponseInfo\connectionIdentifier\callID")

                            ' Maps the CSTA local connection state to this program's call states.
                            ' Any state not listed here, such as CONNECTED itself, becomes
                            ' CONNECTED.
                            Select Case UCase(xCalls.Value("snapshotDeviceResponseInfo\localCallState\CompoundCallState\localConnectionState"))
                                Case "ALERTING", "QUEUED"
                                    sValue = "RINGING"
                                Case "INITIATED"
                                    sValue = "DIALTONE"
                                Case "FAILED"
                                    sValue = "DISCONNECTED"
                                Case "HOLD"
                                    sValue = "HELD"
                                Case "NULL"
                                    sValue = "CLEARED"
                                Case Else
                                    sValue = "CONNECTED"
                            End Select

                            ' Connections are keyed as "FullDeviceId|callID".
                            Dim oC As Connection = gEquipment.GetConnection(oL.FullDeviceId, oL.FullDeviceId & "|" & sCallId)

                            If oC IsNot Nothing AndAlso oC.Value("State") <> sValue Then
                                ' CONNECTED does not replace a current state of Dialing, Network
                                ' or Ringback. The substring test ignores case, and an empty
                                ' current state also blocks it, because InStr finds an empty
                                ' string at position 1.
                                If sValue <> "CONNECTED" OrElse InStr("Dialing,Network,Ringback", oC.Value("State"), CompareMethod.Text) <= 0 Then
                                    gEquipment.PostConnectionEvent(oL.FullDeviceId, oL.FullDeviceId & "|" & sCallId, sValue, xPacket2)
                                End If
                            End If

                            ' A CLEARED call also puts the whole device on-hook.
                            If sValue = "CLEARED" Then gEquipment.PostDeviceEvent("Update", oL.FullDeviceId, New UCClient.dbValues("State=ONHOOK"))
                        End If
                    End If
                    ' While MonitorWait is set, each processed snapshot calls Monitor with
                    ' "#Next".
                    If MonitorWait Then Monitor("#Next")

                Case "SETFORWARDINGRESPONSE"
                    ' The default "x" matches neither test, so a response without activateForward
                    ' leaves ForwardState unchanged.
                    If UCase(xPacket.Value("activateForward", "x")) = "FALSE" Then
                        gEquipment.PostDeviceEvent("Update", oL.FullDeviceId, New UCClient.dbValues("ForwardState=OFF"))
                    ElseIf UCase(xPacket.Value("activateForward", "x")) = "TRUE" Then
                        gEquipment.PostDeviceEvent("Update", oL.FullDeviceId, New UCClient.dbValues("ForwardState=" & GetTel(xPacket.Value("forwardDN", "ON"), Nothing)))
                    End If

                ' Visual Basic cases never fall through. These empty cases do nothing, and only
                ' CLEARCONNECTIONRESPONSE runs the code below.
                Case "MAKECALLRESPONSE"
                Case "ANSWERCALLRESPONSE"
                Case "HOLDCALLRESPONSE"
                Case "RETRIEVECALLRESPONSE"
                Case "CONSULTATIONCALLRESPONSE"
                Case "DEFLECTCALLRESPONSE"
                Case "SINGLESTEPTRANSFERCALLRESPONSE"
                Case "TRANSFERCALLRESPONSE"
                Case "GENERATEDIGITSRESPONSE"
                Case "CLEARCONNECTIONRESPONSE"
                    sMid = xHeader.Value("Via")
                    sMid = Mid(sMid, InStr(sMid & "Branch=", "Branch=", CompareMethod.Text) + 7)
                    ' A branch such as "CANCEL-42:ab12" gives call id "42", and a RetrieveCall for
                    ' that call is sent on the line.
                    If Left(sMid, 7) = "CANCEL-" Then
                        sMid = Mid(sMid, 8)
                        sMid = Left(sMid, InStr(sMid & ":", ":") - 1)
                        SendCsta("UNHOLD", oL.ShortName, "<RetrieveCall><callToBeRetrieved><callID>" & sMid & "</callID><deviceID>" & oL.DeviceId & "</deviceID></callToBeRetrieved></RetrieveCall>")
                    End If

                ' Setting do-not-disturb needs no follow-up, because the state is read back
                ' through the query chain.
                Case "SETDONOTDISTURBRESPONSE"
                Case "CSTAERRORCODE"
                    sMid = xHeader.Value("Via")
                    sMid = Mid(sMid, InStr(sMid & "Branch=", "Branch=", CompareMethod.Text) + 7)
                    ' An error answering a DISCOVER or KEEPALIVE request marks the whole device
                    ' Dead. This is only reached when the branch's device part matched a line.
                    If Left(sMid, 9) = "DISCOVER:" Or Left(sMid, 10) = "KEEPALIVE:" Then
                        Me.Dead = True
                        Exit Sub
                    End If
            End Select
            Exit Sub
EarlyExit:
            DealError(Err.Description & "  @  ProcessResponse: " & xPacket.OuterXml)
            ' Resume Next carries on at the statement after the one that failed, so one bad field
            ' does not stop the rest of the handling.
            Resume Next
        End Sub

        ''' <summary>
        ''' Builds a SIP ACK from a received header. The received Via is reused when present.
        ''' Otherwise a new Via is made with branch "ACK:" plus a GUID, over tcp for a CstaEndpoint
        ''' and udp otherwise.
        ''' </summary>
        Public Sub SendAck(ByVal xHeader As UCClient.dbPacket)
            On Error GoTo EarlyExit

            Dim sCallId As String = xHeader.Value("Call-ID")
            Dim sMessage As New StringBuilder

            sMessage.AppendLine("ACK " & Destination & " SIP/2.0")
            sMessage.AppendLine("Via: " & xHeader.Value("Via", "SIP/2.0/" & IIf(TypeOf EndPoint Is CstaEndpoint, "tcp", "udp") & " " & _
                                Server & ";branch=ACK" & _
                                ":" & GetGuid(True)))
            sMessage.AppendLine("From: " & xHeader.Value("From"))
            ' The To line is only included when the received value has more than two characters.
            If Len(xHeader.Value("To")) > 2 Then
                sMessage.AppendLine("To: " & xHeader.Value("To"))
            End If
            sMessage.AppendLine("Call-ID: " & xHeader.Value("Call-ID"))
            ' Val keeps the leading number, so "12 INVITE" becomes "CSeq: 12 ACK".
            sMessage.AppendLine("CSeq: " & Val(xHeader.Value("Cseq")) & " ACK")
            sMessage.AppendLine("Max-Forwards: 70")
            sMessage.AppendLine("User-Agent: uaCSTAServer 2.6." & 12 & "." & 17148)
            sMessage.AppendLine("Content-Length: 0")
            sMessage.AppendLine("")
            gEquipment.Send(EndPoint, sMessage.ToString)
            Exit Sub
EarlyExit:
            DealError(Err.Description & "  @  SendAck")
            Resume Next
        End Sub

        ''' <summary>
        ''' Picks the SIP method from the command. REGISTER, BYE and NOTIFY keep their names,
        ''' DISCOVER and KEEPALIVE become INVITE, SNOMXML becomes NOTIFY, and everything else is
        ''' sent as INFO.
        ''' </summary>
        Public Function SendCsta(ByVal sCommand As String, ByVal sDevice As String, ByVal sData As String) As Boolean
            On Error GoTo EarlyExit

            Dim sType As String = "INFO"
            Dim sMessage As New StringBuilder

            If sCommand = "REGISTER" Then sType = "REGISTER"
            If sCommand = "DISCOVER" Then sType = "INVITE"
            If sCommand = "SNOMXML" Then sType = "NOTIFY"
            If sCommand = "NOTIFY" Then sType = "NOTIFY"
            If sCommand = "KEEPALIVE" Then sType = "INVITE"
            If sCommand = "BYE" Then sType = "BYE"

            sMessage.AppendLine(sType & " " & Destination & " SIP/2.0")
            ' The branch carries command and device, so ProcessResponse can find the line and the
            ' command when the reply comes back.
            sMessage.AppendLine("Via: SIP/2.0/" & IIf(TypeOf EndPoint Is CstaEndpoint, "tcp", "udp") & " " & Server & ";branch=" & sCommand & ":" & sDevice & ":" & GetGuid(True))
            sMessage.AppendLine("From: <sip:uaCSTAServer@" & Server & ">;tag=" & Tag)
            sMessage.AppendLine("To: " & [To])

            If sCommand = "SNOMXML" Then
                ' SNOMXML notifications each get a new Call-ID, a GUID with its hyphens removed.
                ' All other commands share ThisCallId.
                sMessage.AppendLine("Call-ID: " & Replace(GetGuid(True), "-", ""))
                sMessage.AppendLine("CSeq: " & Cseq & " NOTIFY")
                ' Cseq goes up by one for every request in either branch, so successive requests
                ' never repeat a sequence number.
                Cseq += 1
                sMessage.AppendLine("Event: xml")
                sMessage.AppendLine("Content-Type: application/snomxml")
            Else
                sMessage.AppendLine("Call-ID: " & ThisCallId)
                sMessage.AppendLine("CSeq: " & Cseq & " " & sType)
                Cseq += 1
                sMessage.AppendLine("Contact: <sip:uaCSTAServer@" & Server & ";maddr=" _
                                & Left(Server, InStr(Server & ":", ":") - 1) & ";transport=" _
                                & IIf(TypeOf EndPoint Is CstaEndpoint, "tcp", "udp") & ">")
                sMessage.AppendLine("Content-Type: application/csta+xml")
            End If

            ' Only REGISTER and INVITE requests ask for a 180-second session timer.
            If sType = "REGISTER" Or sType = "INVITE" Then _
            sMessage.AppendLine("Session-Expires: 180;refresher=uac")
            sMessage.AppendLine("Content-Disposition: signal;handling=required")
            sMessage.AppendLine("Max-Forwards: 70")
            sMessage.AppendLine("Supported: timer")
            sMessage.AppendLine("User-Agent: uaCSTAServer")

            ' The XML body is passed separately from the headers, with a trailing CRLF added.
            gEquipment.Send(EndPoint, sMessage.ToString, sData & vbCrLf)

            Return True
EarlyExit:
            DealError(Err.Description & "  @  SendCsta")
            Resume Next
        End Function

        ''' <summary>
        ''' Called with a received header to release the next queued command. Each call sends at
        ''' most one command.
        ''' </summary>
        Public Sub SendQueue(ByVal xHeader As UCClient.dbPacket)
            On Error GoTo EarlyExit

            ' WaitCseq only ever rises. A header CSeq of "7 INFO" raises it to at least 8.
            WaitCseq = Math.Max(WaitCseq, Val(xHeader.Value("CSeq")) + 1)

            Dim Qs As uaSendCmd = Nothing

            ' The lock covers only the dequeue, so the network send below happens without holding
            ' qSendCmds.
            SyncLock qSendCmds
                If qSendCmds.Count > 0 Then Qs = qSendCmds.Dequeue
            End SyncLock

            If Qs IsNot Nothing Then
                SendCsta(Qs.Command, Qs.Device, Qs.Data)
            End If

            Exit Sub
EarlyExit:
            DealError(Err.Description & "  @  SendQueue")
            Resume Next
        End Sub

    End Class
End Class
