' Translates client device, feature and connection commands into CSTA XML requests, which go out
' through SendCsta under a short request tag and the line's name. It also tears down a device
' session when a BYE arrives and normalises telephone addresses taken from SIP signalling. Each
' command first resolves its target through GetLine and answers "NOENTITY" when no line matches.
' The methods share the Lines collection and the session fields (call id, CSeq counters, To and
' Contact) with the rest of the class. Status changes are reported through gEquipment's Post
' methods. Each handler routes runtime errors to DealError and then resumes at the statement after
' the one that failed.
Imports UCClient
Imports UCClient.Interfaces
Imports System.Xml
Imports System.Text
Imports System.Web
Imports System.Net

Partial Public Class Equipment
    Implements IEquipment

    Partial Public Class uaCstaDevice

        ''' <summary>
        ''' A null header skips the Call-Id check and forces the teardown. A header with an empty
        ''' Call-Id is ignored, and so is one whose Call-Id differs from this session's.
        ''' </summary>
        Public Sub ProcessBye(xHeader As dbPacket)
            On Error GoTo ErrorHandler

            If xHeader IsNot Nothing Then
                If Len(xHeader.Value("Call-Id")) = 0 Then Exit Sub
                If xHeader.Value("Call-Id") <> ThisCallId And xHeader.Value("Call-Id") <> ThisCallId Then Exit Sub
            End If
            ' Only active lines get the offline and cleared events, but every line is marked
            ' inactive, and every monitored line is queued for re-monitoring.
            For Each Line In Lines
                If Line.Active Then
                    gEquipment.PostEquipmentInformation("Bye: " & Line.FullDeviceId)
                    gEquipment.PostDeviceEvent("Update", Line.FullDeviceId, New dbPacket("Values", "STATE=OFFLINE"))
                    gEquipment.PostConnectionEvent(Line.FullDeviceId, "*", "CLEARED", Nothing)
                End If
                If gEquipment.m_Debug > 3 Then DiagnosticsOutputDev(EndPoint, "BYE:" & Line.FullDeviceId & vbTab & "Ep:" & EndPoint.ToString)
                If Line.Monitored Then gEquipment.m_MonitorPending = Replace(gEquipment.m_MonitorPending, "," & Line.FullDeviceId & ",", ",") & Line.FullDeviceId & ","
                Line.Active = False
            Next

            ' Marks the session dead and starts a fresh dialog: a new call id, CSeq counters back
            ' to 1, and empty To and Contact.
            Dead = True
            [To] = ""
            Contact = ""
            ThisCallId = GetGuid(True)
            Cseq = 1
            WaitCseq = 1

            Exit Sub
ErrorHandler:
            DealError(Err.Description & "  @  ProcessBye")
            Resume Next

        End Sub

        ''' <summary>
        ''' The result is a bare number, a line short name or an empty string. Packet, when given,
        ''' receives the "#" trunk prefix under "Trunk".
        ''' </summary>
        Public Function GetTel(sTel As String, Optional ByRef Packet As dbPacket = Nothing) As String
            On Error GoTo ErrorHandler
            ' A literal "+" is protected as %2B so that UrlDecode does not turn it into a space.
            ' For example, "sip:+4930%40x" decodes to "sip:+4930@x".
            sTel = HttpUtility.UrlDecode(Replace(sTel, "+", "%2B"))

            ' The ";ext=" and ";tel=" parameters are matched case-insensitively and win over the
            ' rest of the address. The value runs up to the next ";", so "x;ext=55;y" gives "55".
            ' These branches return at once, skipping trunk and digit handling.
            If InStr(sTel, ";ext=", CompareMethod.Text) > 0 Then
                sTel = Trim(Mid(sTel, InStr(sTel, ";ext=", CompareMethod.Text) + 5))
                Return Left(sTel, InStr(sTel & ";", ";") - 1)
            ElseIf InStr(sTel, ";tel=", CompareMethod.Text) > 0 Then
                sTel = Trim(Mid(sTel, InStr(sTel, ";tel=", CompareMethod.Text) + 5))
                Return Left(sTel, InStr(sTel & ";", ";") - 1)
            ElseIf UCase(Left(sTel, 4)) = "SIP:" Or InStr(sTel, "@") > 0 Then
                ' Only the first "sip:" is removed, case-insensitively, then everything from "@"
                ' on. A user part that equals a line's LineId is replaced by that line's
                ' ShortName.
                sTel = Replace(sTel, "sip:", "", 1, 1, CompareMethod.Text)
                sTel = Left(sTel, InStr(sTel & "@", "@") - 1)

                sTel = sTel

                For Each Line In Lines
                    If sTel = Line.LineId Then sTel = Line.ShortName
                Next

            ElseIf UCase(Left(sTel, 4)) = "TEL:" Then
                sTel = Mid(sTel, 5)
            End If

            ' Strips the configured trunk prefix when the number starts with it.
            If Left(sTel, Len(gEquipment.m_Trunk)) = gEquipment.m_Trunk Then
                sTel = Mid(sTel, Len(gEquipment.m_Trunk) + 1)
            End If

            ' After trunk stripping, a leading "#" means the first m_TrunkLength characters are a
            ' trunk code. That code is split off and the rest is returned without the digit check
            ' below.
            If Left(sTel, 1) = "#" Then
                If Packet IsNot Nothing Then Packet.Value("Trunk") = Left(sTel, gEquipment.m_TrunkLength)
                sTel = Mid(sTel, gEquipment.m_TrunkLength + 1)
                If sTel = "-" Then sTel = ""
                Return sTel
            End If

            If sTel = "-" Then sTel = ""

            ' A value for which DigitsOnly returns nothing, such as a short name with no digits,
            ' comes back empty.
            If Len(gEquipment.DigitsOnly(sTel, False)) = 0 Then sTel = ""

            Return sTel
            Exit Function
ErrorHandler:
            DealError(Err.Description & "  @  GetTel")
            Resume Next
        End Function

        ''' <summary>
        ''' When MonitorWaitCheck reports the device as already waiting, it returns "PENDING"
        ''' without sending anything.
        ''' </summary>
        Public Function Monitor(sDevice As String) As dbResult
            On Error GoTo ErrorHandler
                If MonitorWaitCheck(sDevice) Then Return New dbResult("PENDING")
                Dim Line = GetLine(sDevice)
                If Line Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")
                ' Monitored is set before sending, so it remains set even when SendCsta fails and
                ' the line is reported offline.
                Line.Monitored = True
                If Not SendCsta("MONITOR", Line.ShortName, "<MonitorStart><monitorObject><deviceObject>" & Line.DeviceId & "</deviceObject></monitorObject></MonitorStart>") Then
                    gEquipment.PostDeviceEvent("Update", Line.FullDeviceId, New dbPacket("Values", "STATE=OFFLINE"))
                    Return New dbResult("FAILURE", "NOSESSION")
                End If
                Return New dbResult("SUCCESS")
                Exit Function
ErrorHandler:
            DealError(Err.Description & "  @  Monitor")
            Resume Next
        End Function
        ''' <summary>
        ''' Requests a device snapshot and reports the line offline with "NOSESSION" when the send
        ''' fails.
        ''' </summary>
        Public Function Snapshot(sDevice As String) As dbResult
            On Error GoTo ErrorHandler

                Dim Line = GetLine(sDevice)
                If Line Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")
                If Not SendCsta("SNAPSHOT", Line.FullDeviceId, "<SnapshotDevice><snapshotObject>" & Line.DeviceId & "</snapshotObject></SnapshotDevice>") Then
                    gEquipment.PostDeviceEvent("Update", Line.FullDeviceId, New dbPacket("Values", "STATE=OFFLINE"))
                    Return New dbResult("FAILURE", "NOSESSION")
                End If
                Return New dbResult("SUCCESS")
                Exit Function
ErrorHandler:
            DealError(Err.Description & "  @  Snapshot")
            Resume Next
        End Function
        ''' <summary>
        ''' A MonitorStop is sent only if a monitor cross-reference id is known. The send result is
        ''' not checked.
        ''' </summary>
        Public Function Unmonitor(sDevice) As dbResult
            On Error GoTo ErrorHandler

                Dim Line = GetLine(sDevice)
                If Line Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")
                If Len(Line.MonitorId) > 0 Then
                    Line.Monitored = False

                    Contact = ""

                    SendCsta("UNMONITOR", Line.ShortName, "<MonitorStop><monitorCrossRefID>" & Line.MonitorId & "</monitorCrossRefID></MonitorStop>")
                    Line.Active = False
                    Line.MonitorId = ""
                End If
                ' The offline update is posted whether or not a monitor was active, and SUCCESS is
                ' returned either way.
                gEquipment.PostDeviceEvent("Update", Line.FullDeviceId, New dbPacket("Values", "STATE=OFFLINE"))
                Return New dbResult("SUCCESS")
                Exit Function
ErrorHandler:
            DealError(Err.Description & "  @  Unmonitor")
            Resume Next
        End Function
        ''' <summary>
        ''' The target is the line named by UserId, falling back to Device.
        ''' </summary>
        Public Function FeatureCommand(Packet As dbPacket) As dbResult
            On Error GoTo ErrorHandler
            Dim sState As String
            Dim Line = GetLine(Packet.Value("UserId", Packet.Value("Device")))
            If Line Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")

            sState = Packet.Value("State")

            Dim Command As String = ""

            Select Case UCase(Packet.Value("Feature"))
                Case "DND"
                    sState = Packet.Value("State")
                    ' An empty State or "OFF" disables the feature. For FORWARD, any other State
                    ' is used as the forwarding destination.
                    If Len(sState) = 0 Or UCase(sState) = "OFF" Then
                        Command = "<SetDoNotDisturb><device>" & Line.DeviceId & "</device><doNotDisturbOn>false</doNotDisturbOn></SetDoNotDisturb>"
                    Else
                        Command = "<SetDoNotDisturb><device>" & Line.DeviceId & "</device><doNotDisturbOn>true</doNotDisturbOn></SetDoNotDisturb>"

                    End If
                Case "FORWARD"
                    If Len(sState) = 0 Or UCase(sState) = "OFF" Then
                        Command = "<SetForwarding><device>" & Line.DeviceId & "</device><forwardingType>forwardImmediate</forwardingType><activateForward>false</activateForward><forwardDN>" & Line.DeviceId & "</forwardDN></SetForwarding>"
                    Else
                        Command = "<SetForwarding><device>" & Line.DeviceId & "</device><forwardingType>forwardImmediate</forwardingType><activateForward>true</activateForward><forwardDN>" & EscapeXml(sState) & "</forwardDN></SetForwarding>"
                    End If
                Case Else
                    Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
            End Select

            ' Returns PENDING without looking at the send result.
            SendCsta(UCase(Packet.Value("Feature")), Line.ShortName, Command)
            Return New dbResult("PENDING")

            Exit Function
ErrorHandler:
            DealError(Err.Description & " @ FeatureCommandCsta")
            Resume Next
        End Function

        ''' <summary>
        ''' Connection and Consultation are expected as "prefix|callId", and only the part after the
        ''' first "|" is used. "dev|abc" gives "abc", but a value with no "|" becomes empty.
        ''' </summary>
        Public Function ConnectionCommand(Packet As dbPacket) As dbResult
            On Error GoTo ErrorHandler
            Dim sConnection As String = Packet.Value("Connection", "")
            Dim sConsultation As String = Packet.Value("Consultation", "")
            Dim sDestination As String = gEquipment.DigitsOnly(Packet.Value("Destination"), True)
            Dim Line = GetLine(Packet.Value("UserId", Packet.Value("Device")))
            If Line Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")

            sConnection = Mid(sConnection, InStr(sConnection & "|", "|") + 1)
            sConsultation = Mid(sConsultation, InStr(sConsultation & "|", "|") + 1)

            If Len(sDestination) > 0 Then
                ' A destination of trunk followed by "#" keeps only the "#" part. With trunk "0",
                ' "0#123" becomes "#123".
                If Left(sDestination, Len(gEquipment.m_Trunk) + 1) = gEquipment.m_Trunk & "#" Then
                    sDestination = Mid(sDestination, Len(gEquipment.m_Trunk) + 1)
                End If
            End If


            ' A command not listed here sends nothing and still returns PENDING.
            Select Case UCase(Packet.Value("Command"))
                Case "RESET"
                    gEquipment.PostConnectionEvent(Packet.Value("Device"), "*", "CLEARED", Nothing)
                Case "ANSWER"
                    SendCsta("ANSWER", Line.ShortName, "<AnswerCall><callToBeAnswered><callID>" & EscapeXml(sConnection) & "</callID><deviceID>" & Line.DeviceId & "</deviceID></callToBeAnswered></AnswerCall>")
                Case "CONFERENCECOMPLETE"
                    SendCsta("CONFERENCE", Line.ShortName, "<ConferenceCall><activeCall><callID>" & EscapeXml(sConsultation) & "</callID><deviceID>" & Line.DeviceId & "</deviceID></activeCall><heldCall><callID>" & EscapeXml(sConnection) & "</callID><deviceID>" & Line.DeviceId & "</deviceID></heldCall></ConferenceCall>")
                Case "DEFLECT"
                    SendCsta("DEFLECT", Line.ShortName, "<DeflectCall><callToBeDiverted><callID>" & EscapeXml(sConnection) & "</callID><deviceID>" & Line.DeviceId & "</deviceID></callToBeDiverted><newDestination><device>" & EscapeXml(sDestination) & "</device></newDestination></DeflectCall>")
                Case "HANGUP"
                    SendCsta("HANGUP", Line.ShortName, "<ClearConnection><connectionToBeCleared><callID>" & EscapeXml(sConnection) & "</callID><deviceID>" & Line.DeviceId & "</deviceID></connectionToBeCleared></ClearConnection>")
                Case "HOLD"
                    SendCsta("HOLD", Line.ShortName, "<HoldCall><callToBeHeld><callID>" & EscapeXml(sConnection) & "</callID><deviceID>" & Line.DeviceId & "</deviceID></callToBeHeld></HoldCall>")
                Case "MAKECALL", "FEATURE"
                    SendCsta("MAKECALL", Line.ShortName, "<MakeCall><callingDevice>" & Line.DeviceId & "</callingDevice><calledDirectoryNumber>" & EscapeXml(sDestination) & "</calledDirectoryNumber><autoOriginate>doNotPrompt</autoOriginate></MakeCall>")
                Case "PICKUP"
                    ' Pickup is supported only when m_IsNfon is set. It is then placed as an
                    ' ordinary call to "*3" followed by the destination.
                    If gEquipment.m_IsNfon Then
                        SendCsta("PICKUP", Line.ShortName, "<MakeCall><callingDevice>" & Line.DeviceId & "</callingDevice><calledDirectoryNumber>*3" & EscapeXml(sDestination) & "</calledDirectoryNumber><autoOriginate>doNotPrompt</autoOriginate></MakeCall>")
                    Else
                        Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
                    End If
                Case "TRANSFERCANCEL"
                    ' When the consultation and the held call are the same, the held call is
                    ' retrieved. Otherwise the consultation is cleared, and the request tag
                    ' carries the held call id after "CANCEL-".
                    If sConsultation = sConnection Then
                        SendCsta("UNHOLD", Line.ShortName, "<RetrieveCall><callToBeRetrieved><callID>" & EscapeXml(sConnection) & "</callID><deviceID>" & Line.DeviceId & "</deviceID></callToBeRetrieved></RetrieveCall>")
                    Else
                        SendCsta("CANCEL-" & sConnection, Line.ShortName, "<ClearConnection><connectionToBeCleared><callID>" & EscapeXml(sConsultation) & "</callID><deviceID>" & Line.DeviceId & "</deviceID></connectionToBeCleared></ClearConnection>")
                    End If
                Case "SENDMESSAGE"
                    Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
                Case "UPDATECONTACT"
                    ' Pushes a text screen with the caller's name and number to the phone's
                    ' display.
                    SendCsta("SNOMXML", Line.ShortName, "<?xml version=""1.0"" encoding=""utf-8"" ?><SnomIPPhoneText track=""no""><Title>Call Information</Title><Text>" & EscapeXml(Packet.Value("Name")) & "<br />" & EscapeXml(Packet.Value("Tel")) & "</Text></SnomIPPhoneText>")

                Case "SETUPTRANSFER"
                    SendCsta("SETUPTRANSFER", Line.ShortName, "<ConsultationCall><existingCall><callID>" & EscapeXml(sConnection) & "</callID><deviceID>" & Line.DeviceId & "</deviceID></existingCall><consultedDevice>" & EscapeXml(sDestination) & "</consultedDevice></ConsultationCall>")
                Case "UNHOLD"
                    SendCsta("UNHOLD", Line.ShortName, "<RetrieveCall><callToBeRetrieved><callID>" & EscapeXml(sConnection) & "</callID><deviceID>" & Line.DeviceId & "</deviceID></callToBeRetrieved></RetrieveCall>")
                Case "SENDDTMF"
                    SendCsta("SENDDTMF", Line.ShortName, "<GenerateDigits><connectionToSendDigits><callID>" & EscapeXml(sConnection) & "</callID><deviceID>" & Line.DeviceId & "</deviceID></connectionToSendDigits><charactersToSend>" & EscapeXml(Packet.Value("DTMF")) & "</charactersToSend></GenerateDigits>")
                Case "TRANSFERBLIND"
                    SendCsta("TRANSFERBLIND", Line.ShortName, "<SingleStepTransferCall><activeCall><callID>" & EscapeXml(sConnection) & "</callID><deviceID>" & Line.DeviceId & "</deviceID></activeCall><transferredTo>" & EscapeXml(sDestination) & "</transferredTo></SingleStepTransferCall>")
                Case "TRANSFERCOMPLETE"
                    SendCsta("TRANSFERCOMPLETE", Line.ShortName, "<TransferCall><activeCall><callID>" & EscapeXml(sConsultation) & "</callID><deviceID>" & Line.DeviceId & "</deviceID></activeCall><heldCall><callID>" & EscapeXml(sConnection) & "</callID><deviceID>" & Line.DeviceId & "</deviceID></heldCall></TransferCall>")
            End Select

            Return New dbResult("PENDING")
            Exit Function
ErrorHandler:
            DealError(Err.Description & " @ ConnectionCommand")
            Resume Next
        End Function

        ''' <summary>
        ''' SecurityElement.Escape replaces &lt;, &gt;, &amp;, quotes and apostrophes with XML
        ''' entities, so packet values cannot break the request XML.
        ''' </summary>
        Private Shared Function EscapeXml(sValue As String) As String
            Return System.Security.SecurityElement.Escape(sValue)
        End Function

        ''' <summary>
        ''' Agent commands are not supported, and every call returns COMMANDNOTSUPPORTED.
        ''' </summary>
        Public Function AgentCommand(Packet As dbPacket) As dbResult
            On Error GoTo ErrorHandler

            Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

            Exit Function
ErrorHandler:
            DealError(Err.Description & " @ AgentCommand")
            Resume Next
        End Function
    End Class
End Class
