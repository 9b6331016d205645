' Routes each packet from the Asterisk manager connection to the right handler. Replies to
' commands this client sent carry a Response key and are matched by the leading part of their
' ActionId. Unsolicited packets are matched by their Event name. A successful login starts
' discovery commands whose replies set m_UseNotify, m_Version, m_PjSip and m_Prefix and lead to
' the CONNECTED state. Call events go to ProcessCallEvent, often twice with channel, unique ID and
' caller fields swapped between passes so each leg is seen once as the primary channel.
Imports UCClient
Imports UCClient.Interfaces
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Partial Public Class Equipment
    Implements IEquipment

#Region "Events Code"

    ''' <summary>
    ''' Process Asterisk Enevts
    ''' </summary>
    ''' <param name="Packet">dbPacket to process</param>
    ''' <remarks>Called from ToHost</remarks>
    Public Sub ProcessEvent(ByVal Packet As dbPacket)

        ' A runtime error in any step is passed to DealError and execution resumes at the
        ' following statement, so one failing handler call does not abandon the rest of its
        ' branch.
        On Error GoTo Err_

        Dim Action As String
        Dim Dest As String
        Dim Context As String

        ' Packets holding Response are answers to commands sent through SendCommand, whose second
        ' argument becomes the ActionId prefix tested below.
        If Packet.HasValue("Response") Then

            Action = Packet.Value("ActionId")
            ' Appending the separator makes InStr find it at Len+1 when absent, so the whole
            ' ActionId is kept; otherwise it is cut at the first "-" and then at the first ":",
            ' e.g. "Discover1-42" gives "Discover1" and "DirectorySip:7" gives "DirectorySip". An
            ' empty ActionId matches no case.
            Action = Left(Action, InStr(Action & "-", "-") - 1)
            Action = Left(Action, InStr(Action & ":", ":") - 1)

            Select Case UCase(Action)
                Case "LOGIN"

                    Select Case UCase(Packet.Value("Response"))
                        Case "SUCCESS"

                            PostEquipmentInformation("Session logged in")

                            ' A failed directory fetch is only reported; login handling continues.
                            If m_IsIPCortex Then
                                If Not GetDirectoryIpCortex() Then

                                    PostEquipmentInformation("Could not get directory data")

                                End If
                            End If

                            ' The discovery commands are answered asynchronously under the
                            ' ActionIds Discover1 to Discover3, handled further down.
                            SendCommand("Status", "")

                            SendCommand("SipNotifyChan", "Discover1")

                            SendCommand("PlayDtmf", "Discover2")

                            SendCommand("CoreSettings", "Discover3")

                            ' Fonality reaches CONNECTED only after the DirectoryConf reply,
                            ' Grandstream, MyPBX and the TestPJ setting only after the TestPJ
                            ' reply; every other system is marked CONNECTED at once, before any
                            ' discovery reply arrives.
                            If m_IsFonality Then
                                SendCommand("GetConfig", "DirectoryConf", "Filename: sip.conf")
                            ElseIf m_IsGrandstream Or IsTrue(m_Config.Value("TestPJ")) Then
                                SendCommand("PJSIPQualify", "TestPJ")
                            ElseIf m_IsMyPBX Then
                                SendCommand("PJSIPShowEndpoint", "TestPJ")
                            Else
                                PostEquipmentState("CONNECTED")
                            End If

                        ' Any response other than Success ends the session: the message is posted,
                        ' state goes to DISCONNECTED and the session is closed.
                        Case Else
                            PostEquipmentInformation("Login error: " & Packet.Value("Message"))
                            PostEquipmentState("DISCONNECTED")
                            m_Session.Close()
                    End Select

                Case "DISCOVER1"
                    ' SipNotifyChan is sent without a channel, so an error complaining about the
                    ' missing channel shows the command exists; any one of the three wordings
                    ' enables notify.
                    m_UseNotify = InStr(Packet.Value("Message"), "Channel name required", CompareMethod.Text) > 0 _
                        Or (InStr(Packet.Value("Message"), "Channel not specified", CompareMethod.Text) > 0) _
                        Or InStr(Packet.Value("Message"), "requires a channel name", CompareMethod.Text) > 0
                    ' A UseNotify configuration value overrides detection, with the detected value
                    ' as its default.
                    m_UseNotify = IsTrue(m_Config.Value("UseNotify", m_UseNotify))

                Case "DISCOVER2"
                    ' PlayDtmf sent without a channel answers "Channel not specified" on 1.4-style
                    ' systems; a later Discover3 reply carrying AsteriskVersion replaces this
                    ' value.
                    If InStr(Packet.Value("Message"), "Channel not specified", CompareMethod.Text) > 0 Then
                        m_Version = "1.4"
                    End If
                Case "DISCOVER3"
                    m_Version = Packet.Value("AsteriskVersion", m_Version)
                    PostEquipmentInformation("Version: " & m_Version)

                Case "TESTPJ"
                    ' PJSIP support is inferred from the error text of a PJSIP command sent
                    ' without an endpoint; either wording counts, and CONNECTED is posted whether
                    ' or not support is found.
                    m_PjSip = InStr(Packet.Value("Message"), "PJSIPShowEndpoint requires an endpoint name", CompareMethod.Text) > 0
                    m_PjSip = m_PjSip Or (InStr(Packet.Value("Message"), "Endpoint parameter missing.", CompareMethod.Text) > 0)
                    If m_PjSip Then
                        PostEquipmentInformation("PJSIP supported")
                        m_Prefix = "PJSIP/"
                    Else
                        PostEquipmentInformation("PJSIP not supported")
                    End If
                    PostEquipmentState("CONNECTED")

                Case "DIRECTORYCONF"
                    ProcessDirectoryConf("CONF", Packet)
                    PostEquipmentState("CONNECTED")

                Case "DIRECTORYSIP"
                    ' On LCC systems without auto-create, directory replies are dropped before
                    ' reaching the directory handlers.
                    If m_IsLCC And Not m_AutoCreate Then Exit Sub
                    ProcessDirectorySip("SIP", Packet)

                ' Nothing is done for this reply; PJSIP endpoints are collected from the
                ' EndpointList events handled below.
                Case "DIRECTORYPJ"

                Case "DIRECTORYPEERS"
                    If m_IsLCC And Not m_AutoCreate Then Exit Sub
                    ProcessDirectorySip("PEERS", Packet)

                Case "DIRECTORYIAX"
                    If m_IsLCC And Not m_AutoCreate Then Exit Sub
                    ProcessDirectorySip("IAX", Packet)

                Case "DIRECTORYPEER"
                    ProcessDirectoryPeer(Packet)

                Case "DIRECTORYSA"
                    If m_IsLCC And Not m_AutoCreate Then Exit Sub
                    ProcessDirectorySA(Packet)

                Case "DIRECTORYVM"
                    If m_IsLCC And Not m_AutoCreate Then Exit Sub
                    ProcessDirectoryVM(Packet)
                Case "DIRECTORYVMG"
                    If m_IsLCC And Not m_AutoCreate Then Exit Sub
                    ProcessDirectoryVMG(Packet)

                Case "STATUSPEER"
                    Exit Sub

                Case "INITIALSTATUS"
                    Packet = Packet
                    Exit Sub

                Case "MAKECALL"
                    ' A MakeCall reply is forwarded only when it is an OriginateResponse with
                    ' Success, passed under that event name.
                    Select Case UCase(Packet.Value("Event"))
                        Case "ORIGINATERESPONSE"
                            If UCase(Packet.Value("Response")) = "SUCCESS" Then ProcessCallEvent(UCase(Packet.Value("Event")), Packet)
                    End Select
            End Select

        Else
            ' Packets without Response are unsolicited events, matched by their upper-cased Event
            ' name.
            Action = UCase(Packet.Value("Event"))
            Select Case Action

                Case "VOICEMAILUSERENTRY", "VOICEMAILUSERENTRYCOMPLETE"
                    ProcessDirectoryVMG(Packet)

                Case "VARSET"
                    ' Only the MixMonitor filename variable is used, forwarded as a
                    ' RECORDINGFILENAME call event.
                    Select Case UCase(Packet.Value("Variable"))
                        Case "MIXMONITOR_FILENAME"
                            ProcessCallEvent("RECORDINGFILENAME", Packet)
                    End Select


                Case "USEREVENT"
                    ' The extension comes from User, falling back to Exten; without either there
                    ' is no device to update.
                    Dim Exten As String = Packet.Value("User", Packet.Value("Exten"))

                    If Len(Exten) = 0 Then Exit Sub

                    Select Case UCase(Packet.Value("UserEvent"))
                        Case "CTIDND"
                            PostDeviceEvent("Update", Exten, New dbValues("DndState=" & IIf(IsTrue(Packet.Value("Value")), "ON", "OFF")))

                        Case "SETDND"
                            ' A SetDND event without DNDStatus is taken as turning DND on.
                            If Len(Packet.Value("DNDStatus")) > 0 Then
                                PostDeviceEvent("Update", Exten, New dbValues("DndState=" & IIf(IsTrue(Packet.Value("DNDStatus")), "ON", "OFF")))
                            Else
                                PostDeviceEvent("Update", Exten, New dbValues("DndState=ON"))
                            End If
                        Case "DELDND"
                            PostDeviceEvent("Update", Exten, New dbValues("DndState=OFF"))
                        Case "DELCF"
                            PostDeviceEvent("Update", Exten, New dbValues("ForwardState=OFF"))
                        Case "SETCF"
                            ' The forward state is CFStatus when given, otherwise the Destination
                            ' field.
                            PostDeviceEvent("Update", Exten, New dbValues("ForwardState=" & Packet.Value("CFStatus", Packet.Value("Destination"))))

                        Case "CTICF"
                            ' When the lookup with "#" as fallback still yields an empty CFStatus,
                            ' it is set to OFF so the next line reports OFF instead of taking
                            ' Value.
                            If Len(Packet.Value("CFStatus", "#")) = 0 Then Packet.Value("CFStatus") = "OFF"
                            PostDeviceEvent("Update", Exten, New dbValues("ForwardState=" & Packet.Value("CFStatus", Packet.Value("Value"))))

                    End Select

                Case "PEERSTATUS"

                    ' Peer registration events are ignored unless m_UsePeerStatus is set.
                    If Not m_UsePeerStatus Then
                        Exit Sub
                    End If

                    Dim State As String
                    Dest = GetDevice(Packet.Value("Peer") & "-", "", False)
                    Select Case UCase(Packet.Value("PeerStatus"))
                        ' A registration sets ONHOOK only for a known device currently OFFLINE, so
                        ' a registration refresh never overwrites a device's busy or ringing
                        ' state.
                        Case "REGISTERED", "REACHABLE"
                            State = "ONHOOK"
                            Dim de As Entity = m_EntDevices("ShortName", Dest)
                            ' fix for strange events with only a peer name
                            If de Is Nothing Then Exit Sub
                            If de.Value("State") <> "OFFLINE" Then Exit Sub
                        ' Unregistered or Unknown always marks the device OFFLINE; other peer
                        ' statuses are ignored.
                        Case "UNREGISTERED", "UNKNOWN"
                            State = "OFFLINE"
                        Case Else : Exit Sub
                    End Select
                    PostDeviceEvent("Update", Dest, New dbValues("State=" & State))

                Case "TRANSFER"
                    ' A transfer is processed twice: first for Channel, then with TargetChannel
                    ' copied into Channel so the transfer target is handled as well.
                    ProcessCallEvent(Action, Packet)
                    'Caso target for nostro BlindTransfer questo deve eseguirsi
                    Packet.Value("Channel") = Packet.Value("TargetChannel")
                    ProcessCallEvent(Action, Packet)


                Case "NEWCHANNEL", "HANGUP", "RENAME", "HOLD", "MUSICONHOLD"
                    ProcessCallEvent(Action, Packet)

                Case "NEWSTATE", "JOIN", "NEWCALLERID", "LEAVE", "USEREVENT"
                    ProcessCallEvent(Action, Packet)

                Case "PARKEDCALL", "UNPARKEDCALL"
                    ProcessCallEvent(Action, Packet)

                Case "PICKUP"
                    ProcessCallEvent(Action, Packet)

                Case "CALLQUEUEMEMBER"
                    ' Queue member calls are keyed on the calling channel.
                    Packet.Value("Channel") = Packet.Value("ChannelCalling")
                    ProcessCallEvent(Action, Packet)

                Case "STATUS"
                    Exit Sub

                Case "DIAL"

                    ' Dial End is ignored; Begin, or no SubEvent, is processed once per leg.
                    Select Case UCase(Packet.Value("SubEvent"))
                        Case "END"
                            Exit Sub
                        Case Else
                            ' First pass is the calling leg with Outbound 1; the three swaps below
                            ' then present the called leg with Outbound 0. Example: Channel
                            ' SIP/100-a, Destination SIP/200-b, CallerIDNum 100, Dialstring 200
                            ' become SIP/200-b, SIP/100-a, 200 and 100.
                            Packet.Value("Outbound") = "1"
                            ProcessCallEvent(Action, Packet)

                            Dest = Packet.Value("Channel")
                            Packet.Value("Channel") = Packet.Value("Destination")
                            Packet.Value("Destination") = Dest

                            Dest = Packet.Value("UniqueId")
                            Packet.Value("UniqueId") = Packet.Value("DestUniqueId")
                            Packet.Value("DestUniqueId") = Dest

                            Dest = Packet.Value("CallerIDNum")
                            Packet.Value("CallerIDNum") = Packet.Value("Dialstring")
                            Packet.Value("Dialstring") = Dest

                            Packet.Value("Outbound") = "0"
                            ProcessCallEvent(Action, Packet)
                    End Select


                Case "DIALBEGIN"
                    ' DialBegin field names are mapped onto the Dial names, DestExten taking
                    ' priority over DialString, so the same two-pass swap applies.
                    Packet.Value("Destination") = Packet.Value("DestChannel")
                    Packet.Value("Dialstring") = Packet.Value("DestExten", Packet.Value("DialString"))
                    Packet.Value("Outbound") = "1"

                    If m_IsZycoo Then Packet.Value("CallerIdNum") = Packet.Value("CallerIdName")

                    ProcessCallEvent(Action, Packet)

                    Dest = Packet.Value("Channel")
                    Packet.Value("Channel") = Packet.Value("Destination")
                    Packet.Value("Destination") = Dest

                    Dest = Packet.Value("UniqueId")
                    Packet.Value("UniqueId") = Packet.Value("DestUniqueId")
                    Packet.Value("DestUniqueId") = Dest

                    Dest = Packet.Value("CallerIDNum")
                    Packet.Value("CallerIDNum") = Packet.Value("Dialstring")
                    Packet.Value("Dialstring") = Dest

                    ' After the swap Destination holds the original Channel; if that was empty the
                    ' second pass keeps Outbound 1.
                    If Len(Packet.Value("Destination")) > 0 Then
                        Packet.Value("Outbound") = "0"
                    End If
                    ProcessCallEvent(Action, Packet)

                Case "LOCALBRIDGE"
                    Exit Sub

                Case "AGENTCALLED"
                    ' Agent calls get the same two passes using Channel1 and Channel2, caller side
                    ' first with Outbound 1.
                    Packet.Value("Channel1") = Packet.Value("ChannelCalling")
                    Packet.Value("Channel2") = Packet.Value("DestinationChannel")
                    Packet.Value("Outbound") = "1"
                    ProcessCallEvent(Action, Packet)

                    Packet.Value("Channel2") = Packet.Value("ChannelCalling")
                    Packet.Value("Channel1") = Packet.Value("DestinationChannel")
                    Packet.Value("Outbound") = "0"
                    ProcessCallEvent(Action, Packet)

                Case "BRIDGE", "LINK", "UNLINK"
                    ' CallerId1 =  Number A
                    ' CallerId2 =  Number B
                    Packet.Value("Outbound") = "1"
                    ' Caller IDs are normalised through GetTel before both passes, so the swapped
                    ' values are already normalised.
                    Packet.Value("CallerId1") = GetTel(Packet.Value("CallerId1"), True)
                    Packet.Value("CallerId2") = GetTel(Packet.Value("CallerId2"), True)
                    ProcessCallEvent(Action, Packet)

                    Dest = Packet.Value("Channel1")
                    Packet.Value("Channel1") = Packet.Value("Channel2")
                    Packet.Value("Channel2") = Dest

                    Dest = Packet.Value("UniqueId1")
                    Packet.Value("UniqueId1") = Packet.Value("UniqueId2")
                    Packet.Value("UniqueId2") = Dest

                    Dest = Packet.Value("CallerId1")
                    Packet.Value("CallerId1") = Packet.Value("CallerId2")
                    Packet.Value("CallerId2") = Dest

                    Packet.Value("Outbound") = "0"
                    ProcessCallEvent(Action, Packet)


                Case "BRIDGEENTER"
                    ProcessCallEvent(Action, Packet)

                Case "EXTENSIONSTATUS"
                    ' For other systems, the hint minus "SIP/", matched case-insensitively (e.g.
                    ' "SIP/201" gives "201"), names the device whose empty Context is filled; an
                    ' existing context is never replaced.
                    If m_IsClearVox Or m_IsFonality Or m_IsGigaset Or m_IsIPCortex Or m_IsLCC Then Exit Sub
                    Dest = Replace$(Packet.Value("Hint"), "SIP/", "", 1, -1, CompareMethod.Text)
                    Context = Packet.Value("Context")
                    Dim Ent As Entity = m_EntDevices("ShortName", Dest)
                    If Not Ent Is Nothing Then
                        If Len(Ent.Value("Context")) = 0 Then
                            Ent.Value("Context") = Context
                        End If
                    End If

                Case "NEWEXTEN"
                    ' This event and each one below ending in Exit Sub is recognised and dropped
                    ' without effect.
                    Exit Sub

                Case "MESSAGEWAITING"
                    Exit Sub

                Case "QUEUEMEMBERSTATUS"
                    Exit Sub

                Case "AGIEXEC"
                    Exit Sub

                Case "STATUSCOMPLETE"
                    Exit Sub

                Case "QUEUECALLERABANDON"
                    Exit Sub

                Case "PARKEDCALLTIMEOUT"
                    Exit Sub

                Case "ENDPOINTLIST"
                    ' Endpoint rows accumulate through ProcessDirectoryPJ; the Complete event then
                    ' posts m_Dir as the directory, so rows must arrive before it.
                    ProcessDirectoryPJ(Packet)

                Case "ENDPOINTLISTCOMPLETE"
                    PostEquipmentEvent("Directory", m_Dir)

                Case "DEVICESTATECHANGE"
                    Exit Sub

                Case "CDR"
                    Exit Sub

                Case "NEWCONNECTEDLINE"
                    Exit Sub

                Case "SOFTHANGUPREQUEST"
                    Exit Sub

                Case "INVITEFAILED"
                    Exit Sub

                Case "DIALEND"
                    Exit Sub

                Case "SUCCESSFULAUTH"
                    Exit Sub

                Case "REQUESTBADFORMAT"
                    Exit Sub

                Case "BRIDGECREATE"
                    Exit Sub

                Case "BRIDGELEAVE"
                    Exit Sub

                Case "BRIDGEDESTROY"
                    Exit Sub

                Case "REQUESTNOTALLOWED"
                    Exit Sub

                Case "FULLYBOOTED"
                    Exit Sub

                Case "CHALLENGESENT"
                    Exit Sub

                Case "REGISTRY"
                    Exit Sub

                Case "RELOAD"
                    Exit Sub

                Case "HANGUPREQUEST"
                    Exit Sub

                Case "CONTACTSTATUS"
                    Exit Sub

                Case Else
                    ' Unrecognised events fall through with no effect.
                    Action = Action

            End Select
        End If

        ' Keeps normal completion from running into the error handler.
        Exit Sub
Err_:
        DealError(Err.Description & "  @  ProcessEvent")
        ' Resuming after the failed statement means, for example, that an error in the first
        ' ProcessCallEvent of a pair still lets the swap and second pass run.
        Resume Next
    End Sub


#End Region

End Class
