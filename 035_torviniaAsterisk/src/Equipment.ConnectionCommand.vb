' Turns a call-control request packet into telephony actions. The device, destination and
' connection ids are read from the packet, and the connection and consultation ids become Channel
' objects. The Command value then picks a branch that sends Redirect, Originate, Hangup, Bridge,
' PlayDTMF, SetVar or SIP notify actions through SendCommand. Platform flags such as m_IsGigaset,
' m_IsIPCortex, m_IsMyPBX, m_PjSip and m_UseNotify choose the action and context for each branch,
' which usually acts on the channel that GetOtherChannelId returns for a connection. Most commands
' only queue actions and answer PENDING. FASTCALL instead rotates a shared fast-dial list under
' FastDialSynch, sets a forward through FeatureCommand, queues CancelForward to turn it off later,
' and answers SUCCESS.
Imports System.Threading
Imports UCClient
Imports UCClient.Common
Imports UCClient.Interfaces

Partial Public Class Equipment
    Implements IEquipment

    ''' <summary>
    ''' Answers PENDING when actions were queued, SUCCESS with a result packet for FASTCALL, and
    ''' FAILURE with a reason code otherwise. A command with no working branch, such as
    ''' CONFERENCECOMPLETE or SENDMESSAGE, sends nothing and still answers PENDING.
    ''' </summary>
    Public Function ConnectionCommand(Packet As dbPacket) As dbResult Implements IEquipment.ConnectionCommand
        Dim UseContext As Boolean = False

        ' This is set before the packet is read, so errors in parsing and lookups also land in
        ' ErrorHandler. Commands that use Channel or OtherChannel need Connection or Consultation
        ' in the packet, because both stay Nothing otherwise.
        On Error GoTo ErrorHandler

        Dim Channel As Channel = Nothing
        Dim OtherChannel As Channel = Nothing
        Dim rChannel, rConsult, sDestination, sDevice As String
        Dim Dev As Entity

        sDestination = DigitsOnly(Packet.Value("Destination"), True)
        rChannel = Packet.Value("Connection", "")
        rConsult = Packet.Value("Consultation", "")
        ' Device is embedded in action lines such as Exten: and in the keys for m_EntDevices,
        ' Monitors and m_Xfers, so carriage returns and line feeds are removed first.
        sDevice = Replace(Replace(Packet.Value("Device"), vbCr, ""), vbLf, "")
        Dev = m_EntDevices("ShortName", sDevice)

        If Len(rChannel) > 0 Then
            Channel = GetChannelFromId(rChannel)
        End If

        If Len(rConsult) > 0 Then
            OtherChannel = GetChannelFromId(rConsult)
        End If

        Select Case UCase(Packet.Value("Command"))

            Case "RESET"
                ' Posts CLEARED with the wildcard connection "*" for the device, and sends no
                ' action.
                PostConnectionEvent(Packet.Value("Device"), "*", "CLEARED", Nothing)

            Case "ANSWER"
                ' The flags are tested in this order and only the first true one applies, so a
                ' MyPBX system that also has m_UseNotify set takes the MyPBX branch.
                If m_IsGigaset Then
                    rConsult = GetOtherChannelId(Channel)
                    SetAutoAnswer(rConsult, True)
                    SendCommand("Redirect", "", {"Channel: " & rConsult, "Exten: " & sDevice, "Context: cti-answer", "Priority: 1"})
                ElseIf m_IsIPCortex Then
                    SendCommand("SIPNotifyEvent", "", {"Channel: " & Channel.ChannelId, "Event: talk"})
                ElseIf m_IsMyPBX Then
                    rConsult = GetOtherChannelId(Channel)
                    If m_PjSip Then
                        SendCommand("Redirect", "", {"Channel: " & rConsult, "Exten: *5" & sDevice, "Context: page_an_extension", "Priority: 1"})
                    Else
                        SendCommand("SIPnotifyChan", "", {"Channel: " & Channel.ChannelId, "Event: talk"})
                    End If
                ElseIf m_UseNotify Then
                    SendCommand("SIPnotifyChan", "", {"Channel: " & Channel.ChannelId, "Event: talk"})
                Else
                    ' The device's own Context is tried first, with the second argument as
                    ' fallback: m_Context, or "default" when m_Context is empty. With m_Context ""
                    ' and no device Context this gives "default"; with m_Context "office" it gives
                    ' "office"; a device Context "sales" gives "sales" either way.
                    Dim Context As String = Dev("Context", IIf(Len(m_Context) = 0, "default", m_Context))
                    rConsult = GetOtherChannelId(Channel)
                    ' Only this branch refuses an empty far-end id, answering MISSINGPARAMETER
                    ' instead of sending a Redirect.
                    If Len(rConsult) = 0 Then Return New dbResult("FAILURE", "MISSINGPARAMETER")
                    SetAutoAnswer(rConsult, True)
                    SendCommand("Redirect", "", {"Channel: " & rConsult, "Exten: " & sDevice, "Context: " & Context, "Priority: 1"})
                End If

            Case "CONFERENCECOMPLETE"

            Case "DEFLECT"
                Dim Context As String = Dev("Context", IIf(Len(m_Context) = 0, "default", m_Context))
                rConsult = GetOtherChannelId(Channel)
                If m_IsLCC Then
                    ' The context name is the UserId up to the first hyphen plus "_dial".
                    ' "acme-101" gives "acme_dial", and "acme" gives "acme_dial" too, because the
                    ' appended "-" lets InStr find position 5.
                    Context = Left(Dev("UserId"), InStr(Dev("UserId") & "-", "-") - 1) & "_dial"
                End If
                ' Auto-answer on the deflected call is requested only on Gigaset systems, and only
                ' when the packet's Pickup value is true.
                Dim Pickup As Boolean = IsTrue(Packet.Value("Pickup")) And m_IsGigaset
                SetAutoAnswer(rConsult, Pickup)
                SendCommand("Redirect", "", {"Channel: " & rConsult, "Exten: " & sDestination, "Context: " & Context, "Priority: 1"})

            Case "HANGUP"
                ' The Hangup action is skipped for an empty channel id, but CLEARED is posted for
                ' the connection in both cases.
                If Len(Channel.ChannelId) > 0 Then
                    SendCommand("Hangup", "", {"Channel: " & Channel.ChannelId})
                End If
                PostConnectionEvent(Packet.Value("Device"), Packet.Value("Connection"), "CLEARED", Nothing)

            Case "HOLD"
                ' Holding discards any transfer connection that SETUPTRANSFER stored for this
                ' device under the same "d" key.
                m_Xfers.Value("d" & sDevice) = ""
                If m_IsIPCortex Then
                    SendCommand("SIPNotifyEvent", "", {"Channel: " & Channel.ChannelId, "Event: hold"})
                ElseIf m_UseNotify Then
                    SendCommand("SIPNotifyChan", "", {"Event: hold", "Channel: " & Channel.ChannelId})
                Else
                    Dim Context As String = Dev("Context", IIf(Len(m_Context) = 0, "default", m_Context))
                    rConsult = GetOtherChannelId(Channel)
                    ' A known far-end channel is marked with this device in OppositeHeld. It is
                    ' then redirected to the device's extension with auto-answer off.
                    If Channels.TryGetValue(rConsult, OtherChannel) Then
                        OtherChannel.OppositeHeld = sDevice
                    End If
                    SetAutoAnswer(rConsult, False)
                    SendCommand("Redirect", "", {"Channel: " & rConsult, "Exten: " & sDevice, "Context: " & Context, "Priority: 1"})
                End If

            Case "MAKECALL", "FEATURE", "SETUPTRANSFER"
                Dim CExten As String
                Dim CCallerid As String
                Dim CHeaders1 As String
                Dim CHeaders2 As String
                Dim CHeaders3 As String
                Dim CHeaders4 As String
                Dim CHeaders5 As String
                ' Unlike the other branches, here a non-empty m_Context takes precedence over the
                ' device's own Context.
                CExten = "Context: " & IIf(Len(m_Context) = 0, Dev("Context", "default"), m_Context)
                'CALLERID 
                '------------------------------------------------------------------
                'Version 1.8.17.11
                'ClearVox CallerId: "Extension" <Extension> +  CallerID on ClearVox
                'myPbx callerID: "Extension" <Extension> +  CallerID on myPbx   
                '------------------------------------------------------------------
                'Versions >= 1.9
                '------------------------------------------------------------------
                'ClearVox CallerId: Click-to-call <ExtensionNumber>       
                '------------------------------------------------------------------
                CCallerid = """" & sDevice & """ " & "<" & sDevice & ">"
                'ALERT INFO
                CHeaders1 = "Variable: SIPADDHEADER61=Alert-Info: ring-answer"
                ' Each header travels as a channel variable on the Originate, and CallerId starts
                ' as "101" <101> for device 101. The m_PjSip block below swaps all five headers
                ' for PJSIP_HEADER(add,...) forms carrying the same Alert-Info and Call-Info
                ' values.
                CHeaders2 = "Variable: SIPADDHEADER62=Call-Info: sip:<" & m_Ip & ">\; answer-after=0"
                CHeaders3 = "Variable: SIPADDHEADER63=Alert-Info: Ring Answer"
                CHeaders4 = "Variable: SIPADDHEADER64=Alert-Info: Intercom"
                CHeaders5 = "Variable: SIPADDHEADER65=Alert-Info: ai-answer"
                If m_PjSip Then
                    CHeaders1 = "Variable: PJSIP_HEADER(add,Alert-Info)=ring-answer"
                    CHeaders2 = "Variable: PJSIP_HEADER(add,Call-Info)=sip:<" & m_Ip & ">\; answer-after=0"
                    CHeaders3 = "Variable: PJSIP_HEADER(add,Alert-Info)=Ring Answer"
                    CHeaders4 = "Variable: PJSIP_HEADER(add,Alert-Info)=Intercom"
                    CHeaders5 = "Variable: PJSIP_HEADER(add,Alert-Info)=ai-answer"
                End If


                '=========================================
                '-----------------------------------------
                'IPHONES
                '-----------------------------------------
                Select Case UCase(Left(Dev("Handset"), 6))
                    ' Only the first six letters of Handset are compared, in upper case, so
                    ' "Tiptel 3010" matches. These handsets get no Call-Info header.
                    Case "TIPTEL", "AKUVOX"
                        CHeaders2 = ""
                End Select

                '=========================================
                '-----------------------------------------
                'CONTEXTO EN VERSION 1.9 O SUPERIOR
                '-----------------------------------------
                If m_Version < "11" Then
                    ' m_Version is compared as a string, so "1.8.17" is less than "11" and "13" is
                    ' not. On those versions an empty m_Context drops the Context line entirely.
                    If Len(m_Context) = 0 Then CExten = ""
                End If

                ' The originating channel comes from the device's monitor entry, with any "*" in
                ' the key replaced by "S", so device "*12" reads "MonS12". From here on rChannel
                ' no longer holds the Connection id.
                rChannel = Monitors("Mon" & Replace(sDevice, "*", "S"))
                If Len(rChannel) = 0 Then Return New dbResult("FAILURE", "NOENTITY")

                Select Case UCase(Packet.Value("Command"))
                    Case "SETUPTRANSFER"
                        ' The connection being transferred is remembered per device, under the key
                        ' that HOLD clears.
                        m_Xfers.Value("d" & sDevice) = Packet.Value("Connection")
                End Select

                'PARA CLEARVOX
                If m_IsClearVox And UseContext Then
                    CHeaders1 = ""
                    CHeaders2 = ""
                    CHeaders3 = ""
                    CHeaders4 = ""
                    CHeaders5 = ""
                ElseIf m_IsIPCortex Then
                    ' Only the first matching platform branch changes the defaults, so a MyPBX or
                    ' LCC system with m_PjSip set keeps all headers and shows the destination as
                    ' its Click-to-call caller id. For IPCortex, the fifth header slot carries an
                    ' Account line instead.
                    CExten = "Context: local"
                    CHeaders5 = "Account: >" & sDevice
                ElseIf m_IsGigaset Then
                    CExten = "Context: from-internal-users"
                ElseIf m_PjSip Then
                    CCallerid = "Click-to-call <" & sDestination & ">"
                ElseIf m_IsMyPBX Then
                    CCallerid = "Click-to-call <" & sDevice & ">"
                    CHeaders1 = ""
                    CHeaders2 = ""
                    CHeaders3 = ""
                    CHeaders4 = ""
                    CHeaders5 = ""
                ElseIf m_IsLCC Then
                    ' Uses the same UserId prefix rule as DEFLECT. The fifth, ai-answer header is
                    ' kept while the other four are cleared.
                    CExten = "Context: " & Left(Dev("UserId"), InStr(Dev("UserId") & "-", "-") - 1) & "_dial"
                    CHeaders1 = ""
                    CHeaders2 = ""
                    CHeaders3 = ""
                    CHeaders4 = ""
                    CCallerid = "Click-to-call <" & sDestination & ">"
                ElseIf m_UseNotify Then
                    CCallerid = "Click-to-call <" & sDevice & ">"
                    CHeaders1 = ""
                    CHeaders2 = ""
                    CHeaders3 = ""
                    CHeaders4 = ""
                    CHeaders5 = ""
                ElseIf m_IsFonality Then
                    CCallerid = "Click-to-call <" & sDevice & ">"
                    CExten = "Context: hud-caller"
                ElseIf m_IsFreePbx And UseContext Then
                    'PARA FREEPBX
                    CHeaders1 = ""
                    CHeaders2 = ""
                    CHeaders3 = ""
                    CHeaders4 = ""
                    CHeaders5 = ""
                    rChannel = "Local/" & sDevice & "@cti-answer"
                    CExten = "Context: from-internal"
                End If

                ' Emptied header slots are still passed in the array, and all three commands send
                ' the same "MAKECALL" tag.
                SendCommand("Originate", "MAKECALL", {"Channel: " & rChannel, CExten, "Exten: " & sDestination, "Priority: 1", "CallerId: " & CCallerid, "Async: true", CHeaders1, CHeaders2, CHeaders3, CHeaders4, CHeaders5})


            Case "FASTCALL"
                ' Only destinations that start with the trunk prefix are accepted, so with no
                ' m_Trunk set every FASTCALL is aborted.
                If Len(m_Trunk) = 0 OrElse Left(sDestination, Len(m_Trunk)) <> m_Trunk Then
                    Return New dbResult("FAILURE", "ABORTED")
                End If

                If Len(m_FastDialDevs) = 0 Then
                    Return New dbResult("FAILURE", "NODESTINATION")
                End If

                Dim ResultPacket As New dbPacket
                Dim Pack As dbPacket
                Dim FwdDevice As String

                FwdDevice = ""

                SyncLock FastDialSynch
                    ' Round-robin over the comma list: "201,202,203" yields 201 and becomes
                    ' "202,203,201". A single "201" becomes ",201" and loses the leading comma
                    ' below. The lock stops concurrent calls from taking the same entry.
                    FwdDevice = Left(m_FastDialDevs, InStr(m_FastDialDevs & ",", ",") - 1)
                    m_FastDialDevs = Replace(Mid(m_FastDialDevs, InStr(m_FastDialDevs & ",", ",") + 1) & "," & FwdDevice, ",,", ",")
                    If Left(m_FastDialDevs, 1) = "," Then m_FastDialDevs = Mid(m_FastDialDevs, 2)
                End SyncLock

                Pack = New dbPacket
                Pack.Value("Feature") = "FORWARD"
                Pack.Value("Device") = FwdDevice
                ' The forward target is the raw Destination value, not the digits-only
                ' sDestination.
                Pack.Value("State") = Packet.Value("Destination")

                FeatureCommand(Pack)
                ResultPacket.Value("NewDestination") = ",," & FwdDevice

                ' CancelForward undoes the forward on a thread-pool thread, while this call
                ' returns SUCCESS without waiting.
                ThreadPool.QueueUserWorkItem(AddressOf CancelForward, FwdDevice)

                Return New dbResult("SUCCESS", ResultPacket)


            Case "PICKUP"
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

            Case "TRANSFERCANCEL"
                ' A separate consultation call is hung up first; when both ids are equal, only the
                ' retrieval below runs.
                If rChannel <> rConsult Then
                    SendCommand("Hangup", "", {"Channel: " & OtherChannel.ChannelId})
                End If
                ' Retrieval works as in UNHOLD: a talk notify, or a Redirect of the far end back
                ' to the device's extension with auto-answer on.
                Select Case True
                    Case m_IsIPCortex
                        SendCommand("SIPNotifyEvent", "", {"Event: talk", "Channel: " & Channel.ChannelId})
                    Case m_UseNotify
                        SendCommand("SIPNotifyChan", "", {"Event: talk", "Channel: " & Channel.ChannelId})
                    Case Else
                        Dim Context As String = Dev("Context", IIf(Len(m_Context) = 0, "default", m_Context))
                        rConsult = GetOtherChannelId(Channel)
                        SetAutoAnswer(rConsult, True)
                        SendCommand("Redirect", "", {"Channel: " & rConsult, "Exten: " & sDevice, "Context: " & Context, "Priority: 1"})
                End Select

            Case "SETUPTRANSFER"

            Case "UNHOLD"
                Select Case True
                    Case m_IsIPCortex
                        SendCommand("SIPNotifyEvent", "", {"Event: talk", "Channel: " & Channel.ChannelId})
                    Case m_UseNotify
                        SendCommand("SIPNotifyChan", "", {"Event: talk", "Channel: " & Channel.ChannelId})
                    Case Else
                        Dim Context As String = Dev("Context", IIf(Len(m_Context) = 0, "default", m_Context))
                        rConsult = GetOtherChannelId(Channel)
                        SetAutoAnswer(rConsult, True)
                        SendCommand("Redirect", "", {"Channel: " & rConsult, "Exten: " & sDevice, "Context: " & Context, "Priority: 1"})
                End Select

            Case "SENDMESSAGE"

            Case "SENDDTMF"
                rConsult = GetOtherChannelId(Channel)
                ' The digits are played on the far-end channel after CR and LF are removed from
                ' Dtmf.
                SendCommand("PlayDTMF", "", {"Channel: " & rConsult, "Digit: " & Replace(Replace(Packet.Value("Dtmf"), vbCr, ""), vbLf, "")})

            Case "TRANSFERBLIND"
                rConsult = GetOtherChannelId(Channel)
                ' With no far-end channel nothing is sent, and the command still answers PENDING.
                If Len(rConsult) > 0 Then
                    Dim Context As String = Dev("Context", IIf(Len(m_Context) = 0, "default", m_Context))
                    If m_IsLCC Then
                        Context = Left(Dev("UserId"), InStr(Dev("UserId") & "-", "-") - 1) & "_dial"
                    End If
                    If m_IsGigaset Then
                        ' This is checked after the LCC rule, so on a Gigaset system this context
                        ' wins.
                        Context = "from-internal-users"
                    End If
                    SetAutoAnswer(rConsult, False)
                    SendCommand("Redirect", "", {"Channel: " & rConsult, "Exten: " & sDestination, "Context: " & Context, "Priority: 1"})
                End If

            Case "TRANSFERCOMPLETE"

                Dim sConsult1 As String

                ' The consultation channel id is kept here because rChannel and rConsult are
                ' reused below for the far-end ids.
                sConsult1 = OtherChannel.ChannelId
                ' A connected consultation is completed by joining the far ends of both calls.
                ' Otherwise the consultation is dropped and the original far end is redirected to
                ' the number the consultation was calling.
                If OtherChannel.State = "CONNECTED" Then
                    rChannel = GetOtherChannelId(Channel)
                    rConsult = GetOtherChannelId(OtherChannel)
                    If m_IsIPCortex Then
                        ' BRIDGETO_UFE is set on the first far end before that channel is
                        ' redirected to xfer-attended.
                        SendCommand("SetVar", "", {"Channel: " & rChannel, "Variable: BRIDGETO_UFE", "Value: " & rConsult})
                        SendCommand("Redirect", "", {"Channel: " & rChannel, "Context: xfer-attended", "Exten: s", "Priority: 1"})
                    Else
                        SendCommand("Bridge", "", {"Channel1: " & rChannel, "Channel2: " & rConsult})
                        ' Once the far ends are bridged, the consultation leg itself is hung up.
                        SendCommand("Hangup", "", {"Channel: " & sConsult1})
                    End If
                    Return New dbResult("PENDING")
                Else
                    SendCommand("Hangup", "", {"Channel: " & sConsult1})
                    rConsult = GetOtherChannelId(Channel)
                    If Len(rConsult) > 0 Then
                        Dim Context As String = Dev("Context", IIf(Len(m_Context) = 0, "default", m_Context))
                        If m_IsLCC Then
                            Context = Left(Dev("UserId"), InStr(Dev("UserId") & "-", "-") - 1) & "_dial"
                        End If
                        ' OtherTel of the unanswered consultation becomes the transfer target.
                        sDestination = OtherChannel.OtherTel
                        SetAutoAnswer(rConsult, False)
                        SendCommand("Redirect", "", {"Channel: " & rConsult, "Exten: " & sDestination, "Context: " & Context, "Priority: 1"})
                    End If

                End If

        End Select

        Return New dbResult("PENDING")

ErrorHandler:
        DealError(Err.Description & " @ ConnectionCommand")
        ' A failing statement is logged and the command ends with a FAILURE result.
        Return New dbResult("FAILURE", "ABORTED")
    End Function

    ''' <summary>
    ''' Queued by FASTCALL, this runs on a thread-pool thread and holds it for 40 seconds. It then
    ''' turns forwarding OFF through FeatureCommand for the device passed in state.
    ''' </summary>
    Private Sub CancelForward(state As Object)
        On Error GoTo ErrorHandler

        Thread.Sleep(40000)

        Dim Pack As New dbPacket
        Pack.Value("Feature") = "FORWARD"
        ' Concatenating "" turns the boxed state into a string, and Nothing into an empty string.
        Pack.Value("Device") = state & ""
        Pack.Value("State") = "OFF"

        FeatureCommand(Pack)
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ CancelForward")
        ' Execution resumes after the failing statement, so a failure while building the packet
        ' still leads to FeatureCommand, and a failure inside FeatureCommand ends at Exit Sub.
        Resume Next
    End Sub

End Class
