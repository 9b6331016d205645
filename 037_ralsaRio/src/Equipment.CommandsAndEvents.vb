' Turns client requests into calls on the CteApi telephony library, and turns the library's events
' back into device and connection events. Monitor, Unmonitor and AgentCommand call the library
' directly. ConnectionCommand queues a command and acquires a session on the device; DoCmd runs
' the queued entries through CteCommand once ACQUIRERESP or a session-start event supplies the
' session id. Each handler further down reads one family of events, maps the library's numeric
' device ids back to tDevice records through GetDevice, and publishes results with PostDeviceEvent
' or PostConnectionEvent. Monitor requests go one at a time through MonitorWait and MonitorTodo,
' and each MONITORDEVICEBEGINRESP starts the next queued request.
Imports UCClient
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic

Partial Public Class Equipment

    ''' <summary>
    ''' Starts monitoring one device, or queues it while an earlier monitor request still waits for
    ''' its response. The sDevice "#Next" is the call from ResponseHandler that takes the next name
    ''' off the comma-separated MonitorTodo list; when that list is empty it returns Nothing rather
    ''' than a dbResult. Otherwise it returns PENDING when queued, or CteResult's SUCCESS or
    ''' FAILURE/UNDERLYING for the library call.
    ''' </summary>
    Public Function Monitor(ByVal sDevice As String, ByVal sClassType As String, ByVal sUserId As String) _
                                                                                       As dbResult Implements Interfaces.IEquipment.Monitor
        ' Any runtime error jumps to L0, which reports it through DealError and resumes at the
        ' statement after the one that failed; GoTo L1 skips that handler on normal entry. Most
        ' methods in these files start with the same prologue, so errors are logged rather than
        ' thrown to the caller.
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Monitor") : Resume Next
L1:
        If sClassType = "DG" Then Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        ' gAppId is 0 before Connect and after Disconnect, SERVICESTOP or SERVICEDEREGISTERED.
        ' Connect sets it to -1 while registering, which passes this check.
        If gAppId = 0 Then Return New dbResult("FAILURE", "NOSESSION")
        If sDevice = "#Next" Then
            ' Takes the first name off the list: with MonitorTodo = "201,202," sDevice becomes
            ' "201" and MonitorTodo "202,". The appended comma gives InStr a terminator even when
            ' the last name has none.
            sDevice = Left(MonitorTodo, InStr(MonitorTodo & ",", ",") - 1)
            MonitorTodo = Mid(MonitorTodo, InStr(MonitorTodo & ",", ",") + 1)
            ' An empty list ends the waiting state, so the next request goes straight to the
            ' library again.
            If Len(sDevice) = 0 Then MonitorWait = False : Return Nothing
        ElseIf MonitorWait Then
            ' Queued with a trailing comma so that the "#Next" branch can split on it.
            MonitorTodo = MonitorTodo & sDevice & ","
            Return New dbResult("PENDING")
        End If
        ' Adds the device record if the name is new, so MONITORDEVICEBEGINRESP can find it by name
        ' and store the monitor id.
        Dim Device As tDevice = GetDevice(sDevice)

        Dim MonitorId As Integer, Rc As Short
        PostEquipmentInformation("Monitoring: " & sDevice)
        ' Set before the request so that any Monitor call arriving meanwhile is queued. Only a
        ' "#Next" that finds MonitorTodo empty clears it.
        MonitorWait = True
        ' ONLINE means the request was made; it is posted before the request, as the response
        ' (MONITORDEVICEBEGINRESP, which fills in MonitorId, then QUERYDEVICERESP's ONHOOK) may
        ' come on the library's thread before the call returns. A refused request ends OFFLINE.
        PostDeviceEvent("UPDATE", sDevice, New dbValues("State=ONLINE"))
        ' The monitor id kept on the device is taken from MONITORDEVICEBEGINRESP, not from this
        ' call.
        Rc = CteApi.mtMonitorDeviceBegin(sDevice, MonitorId)
        ' A refused request is reported twice: once as equipment information with the library's
        ' failure text, and once as the device going OFFLINE.
        If Rc <> 0 Then PostEquipmentInformation("Error: " & CteApi.cteGetText("Failure", Rc))
        If Rc <> 0 Then
            PostDeviceEvent("UPDATE", sDevice, New dbValues("State=OFFLINE"))
        End If
        ' A return code of 0 gives SUCCESS; any other value gives FAILURE/UNDERLYING.
        Monitor = CteResult(Rc)
    End Function

    ''' <summary>
    ''' Snapshots are refused. Device state reaches the client only through the UPDATE events posted
    ''' by the handlers in this file.
    ''' </summary>
    Public Function Snapshot(ByVal sDevice As String) As dbResult Implements Interfaces.IEquipment.Snapshot
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Snapshot") : Resume Next
L1:
        Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
    End Function

    ''' <summary>
    ''' Ends monitoring and releases any acquired session for the device. Each id is zeroed even
    ''' when its library call fails. When both steps run, the result reflects only the release. For
    ''' a name never monitored, GetDevice adds a fresh record with both ids 0, Rc stays 0, and
    ''' SUCCESS is returned.
    ''' </summary>
    Public Function Unmonitor(ByVal sDevice As String, ByVal sUserId As String) As dbResult Implements Interfaces.IEquipment.Unmonitor
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Unmonitor") : Resume Next
L1:
        If gAppId = 0 Then Return New dbResult("FAILURE", "NOSESSION")

        Dim Device As tDevice = GetDevice(sDevice)
        If Device Is Nothing Then Return New dbResult("FAILURE", "NOROWS")
        Dim DummyId As Integer, Rc As Short
        If Device.MonitorId > 0 Then
            Rc = CteApi.mtMonitorDeviceEnd(Device.MonitorId, DummyId)
            Device.MonitorId = 0
        End If

        ' An AcquireId of -1 marks an acquire still in flight (set by ConnectionCommand), so only
        ' a real session id is released here.
        If Device.AcquireId > 0 Then
            Rc = CteApi.mtRelease(Device.AcquireId, DummyId)
            Device.AcquireId = 0
        End If

        Return CteResult(Rc)
    End Function

    ''' <summary>
    ''' Logs an agent in or out at the device named in the packet. The agent number comes from the
    ''' packet or, failing that, from the agent that AgentIds records against the device. The
    ''' library's numeric agent id is looked up under "Agent" plus that number, giving -1 when
    ''' absent. The outcome arrives later in AgentEventHandler, so the command returns PENDING once
    ''' a library call has been made, whatever its return code.
    ''' </summary>
    Public Function AgentCommand(ByVal Packet As dbPacket) As dbResult Implements Interfaces.IEquipment.AgentCommand
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ AgentCommand") : Resume Next
L1:
        ' Get information
        Dim sDevice As String = Packet.Value("Device")
        Dim iAgentId As Integer, Rc As Short
        Dim TransId As Integer
        Dim sAgent As String = Packet.Value("Agent", AgentIds.Value("Device" & sDevice))
        Dim sAcdGroup As String = Packet.Value("AcdGroup")
        Dim Vars As New dbPacket

        ' Removes the "A" that AgentEventHandler puts before agent numbers, so "A1234" becomes
        ' "1234".
        sAgent = Replace(sAgent, "A", "")
        iAgentId = Val(AgentIds.Value("Agent" & sAgent, "-1"))

        Select Case UCase(Packet.Value("Command"))
            Case "AGENTLOGIN"
                ' Val of an empty or non-numeric agent is 0, which counts as missing.
                If Val(sAgent) = 0 Then Return New dbResult("FAILURE", "MISSINGPARAMETER")
                Dim PIN As String = Packet.Value("PIN")
                Rc = CteApi.mtCCAgentLogin(sAgent, PIN, sDevice, TransId)
            Case "AGENTLOGOUT"
                ' Logout needs an agent recorded by a successful login; otherwise the lookup
                ' produced its -1 fallback.
                If iAgentId = -1 Then Return New dbResult("FAILURE", "MISSINGPARAMETER")
                Rc = CteApi.mtCCAgentLogout(iAgentId, TransId)
            Case Else : Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        End Select
        Return New dbResult("PENDING")

    End Function

    ''' <summary>
    ''' Queues a call-control command for a device and makes sure a session on that device exists to
    ''' run it. The first command for an idle device starts an acquire, and later commands during
    ''' that wait only join the queue. The queue runs when ACQUIRERESP or EVENTSESSIONSTARTED stores
    ''' the session id and calls DoCmd; if a session is already held, DoCmd runs it at once. DoCmd
    ''' then schedules ReleaseAcquire, so a session lasts for one burst of commands.
    ''' </summary>
    Public Function ConnectionCommand(ByVal Packet As dbPacket) As dbResult Implements Interfaces.IEquipment.ConnectionCommand
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ ConnectionCommand") : Resume Next
L1:
        Dim sDevice As String = Packet.Value("Device")
        Dim Device As tDevice = GetDevice(sDevice)

        ' Put command in queue - then send the messages and release
        Dim I As Integer
        ' CmdQueue is both the queue and the lock that orders queueing, acquiring, DoCmd and
        ' ReleaseAcquire.
        SyncLock CmdQueue
            ' Finds the first free slot from index 1, so slot 0 stays unused. If slots 1 to 10 of
            ' the initial array are all full, the loop ends with I = 11 and the array grows to
            ' bounds 0 to 21.
            For I = 1 To UBound(CmdQueue)
                If CmdQueue(I) Is Nothing Then Exit For
            Next I
            If I > UBound(CmdQueue) Then
                ReDim Preserve CmdQueue(I + 10)
            End If
            CmdQueue(I) = New tCmdQueue : CmdQueue(I).Device = Device
            CmdQueue(I).Packet = Packet : CmdQueue(I).Time = Now
            ' Stays -1 until CteCommand stores the library's transaction id, which it does only
            ' for ANSWER, HANGUP and MAKECALL.
            CmdQueue(I).TransId = -1

        If m_Debug > 2 Then DiagnosticsOutput("Acquiring: " & sDevice)
        If Device.AcquireId = 0 Then

            ' -1 marks the acquire as requested, so commands arriving before the response are only
            ' queued. ACQUIRERESP or EVENTSESSIONSTARTED replaces it with the real session id.
            Device.AcquireId = -1
            Dim Rc As Short : Dim tempId As Integer
            Rc = CteApi.mtAcquire(sDevice, CteApi.M_MAX_PRIORITY, tempId)
            If m_Debug > 2 Then DiagnosticsOutput("Acquiring: " & sDevice & "=" & Rc)
        ElseIf Device.AcquireId = -1 Then
            If m_Debug > 2 Then DiagnosticsOutput("Acquiring2: " & sDevice)
        Else
            If m_Debug > 2 Then DiagnosticsOutput("Acquired: " & sDevice)
            ' A session is already held, so the device's queue runs now, still inside the lock.
            DoCmd(Device)
        End If
        ' The session's release (ReleaseAcquire) takes the same lock, so a command never meets a half-released session.
        End SyncLock

        Return New dbResult("PENDING")
    End Function

    ''' <summary>
    ''' Sends one queued command to the library on the device's acquired session; each library call
    ''' completes before the next one starts. Connection and Consultation ids are "device-callid"
    ''' strings, and only the part after the first hyphen is used as the call number. Destination is
    ''' the number to dial, redirect to, pick up from or transfer to, depending on the command.
    ''' Return codes are not passed back to the client.
    ''' </summary>
    Public Sub CteCommand(ByVal Cmd As tCmdQueue)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ CteCommand") : Resume Next
L1:
        ' Actual commands sent (all synchronous)
        Dim Cn1, Cn2 As Short
        Dim Id As Integer : Dim Rc As Integer
        Dim Parent As String = Cmd.Packet.Value("Destination")
        Dim sTmp As String = Cmd.Packet.Value("Connection", "")
        ' For "201-17", InStr finds the hyphen at 4 and Mid returns "17", so Cn1 = 17. A value
        ' without a hyphen gives an empty string and therefore 0.
        Cn1 = Val(Mid(sTmp, InStr(sTmp & "-", "-") + 1))
        sTmp = Cmd.Packet.Value("Consultation", "")
        Cn2 = Val(Mid(sTmp, InStr(sTmp & "-", "-") + 1))

        Select Case UCase(Cmd.Packet.Value("Command"))
            Case "RESET"
                ' RESET makes no library call. The "*" connection id makes PostConnectionEvent
                ' clear every tracked connection whose Device matches.
                PostConnectionEvent(Cmd.Packet.Value("Device"), "*", "CLEARED")
            Case "ANSWER"
                Rc = CteApi.mtAnswerCall(Cmd.Device.AcquireId, Cn1, Id)
                Cmd.TransId = Id
            Case "CONFERENCECOMPLETE"
                Rc = CteApi.mtJoinCalls(Cmd.Device.AcquireId, Cn1, Cn2, Id)
            Case "DEFLECT"
                Rc = CteApi.mtRedirectCall(Cmd.Device.AcquireId, Cn1, Parent, Id)

            Case "FEATURE"
                Select Case UCase(Cmd.Packet.Value("Feature"))
                    Case "DND"
                        ' IsTrue decides the requested DND state; the library is sent 1 to switch
                        ' it on and 0 to switch it off.
                        If IsTrue(Cmd.Packet.Value("State")) Then
                            Rc = CteApi.mtSetDoNotDisturb(Cmd.Device.AcquireId, 1, Id)
                        Else
                            Rc = CteApi.mtSetDoNotDisturb(Cmd.Device.AcquireId, 0, Id)
                        End If
                    Case "FORWARD"
                        sTmp = Cmd.Packet.Value("State")
                        ' An empty or "OFF" state cancels forwarding; any other value is taken as
                        ' the forwarding number.
                        If (Len(sTmp) = 0) OrElse (UCase(sTmp) = "OFF") Then
                            Rc = CteApi.mtDisableCallForward(Cmd.Device.AcquireId, "", Id)
                        Else
                            Rc = CteApi.mtEnableCallForward(Cmd.Device.AcquireId, sTmp, Id)
                        End If
                End Select

            Case "HANGUP"
                Rc = CteApi.mtDisconnectCall(Cmd.Device.AcquireId, Cn1, Id)
                Cmd.TransId = Id

            Case "HOLD"
                Rc = CteApi.mtHoldCall(Cmd.Device.AcquireId, Cn1, CteApi.M_HOLD_NORMAL, Id)
            Case "MAKECALL"
                Rc = CteApi.mtMakeCall(Cmd.Device.AcquireId, Parent, "I", _
                    Id)
                Cmd.TransId = Id
            Case "PICKUP"
                Rc = CteApi.mtPickupCall(Cmd.Device.AcquireId, Parent, Id)
            ' Drops the consultation call (Cn2) and retrieves the held original call (Cn1).
            Case "TRANSFERCANCEL"
                Rc = CteApi.mtDisconnectCall(Cmd.Device.AcquireId, Cn2, Id)
                Rc = CteApi.mtUnholdCall(Cmd.Device.AcquireId, Cn1, Id)
            Case "SENDDTMF"
                Rc = CteApi.mtTransmitDigits(Cmd.Device.AcquireId, Cn1, Cmd.Packet.Value("DTMF"), Id)
            ' Holds the current call and dials the destination as a second call. TRANSFERCOMPLETE
            ' later joins the two, or TRANSFERCANCEL undoes the setup. Only the MakeCall return
            ' code is kept.
            Case "SETUPTRANSFER"
                Rc = CteApi.mtHoldCall(Cmd.Device.AcquireId, Cn1, CteApi.M_HOLD_NORMAL, Id)
                Rc = CteApi.mtMakeCall(Cmd.Device.AcquireId, Parent, "I", Id)
            Case "UNHOLD"
                Rc = CteApi.mtUnholdCall(Cmd.Device.AcquireId, Cn1, Id)

            Case "SENDMESSAGE"
                ' Any nonzero Tone counts as on.
                Dim Tone As Integer = IIf(Val(Cmd.Packet.Value("Tone", "")) <> 0, 1S, 0)
                Dim Text As String = Cmd.Packet.Value("Text", "")
                ' The text is cut to its first 16 characters before sending.
                Rc = CteApi.mtWriteAndStopSession(Cmd.Device.AcquireId, Left(Text, 16), Tone, Id)

            Case "TRANSFERBLIND"
                Rc = CteApi.mtTransferCall(Cmd.Device.AcquireId, Cn1, Parent, Id)

            Case "TRANSFERCOMPLETE"
                ' Finds the consultation among the tracked connections by its full connection id,
                ' such as "201-18".
                sTmp = Cmd.Packet.Value("Consultation", "@")
                For I As Integer = 1 To UBound(Connections)
                    If Connections(I).Id = sTmp Then
                        ' An answered consultation is joined to the held call, and the
                        ' consultation leg is dropped only if the join succeeded. An unanswered
                        ' one that has a dialled number is abandoned instead: the consultation is
                        ' dropped, the original call is retrieved, and that call is
                        ' blind-transferred to the dialled number. With no dialled number nothing
                        ' is sent.
                        If Connections(I).Value("State") = "CONNECTED" Then
                            Rc = CteApi.mtConnectCalls(Cmd.Device.AcquireId, Cn1, Cn2, Id)
                            If Rc = 0 Then Rc = CteApi.mbDisconnectCall(Cmd.Device.AcquireId, Cn2)
                        Else
                            Parent = Connections(I).Value("CalledTel")
                            If Len(Parent) > 0 Then   ' If a trunk call has been dialed
                                Rc = CteApi.mbDisconnectCall(Cmd.Device.AcquireId, Cn2)
                                Rc = CteApi.mbUnholdCall(Cmd.Device.AcquireId, Cn1)
                                Rc = CteApi.mtTransferCall(Cmd.Device.AcquireId, Cn1, Parent, Id)
                            End If
                        End If
                        Exit For
                    End If
                Next I
        End Select
    End Sub

    ''' <summary>
    ''' Keeps AgentIds in step with login and logout results and posts AgentLogin or AgentLogout on
    ''' the set device. A login fills four keys: "Id&lt;n&gt;" and "Id&lt;n&gt;Device" give the
    ''' agent number and set for library id n, "Device&lt;set&gt;" gives the agent at a set, and
    ''' "Agent&lt;number&gt;" gives n back. Logout responses and logged-out events clear the same
    ''' four keys. The remaining agent event types are accepted and ignored.
    ''' </summary>
    Private Function AgentEventHandler(ByRef EventMsg As CteApi.tVbEventMessage) As Short
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ AgentEventHandler") : Resume Next
L1:
        Dim sDevice As String = ""

        ' Event type
        Select Case EventMsg.eventType
            Case CteApi.tEventTypes.CCAGENTLOGINRESP
                ' Response structures are read ResponseOffset bytes into the event data, event
                ' structures EventOffset bytes in; GetEvent applies the offset.
                Dim EventData As CteApi.tCCAgentLoginResp = CType(GetEvent(EventMsg, GetType(CteApi.tCCAgentLoginResp), ResponseOffset), CteApi.tCCAgentLoginResp)
                ' Only a successful login that names an agent is recorded.
                If (EventData.retCode = 0) AndAlso (Len(ZTrim(new String(EventData.Agent))) <> 0) Then
                    Dim Vars As New dbPacket
                    Dim sSetDn As String = ZTrim(new String(EventData.setDn))
                    sDevice = ZTrim(new String(EventData.Agent))
                    AgentIds.Value("Id" & EventData.agentId) = ZTrim(new String(EventData.Agent))
                    AgentIds.Value("Id" & EventData.agentId & "Device") = sSetDn
                    AgentIds.Value("Device" & sSetDn) = sDevice
                    AgentIds.Value("Agent" & sDevice) = EventData.agentId & ""

                    ' Posted as, for example, Agent = "A1234", the form that AgentCommand strips
                    ' again.
                    Vars.Value("Agent") = "A" & sDevice
                    PostDeviceEvent("AgentLogin", sSetDn, Vars)
                End If
            Case CteApi.tEventTypes.CCAGENTLOGOUTRESP
                Dim EventData As CteApi.tCCAgentLogoutResp = CType(GetEvent(EventMsg, GetType(CteApi.tCCAgentLogoutResp), ResponseOffset), CteApi.tCCAgentLogoutResp)
                If (EventData.retCode = 0) AndAlso (EventData.agentId >= 0) Then
                    Dim Vars As New dbPacket, sSetDn As String = ""
                    ' The set and agent number must be read before the keys are blanked, because
                    ' they are needed to find the reverse keys.
                    sSetDn = AgentIds.Value("Id" & EventData.agentId & "Device")
                    sDevice = AgentIds.Value("Id" & EventData.agentId)
                    AgentIds.Value("Id" & EventData.agentId) = ""
                    AgentIds.Value("Id" & EventData.agentId & "Device") = ""
                    AgentIds.Value("Agent" & sDevice) = ""
                    AgentIds.Value("Device" & sSetDn) = ""
                    Vars.Value("Agent") = "A" & sDevice
                    PostDeviceEvent("AgentLogout", sSetDn, Vars)
                End If
            ' This event has no return code, so any non-negative agent id is handled like a
            ' successful logout response.
            Case CteApi.tEventTypes.CCAGENTLOGGEDOUTEVT
                Dim EventData As CteApi.tCCAgentLoggedOutEvt = CType(GetEvent(EventMsg, GetType(CteApi.tCCAgentLoggedOutEvt), EventOffset), CteApi.tCCAgentLoggedOutEvt)
                If (EventData.agentId >= 0) Then
                    Dim Vars As New dbPacket, sSetDn As String = ""
                    sSetDn = AgentIds.Value("Id" & EventData.agentId & "Device")
                    sDevice = AgentIds.Value("Id" & EventData.agentId)
                    AgentIds.Value("Id" & EventData.agentId) = ""
                    AgentIds.Value("Id" & EventData.agentId & "Device") = ""
                    AgentIds.Value("Agent" & sDevice) = ""
                    AgentIds.Value("Device" & sSetDn) = ""
                    Vars.Value("Agent") = "A" & sDevice
                    PostDeviceEvent("AgentLogout", sSetDn, Vars)
                End If


            Case CteApi.tEventTypes.CCAGENTAVAILRESP
            Case CteApi.tEventTypes.CCAGENTNOTREADYRESP
            Case CteApi.tEventTypes.CCAGENTWORKNOTREADYRESP
            Case CteApi.tEventTypes.CCAGENTDEVICEINFOEVT
            Case CteApi.tEventTypes.CCAGENTEVTSEQUENCEEVT
            Case CteApi.tEventTypes.CCAGENTSTATEEVT
        End Select
    End Function

    ''' <summary>
    ''' Converts call-processing events into connection events for the device on which they occur.
    ''' Each Case decodes its structure, finds the device by monitor id with GetDevice(id, 0), and
    ''' picks a connection state and call id. The code after the Select adds caller and called
    ''' details when a full call-info block arrived, builds the connection id
    ''' "&lt;device&gt;-&lt;callid&gt;" and posts it. Some Cases also issue mtQueryCall, so the
    ''' QUERYCALLRESP that follows fills in numbers and names as an UPDATE.
    ''' </summary>
    Private Function CpEventHandler(ByRef EventMsg As CteApi.tVbEventMessage) As Short
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ CpEventHandler") : Resume Next
L1:
        Dim Device As tDevice : Dim Callinfo As CteApi.tQueryCall
        Dim EventPacket As New dbPacket("Packet")
        Dim Rc As Short
        Dim Id As Integer
        ' Set only by QUERYCALLRESP and CONSTCALLINFOEVT, whose structures carry a full call-info
        ' block.
        Dim GotCallInfo As Boolean = False
        Device = Nothing
        Dim sTrunk As String = ""
        Dim sState As String = ""
        Dim sCallId As String = ""

        ' Event type
        Select Case EventMsg.eventType
            Case CteApi.tEventTypes.QUERYCALLRESP
                Dim EventData As CteApi.tQueryCallResp = CType(GetEvent(EventMsg, GetType(CteApi.tQueryCallResp), ResponseOffset), CteApi.tQueryCallResp)
                If (EventData.callId = -1 Or 0 = EventData.callId) Then
                    Exit Function ' Filter out the responses to query call getting the call infomation when the call is ended.
                End If
                ' Passing 0 as the second argument makes GetDevice match on monitor id.
                Device = GetDevice(EventData.deviceId, 0)
                sCallId = EventData.callId
                Callinfo = EventData.queryCall
                GotCallInfo = True

            Case CteApi.tEventTypes.CONSTCALLINFOEVT
                Dim EventData As CteApi.tCpCallInfoEvt = CType(GetEvent(EventMsg, GetType(CteApi.tCpCallInfoEvt), EventOffset), CteApi.tCpCallInfoEvt)
                If EventData.callId = -1 Then Exit Function   ' Filter out events concerning conference call used by manager
                Device = GetDevice(EventData.deviceId, 0)
                sCallId = EventData.callId : Callinfo = EventData.queryCall
                GotCallInfo = True

            Case CteApi.tEventTypes.CONSTCONFERENCEEVT
                Dim EventData As CteApi.tCpConferenceEvt = CType(GetEvent(EventMsg, GetType(CteApi.tCpConferenceEvt), EventOffset), CteApi.tCpConferenceEvt)
                Device = GetDevice(EventData.deviceId, 0)
                sState = "CONFERENCED" : sCallId = EventData.callId
                ' Names the other call, so PostConnectionEvent renames that call's connection to
                ' this call's id rather than creating a new one.
                EventPacket.Value("PreviousConnection") = Device.ShortName & "-" & EventData.callId2

            Case CteApi.tEventTypes.CONSTCONNECTEDEVT
                Dim EventData As CteApi.tCpConnectedEvt = CType(GetEvent(EventMsg, GetType(CteApi.tCpConnectedEvt), EventOffset), CteApi.tCpConnectedEvt)
                Device = GetDevice(EventData.deviceId, 0)
                sState = "CONNECTED" : sCallId = EventData.callId
                ' Cause holds the library's text for the reason code.
                EventPacket.Value("Cause") = CteApi.cteGetText("Reason", EventData.reason)

            Case CteApi.tEventTypes.CONSTDIGITEVT
                Dim EventData As CteApi.tCpDigitEvt = CType(GetEvent(EventMsg, GetType(CteApi.tCpDigitEvt), EventOffset), CteApi.tCpDigitEvt)
                If EventData.digitDirection = 0 Or True Then
                    Device = GetDevice(EventData.deviceId, 0)
                    sState = "DialedDigit" : sCallId = EventData.callId

                    ' Force comes from the ConnectedDigits setting and makes PostConnectionEvent
                    ' collect digits even on a CONNECTED connection.
                    EventPacket.Value("Force") = IIf(m_ConnectedDigits, "1", "")
                    EventPacket.Value("Digit") = EventData.digit(0)
                    EventPacket.Value("Private\Count") = EventData.digitCount
                    EventPacket.Value("Private\Direction") = EventData.digitDirection
                End If

            ' Display and distribute events are dropped without posting.
            Case CteApi.tEventTypes.CONSTDISPLAYEVT
                Return 0
            Case CteApi.tEventTypes.CONSTDISCONNECTEDEVT
                Dim EventData As CteApi.tCpDisconnectEvt = CType(GetEvent(EventMsg, GetType(CteApi.tCpDisconnectEvt), EventOffset), CteApi.tCpDisconnectEvt)
                Device = GetDevice(EventData.deviceId, 0)
                sState = "CLEARED" : sCallId = EventData.callId
                ' Clears on devices other than trunks are posted after m_ClearDelay milliseconds
                ' by RaiseDelayEvent. Trunk devices, whose short names start with "L", clear at
                ' once.
                If Left(Device.ShortName, 1) <> "L" Then EventPacket.Value("Delay") = m_ClearDelay
                EventPacket.Value("Cause") = CteApi.cteGetText("Reason", EventData.reason)
            Case CteApi.tEventTypes.CONSTDISTRIBUTEEVT
                Return 0
            Case CteApi.tEventTypes.CONSTHELDEVT
                Dim EventData As CteApi.tCpHoldEvt = CType(GetEvent(EventMsg, GetType(CteApi.tCpHoldEvt), EventOffset), CteApi.tCpHoldEvt)
                Device = GetDevice(EventData.deviceId, 0)
                sState = "HELD" : sCallId = EventData.callId

            Case CteApi.tEventTypes.CONSTINITIATEDEVT
                Dim EventData As CteApi.tCpInitiatedEvt = CType(GetEvent(EventMsg, GetType(CteApi.tCpInitiatedEvt), EventOffset), CteApi.tCpInitiatedEvt)
                Device = GetDevice(EventData.deviceId, 0)
                sState = "DIALTONE" : sCallId = EventData.callId
                EventPacket.Value("CallerTel") = ZTrim(New [String](EventData.callInfo.callDn))
                ' External is "1" only when bit 0 of callKind is clear.
                EventPacket.Value("External") = IIf(EventData.callInfo.callKind.bitfield And 1, "", "1")
                EventPacket.Value("Private\Callkind") = EventData.callInfo.callKind.bitfield
                EventPacket.Value("Private\OrigDevice") = EventData.callInfo.origDeviceId

            ' These empty Cases, like QUEUED and UNCONFERENCE below, leave Device as Nothing, so
            ' the function returns before posting.
            Case CteApi.tEventTypes.CONSTINTERCEPTEVT
            Case CteApi.tEventTypes.CONSTMONITORSTARTEVT
            Case CteApi.tEventTypes.CONSTMONITORSTOPEVT
            Case CteApi.tEventTypes.CONSTNETWORKREACHEDEVT
                Return 0
            Case CteApi.tEventTypes.CONSTNOTIFYEVT
                Return 0
            Case CteApi.tEventTypes.CONSTOFFEREDEVT
                Dim EventData As CteApi.tCpOfferedEvt = CType(GetEvent(EventMsg, GetType(CteApi.tCpOfferedEvt), EventOffset), CteApi.tCpOfferedEvt)
                Device = GetDevice(EventData.deviceId, 0)
                sState = "RINGING" : sCallId = EventData.callId
                EventPacket.Value("CalledTel") = ZTrim(New [String](EventData.callInfo.callDn))
                EventPacket.Value("Cause") = CteApi.cteGetText("Reason", EventData.reason)
                ' A trunk line number becomes an "L" name, so externalLine 3 gives Trunk "L3".
                ' This matches the "L" prefix used elsewhere to recognise trunk devices.
                If EventData.externalLine > 0 Then _
                        EventPacket.Value("Trunk") = "L" & EventData.externalLine
                EventPacket.Value("Private\InternalLine") = EventData.internalLine
                EventPacket.Value("Private\PreviousDevice") = EventData.prevDeviceId

                EventPacket.Value("Private\Callkind") = EventData.callInfo.callKind.bitfield
                ' DontSend keeps RINGING out of the client stream: PostConnectionEvent still
                ' stores the state and details on the connection, but exits before raising the
                ' event.
                EventPacket.Value("DontSend") = "1"
            Case CteApi.tEventTypes.CONSTORIGINATEDEVT
                Dim EventData As CteApi.tCpOriginatedEvt = CType(GetEvent(EventMsg, GetType(CteApi.tCpOriginatedEvt), EventOffset), CteApi.tCpOriginatedEvt)
                Device = GetDevice(EventData.deviceId, 0)
                sState = "DIALING" : sCallId = EventData.callId
                EventPacket.Value("CallerTel") = ZTrim(New [String](EventData.callInfo.callDn))
                EventPacket.Value("External") = IIf(EventData.callInfo.callKind.bitfield And 1, "", "1")
                EventPacket.Value("Private\OrigDevice") = EventData.callInfo.origDeviceId
                EventPacket.Value("Private\Callkind") = EventData.callInfo.callKind.bitfield
                EventPacket.Value("Cause") = CteApi.cteGetText("Reason", EventData.reason)

                ' Asks for full call details; the answer arrives as QUERYCALLRESP and is posted as
                ' an UPDATE on the same connection.
                Rc = CteApi.mtQueryCall(EventData.deviceId, EventData.callId, Id)
            Case CteApi.tEventTypes.CONSTQUEUEDEVT
            Case CteApi.tEventTypes.CONSTREJECTEVT
                Dim EventData As CteApi.tCpRejectEvt = CType(GetEvent(EventMsg, GetType(CteApi.tCpRejectEvt), EventOffset), CteApi.tCpRejectEvt)
                Device = GetDevice(EventData.deviceId, 0)
                sCallId = EventData.callId
                EventPacket.Value("Cause") = CteApi.cteGetText("Reason", EventData.reason)
                sState = "DISCONNECTED"
                EventPacket.Value("RedirectingDevice") = ZTrim(New [String](EventData.rejectingDn))
                Return 0

            Case CteApi.tEventTypes.CONSTSPLITCONFERENCECALLEVT
                Dim EventData As CteApi.tCpSplitConferenceCallEvt = CType(GetEvent(EventMsg, GetType(CteApi.tCpSplitConferenceCallEvt), EventOffset), CteApi.tCpSplitConferenceCallEvt)
                Device = GetDevice(EventData.deviceId, 0)
                ' The call that remains after a conference is split is reported CONNECTED.
                sState = "CONNECTED" : sCallId = EventData.callId

            Case CteApi.tEventTypes.CONSTTRANSFERREDEVT
                Dim EventData As CteApi.tCpTransferEvt = CType(GetEvent(EventMsg, GetType(CteApi.tCpTransferEvt), EventOffset), CteApi.tCpTransferEvt)
                Device = GetDevice(EventData.deviceId, 0)
                sState = "_Transfer" : sCallId = EventData.callId

                Dim Conn As Connection = GetConnection(Device.ShortName, Device.ShortName & "-" & EventData.callId)
                ' PostConnectionEvent sets _DigitXfer when it collected dialled digits on the
                ' connection. In that case the caller and called details are swapped and posted as
                ' an UPDATE; otherwise the call is reported CONNECTED and queried again.
                If (Conn IsNot Nothing) AndAlso IsTrue(Conn.Value("_DigitXfer")) Then
                    EventPacket.Value("CallerTel") = Conn.Value("CalledTel")
                    EventPacket.Value("CallerName") = Conn.Value("CalledName")
                    EventPacket.Value("CalledTel") = Conn.Value("CallerTel")
                    EventPacket.Value("CalledName") = Conn.Value("CallerName")
                    sState = "UPDATE"
                Else
                    sState = "CONNECTED"
                    Rc = CteApi.mtQueryCall(EventData.deviceId, EventData.callId, Id)
                End If

            Case CteApi.tEventTypes.CONSTTRANSFERIMMEDEVT
                Dim EventData As CteApi.tCpTransferImmedEvt = CType(GetEvent(EventMsg, GetType(CteApi.tCpTransferImmedEvt), EventOffset), CteApi.tCpTransferImmedEvt)
                Device = GetDevice(EventData.deviceId, 0)
                ' A callId2 of 0 means the call left this device, so it is cleared after the usual
                ' delay. A different callId2 renames the old connection to the new call, and an
                ' equal one just updates. The call id follows the same rule: callId 5 with callId2
                ' 9 posts to "<device>-9".
                If EventData.callId2 = 0 Then
                    sState = "CLEARED"
                    EventPacket.Value("Delay") = m_ClearDelay
                ElseIf EventData.callId <> EventData.callId2 Then
                    EventPacket.Value("PreviousConnection") = Device.ShortName & "-" & EventData.callId
                    sState = "UPDATE"
                Else
                    sState = "UPDATE"
                End If
                ' The surviving call is queried, and its QUERYCALLRESP adds details as an UPDATE.
                Rc = CteApi.mtQueryCall(EventData.deviceId, EventData.callId2, Id)
                sCallId = IIf(EventData.callId2 = 0, EventData.callId, EventData.callId2)
            Case CteApi.tEventTypes.CONSTUNCONFERENCEEVT
            Case CteApi.tEventTypes.CONSTUNHOLDEVT
                Dim EventData As CteApi.tCpUnholdEvt = CType(GetEvent(EventMsg, GetType(CteApi.tCpUnholdEvt), EventOffset), CteApi.tCpUnholdEvt)
                Device = GetDevice(EventData.deviceId, 0)
                sState = "CONNECTED"
                ' Cause here is fixed text rather than a reason code.
                EventPacket.Value("Cause") = "Retrieved"
                sCallId = EventData.callId
        End Select

        ' Call information
        If GotCallInfo Then
            ' UPDATE keeps the state already stored on the connection. Bit 1 of callKind chooses
            ' the sides. With bit 1 set, the far end is the caller and the called number is the
            ' DNIS digits, or this end when there are none. With bit 1 clear, this end is the
            ' caller and the far end is called.
            sState = "UPDATE"
            EventPacket.Value("External") = IIf(Callinfo.callKind.bitfield And 1, "", "1")
            EventPacket.Value("Private\Callkind") = Callinfo.callKind.bitfield
            Dim sDnis As String = ZTrim(New [String](Callinfo.dnisDigits))
            EventPacket.Value("Private\Dnis") = sDnis
            If (Callinfo.callKind.bitfield And 2) > 0 Then
                EventPacket.Value("CallerTel") = ZTrim(New [String](Callinfo.farEnd.dn))
                EventPacket.Value("CallerName") = ZTrim(New [String](Callinfo.farEnd.name))
                If Len(sDnis) > 0 Then
                    EventPacket.Value("CalledTel") = sDnis
                Else
                    EventPacket.Value("CalledTel") = ZTrim(New [String](Callinfo.myEnd.dn))
                    EventPacket.Value("CalledName") = ZTrim(New [String](Callinfo.myEnd.name))
                End If
            Else
                EventPacket.Value("CallerTel") = ZTrim(New [String](Callinfo.myEnd.dn))
                EventPacket.Value("CallerName") = ZTrim(New [String](Callinfo.myEnd.name))
                EventPacket.Value("CalledTel") = ZTrim(New [String](Callinfo.farEnd.dn))
                EventPacket.Value("CalledName") = ZTrim(New [String](Callinfo.farEnd.name))
            End If
            EventPacket.Value("LocalState") = CteApi.cteGetText("LocalState", Callinfo.callState.state)
            If Callinfo.lineInfo.externalLine > 0 Then _
                    EventPacket.Value("Trunk") = "L" & Callinfo.lineInfo.externalLine
            ' A called number whose Val is 0, such as "0" or "abc", is blanked. The "1" fallback
            ' leaves a missing entry untouched.
            If Val(EventPacket.Value("CalledTel", "1")) = 0 Then EventPacket.Value("CalledTel") = ""
        End If

        ' Address info
        If Device Is Nothing Then Return 0


        ' Posts under the device's short name; trunk devices also record that name as Trunk.
        sTrunk = Device.ShortName
        If Left(sTrunk, 1) = "L" Then EventPacket.Value("Trunk") = sTrunk
        EventPacket.Value("Call") = sCallId

        Dim sTarget As String
        ' A caller number containing ";" has each one replaced by "#". If the result is longer
        ' than six characters it gets a leading "0", so "1;234567" becomes "01#234567".
        If InStr(EventPacket.Value("CallerTel"), ";") > 0 Then
            sTarget = Replace(EventPacket.Value("CallerTel"), ";", "#")
            If Len(sTarget) > 6 Then sTarget = "0" & sTarget
            EventPacket.Value("CallerTel") = sTarget
        End If

        If m_Debug <> 0 Then _
                DiagnosticsOutput("Conn: " & sTrunk & "," & sTrunk & "-" & sCallId & "," & sState & "," & _
                                   EventPacket.DebugOutput)
        PostConnectionEvent(sTrunk, sTrunk & "-" & sCallId, sState, EventPacket)

        ' Double post any events that always overlap.
        If sState = "DIALING" Then
            sState = "RINGBACK"
            PostConnectionEvent(sTrunk, sTrunk & "-" & sCallId, sState, EventPacket)
        End If

    End Function

    ''' <summary>
    ''' Turns supervisory device events into UPDATE device events carrying DndState, MessageState,
    ''' ForwardState or State. Nothing is posted for DEVICE_DN_CALL_INFO or for devices not found by
    ''' monitor id, because sDn or sDevice stays empty.
    ''' </summary>
    Private Function DeviceEventHandler(ByRef EventMsg As CteApi.tVbEventMessage) As Short
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ DeviceEventHandler") : Resume Next
L1:
        Dim sDevice As String, sDn As String
        Dim Device As tDevice = Nothing
        Dim Vars As New dbValues

        sDn = "" : sDevice = ""
        Select Case EventMsg.eventType
            Case CteApi.DEVICE_DO_NOT_DISTURB
                Dim EventData As CteApi.tDeviceDoNotDisturbEvt = CType(GetEvent(EventMsg, GetType(CteApi.tDeviceDoNotDisturbEvt), EventOffset), CteApi.tDeviceDoNotDisturbEvt)
                Device = GetDevice(EventData.deviceId, 0)
                ' A State of 0 reports DND OFF; any other value reports ON.
                If 0 = EventData.State Then
                    Vars.Value("DndState") = "OFF"
                Else
                    Vars.Value("DndState") = "ON"
                End If
                sDn = "UPDATE"
            Case CteApi.DEVICE_MSG_WAITING
                Dim EventData As CteApi.tDeviceMsgWaitingEvt = CType(GetEvent(EventMsg, GetType(CteApi.tDeviceMsgWaitingEvt), EventOffset), CteApi.tDeviceMsgWaitingEvt)
                Device = GetDevice(EventData.deviceId, 0)
                ' Here a State of 1 maps to OFF and any other value to ON.
                If 1 = EventData.State Then
                    Vars.Value("MessageState") = "OFF"
                Else
                    Vars.Value("MessageState") = "ON"
                End If
                sDn = "UPDATE"

            Case CteApi.DEVICE_ENABLE_CALL_FORWARD, CteApi.DEVICE_DISABLE_CALL_FORWARD
                ' Enable and disable share one structure: disabling posts OFF, and enabling posts
                ' the forwarding number.
                Dim EventData As CteApi.tDeviceEnableCallForwardEvt = CType(GetEvent(EventMsg, GetType(CteApi.tDeviceEnableCallForwardEvt), EventOffset), CteApi.tDeviceEnableCallForwardEvt)
                Device = GetDevice(EventData.deviceId, 0)
                If (EventMsg.eventType = CteApi.DEVICE_DISABLE_CALL_FORWARD) Then
                    Vars.Value("ForwardState") = "OFF"
                Else
                    Vars.Value("ForwardState") = ZTrim(New [String](EventData.dn))
                End If
                sDn = "UPDATE"
            Case CteApi.DEVICE_DISABLED, CteApi.DEVICE_ENABLED
                Dim EventData As CteApi.tDeviceEnabledEvt = CType(GetEvent(EventMsg, GetType(CteApi.tDeviceEnabledEvt), EventOffset), CteApi.tDeviceEnabledEvt)
                Device = GetDevice(EventData.deviceId, 0)
                ' DEVICE_DISABLED is reported as OFFLINE and DEVICE_ENABLED as ONLINE.
                If (EventMsg.eventType = CteApi.DEVICE_DISABLED) Then
                    sDn = "UPDATE" : Vars.Value("State") = "OFFLINE"
                Else
                    sDn = "UPDATE" : Vars.Value("State") = "ONLINE"
                End If
                sDn = "UPDATE"
            Case CteApi.DEVICE_DN_CALL_INFO
                Dim EventData As CteApi.tDeviceDnCallInfoEvt = CType(GetEvent(EventMsg, GetType(CteApi.tDeviceDnCallInfoEvt), EventOffset), CteApi.tDeviceDnCallInfoEvt)
                ' The client will get the snapshot information to determine the state.
        End Select

        ' Address info
        If Device IsNot Nothing Then sDevice = Device.ShortName
        If (Len(sDn) > 0) And (Len(sDevice) > 0) Then
            PostDeviceEvent(sDn, sDevice, Vars)
        End If

    End Function

    ''' <summary>
    ''' Tracks acquired sessions. A started session stores its id on the device named in the event
    ''' and runs that device's queued commands. A stopped session, found by its acquire id, has
    ''' AcquireId reset to 0 so the next ConnectionCommand acquires again. The other session events
    ''' are ignored.
    ''' </summary>
    Private Function SessionEventHandler(ByRef EventMsg As CteApi.tVbEventMessage) As Short
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ SessionEventHandler") : Resume Next
L1:
        Dim Device As tDevice = Nothing

        Select Case EventMsg.eventType
            Case CteApi.tEventTypes.EVENTSESSIONSTARTED
                Dim EventData As CteApi.tSessionStartedEvt = CType(GetEvent(EventMsg, GetType(CteApi.tSessionStartedEvt), EventOffset), CteApi.tSessionStartedEvt)
                Device = GetDevice(new String(EventData.deviceInfo.dn))
                ' GetDevice trims the fixed-length name, so the raw field can be passed.
                ' Under the queue's lock: a pending release (ReleaseAcquire) does not end this new session before its commands run.
                SyncLock CmdQueue
                    Device.AcquireId = EventData.deviceId
                    DoCmd(Device)
                End SyncLock

            Case CteApi.tEventTypes.EVENTSESSIONREFRESHED
            Case CteApi.tEventTypes.EVENTSESSIONBACKUP
            Case CteApi.tEventTypes.EVENTSESSIONRECOVERED
            Case CteApi.tEventTypes.EVENTSESSIONSTOPPED
                Dim EventData As CteApi.tSessionStoppedEvt = CType(GetEvent(EventMsg, GetType(CteApi.tSessionStoppedEvt), EventOffset), CteApi.tSessionStoppedEvt)
                ' With MonId 0, GetDevice matches on AcquireId instead.
                Device = GetDevice(0, EventData.deviceId)
                If Device Is Nothing Then Exit Function
                Device.AcquireId = 0
            Case CteApi.tEventTypes.EVENTSESSIONSUPERVISED
            Case CteApi.tEventTypes.EVENTSESSIONNOTSUPERVISED
            Case CteApi.tEventTypes.EVENTSESSIONREFUSED
        End Select
    End Function

    ''' <summary>
    ''' Handles library responses to monitor, acquire and device-query requests, and service
    ''' deregistration. MONITORDEVICEBEGINRESP records the monitor id, then either marks a trunk
    ''' ONHOOK or queries the device, and starts the next queued Monitor. ACQUIRERESP stores the
    ''' session and runs queued commands. QUERYDEVICERESP posts name, hook state and DND.
    ''' </summary>
    Private Function ResponseHandler(ByRef EventMsg As CteApi.tVbEventMessage) As Short
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ ResponseHandler") : Resume Next
L1:
        Dim Rc As Short
        Dim Id As Integer
        Dim Device As tDevice
        Dim Packet As New dbPacket

        Select Case EventMsg.eventType
            Case CteApi.tEventTypes.MONITORDEVICEBEGINRESP
                Dim EventData As CteApi.tMonitorDeviceBeginResp = CType(GetEvent(EventMsg, GetType(CteApi.tMonitorDeviceBeginResp), ResponseOffset), CteApi.tMonitorDeviceBeginResp)
                ' A deviceId of -1 is a refused monitor and is reported as OFFLINE.
                If EventData.deviceId = -1 Then
                    PostDeviceEvent("UPDATE", ZTrim(New [String](EventData.deviceName)), New dbValues("State=OFFLINE"))
                Else
                    Device = GetDevice(New [String](EventData.deviceName))
                    Device.MonitorId = EventData.deviceId
                    ' Trunk devices ("L" names) are reported ONHOOK directly without a query.
                    ' Other devices get mtQueryDevice, whose QUERYDEVICERESP sets their state.
                    If Left(Device.ShortName, 1) = "L" Then
                        PostDeviceEvent("UPDATE", Device.ShortName, New dbValues("State=ONHOOK"))
                    Else
                        Rc = CteApi.mtQueryDevice(EventData.deviceId, 21, Id)
                    End If
                End If
                ' Every monitor response, refused or not, moves the MonitorTodo queue on.
                If MonitorWait Then Monitor("#Next", "", "")
            Case CteApi.tEventTypes.ACQUIRERESP
                Dim EventData As CteApi.tAcquireResp = CType(GetEvent(EventMsg, GetType(CteApi.tAcquireResp), ResponseOffset), CteApi.tAcquireResp)
                Device = GetDevice(ZTrim(new String(EventData.name)))
                ' Takes the same lock as ConnectionCommand, so commands queued while the acquire
                ' was pending run here.
                SyncLock CmdQueue
                    Device.AcquireId = EventData.deviceId
                    DoCmd(Device)
                End SyncLock

            Case CteApi.tEventTypes.QUERYDEVICERESP
                Dim EventData As CteApi.tQueryDeviceResp = CType(GetEvent(EventMsg, GetType(CteApi.tQueryDeviceResp), ResponseOffset), CteApi.tQueryDeviceResp)
                Dim sName As String = "" : Dim Vars As New dbValues
                Device = GetDevice(EventData.deviceId, 0)
                If Device Is Nothing Then Return 0
                sName = ZTrim(New [String](EventData.deviceInfo.name))
                If Len(sName) > 0 Then Vars.Value("Name") = Proper(sName, False)
                ' activeCallId below 0 means ONHOOK. Above 0 means OFFHOOK, and that call is also
                ' queried for details. Exactly 0 sets no state.
                If EventData.deviceInfo.activeCallId < 0 Then
                    Vars.Value("State") = "ONHOOK"
                ElseIf EventData.deviceInfo.activeCallId > 0 Then
                    Vars.Value("State") = "OFFHOOK"

                    Vars.Value("Connection") = EventData.deviceInfo.activeCallId
                    Rc = CteApi.mtQueryCall(Device.MonitorId, EventData.deviceInfo.activeCallId, Id)
                End If
                ' Bit 1 of bitfieldHigh adds DndState ON; a clear bit posts nothing about DND.
                If EventData.deviceInfo.extra.bitfieldHigh And 2 Then _
                    Vars.Value("DndState") = "ON"

                ' Nothing is posted when no field was found.
                If Vars.Count > 0 Then
                    PostDeviceEvent("UPDATE", Device.ShortName, Vars)
                Else
                    Return 0
                End If

            ' QUERYDEVICEEVT, CONSTNODE and the Cases that return 0 are ignored.
            Case CteApi.tEventTypes.QUERYDEVICEEVT
            Case CteApi.tEventTypes.RELEASEDEVICERESP
                Return 0
            Case CteApi.tEventTypes.CONSTPROTOCOLSTATE
                Return 0
            Case CteApi.tEventTypes.CONSTNODE
            Case CteApi.tEventTypes.CONSTDEVICE
                Return 0

            ' Other messages
            Case CteApi.tEventTypes.SERVICEDEREGISTERED
                ' Already disconnected, so DISCONNECTED is not posted a second time.
                If gAppId = 0 Then Exit Function
                Dim Vars As New dbPacket
                PostEquipmentInformation("Service deregistered")
                PostEquipmentState("DISCONNECTED")
                gAppId = 0
            Case CteApi.tEventTypes.FAILURE : Return 0
        End Select
    End Function

End Class
