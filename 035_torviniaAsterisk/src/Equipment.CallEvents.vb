' Turns Asterisk manager events, named by sCommand, into per-channel call state and posts
' connection events for monitored devices. ProcessCallEvent first pulls the channel name, unique
' id and caller number from whichever field names the event uses. It then finds the Channel in the
' shared Channels dictionary, and only a NEWCHANNEL event may create one. A first Select sets a
' pending state (sOldState) and the party numbers, then jumps through labels (UpdateOtherChannel,
' UpdateCallerId, ProcessNewState, UpdateNotNewCallerId) to ProcessState. ProcessState commits the
' state, adds trunk, call and caller/called numbers, drops pseudo channels and unmonitored
' devices, then calls PostConnectionEvent; every Add and Remove on Channels runs inside SyncLock
' Channels.
Imports UCClient
Imports UCClient.Interfaces

Partial Public Class Equipment
    Implements IEquipment

    ''' <summary>
    ''' sCommand is compared in upper case against the Case labels below, and Packet carries the
    ''' event's fields; no value is returned, and each result leaves as Channels updates or posted
    ''' events.
    ''' </summary>
    Public Sub ProcessCallEvent(ByVal sCommand As String, ByVal Packet As dbPacket)
        ' Any runtime error jumps to Err_, which logs it and resumes at the statement after the
        ' one that failed, so the rest of the event is still processed.
        On Error GoTo Err_

        Dim sChannelDevice As String
        Dim sExten As String
        Dim sUniqueId As String
        Dim sCallerId As String

        Dim lpDevice As Entity
        Dim bIsTrunk As Boolean
        Dim RedirectPacket As dbPacket

        Dim sOldState As String
        Dim sOtherTel As String
        Dim sRecording As String
        Dim OtherChannel As Channel
        Dim sOtherChannelId As String
        Dim sDestination As String
        Dim ConnLoop As Connection

        Dim ReturnPacket As dbPacket

        Dim sTrunkId As String
        Dim sCallId As String

        Dim sDevice As String

        Dim sChannelId As String
        Dim MyChannel As Channel

        sChannelId = CStr(Packet.Value("Channel"))
        sUniqueId = CStr(Packet.Value("UniqueId"))
        sCallerId = CStr(Packet.Value("CallerId"))

        MyChannel = Nothing
        sOldState = ""
        sChannelDevice = ""

        bIsTrunk = False

        If m_Debug > 4 Then
            DiagnosticsOutput("CallEvent: " & Packet.DebugOutput(), "", "", "")
        End If

        ' Events name the same item differently (Channel1, Source, OldName, UniqueId1,
        ' SrcUniqueId, CallerIdNum, CallerId1); the first non-empty name, in the order tried,
        ' wins.
        If Len(sChannelId) = 0 Then sChannelId = CStr(Packet.Value("Channel1"))
        If Len(sChannelId) = 0 Then sChannelId = CStr(Packet.Value("Source"))
        If Len(sChannelId) = 0 Then sChannelId = CStr(Packet.Value("OldName"))

        If Len(sUniqueId) = 0 Then sUniqueId = CStr(Packet.Value("UniqueId1"))
        If Len(sUniqueId) = 0 Then sUniqueId = CStr(Packet.Value("SrcUniqueId"))

        If Len(sCallerId) = 0 Then sCallerId = CStr(Packet.Value("CallerIdNum"))
        If Len(sCallerId) = 0 Then sCallerId = CStr(Packet.Value("CallerId1"))
        ' Only the text after the first "/" is kept, so "SIP/201" gives "201" before GetTel runs.
        If InStr(sCallerId, "/") Then sCallerId = Mid(sCallerId, InStr(sCallerId, "/") + 1)

        sCallerId = GetTel(sCallerId, True)

        sDevice = GetDevice(sChannelId, sChannelDevice, True)

        ' Without a device short name the event is dropped before any channel lookup.
        If Len(sDevice) = 0 Then Exit Sub

        ' A device whose ClassType is "DT" counts as a trunk, and so does any IAX2/ or DAHDI/
        ' channel, whatever its configuration.
        lpDevice = m_EntDevices("ShortName", sDevice)
        If Not lpDevice Is Nothing Then
            If lpDevice.Value("ClassType") = "DT" Then bIsTrunk = True
        End If

        If Left$(sChannelId, 5) = "IAX2/" Or Left$(sChannelId, 6) = "DAHDI/" Then
            bIsTrunk = True
        End If

        SyncLock Channels
            ' Any event other than NEWCHANNEL for an unknown channel is ignored; Exit Sub inside
            ' SyncLock still releases the lock.
            Channels.TryGetValue(sChannelId, MyChannel)

            If MyChannel Is Nothing Then
                Select Case sCommand
                    Case "NEWCHANNEL"
                        MyChannel = New Channel
                        MyChannel.ChannelId = sChannelId
                        MyChannel.OtherId = ""
                        MyChannel.OtherUniqueId = ""
                        ' "NEW" holds the channel back from posting until a later event gives it a
                        ' real state, because ProcessState exits while the state is still "NEW".
                        MyChannel.State = "NEW"

                        MyChannel.Device = sDevice

                        Channels.Add(sChannelId, MyChannel)

                        ' On IPCortex only trunks are auto-created. m_AutoDevices is searched for
                        ' ",dev,", so it must start with a comma: with ",201," a new device 202 is
                        ' created and the list becomes ",201,202,".
                        If m_AutoCreate Then
                            If bIsTrunk Or Not m_IsIPCortex Then
                                If InStr(m_AutoDevices, "," & sDevice & ",") = 0 Then

                                    ' With m_Context set to "acme", the first Len("acme") + 5 = 9
                                    ' characters must equal "SIP/acme-" (4 for "SIP/" and 1 for
                                    ' "-"); an empty context accepts every channel.
                                    If Len(m_Context) = 0 OrElse Left$(sChannelId, Len(m_Context) + 5) = "SIP/" & m_Context & "-" Then
                                        RedirectPacket = New dbPacket

                                        If bIsTrunk Then
                                            RedirectPacket.Value("ClassType") = "DT"
                                            RedirectPacket.Value("Name") = "Trunk " & sDevice
                                        Else
                                            RedirectPacket.Value("ClassType") = "DE"
                                            RedirectPacket.Value("Name") = "Ext " & sDevice
                                        End If

                                        Dim sCreateDevice As String = sDevice

                                        If m_IsLCC Then
                                            If InStr(sDevice, "-") > 0 Then
                                                ' "12-201" gives tenant "12" and device "201". Only
                                                ' the part after the first "-" is created, and the
                                                ' full name is added to m_AutoDevices.
                                                RedirectPacket.Value("Tenant") = Left$(sDevice, InStr(sDevice, "-") - 1)
                                                sCreateDevice = Mid$(sDevice, InStr(sDevice, "-") + 1)
                                            End If
                                        End If

                                        PostDeviceEvent("CREATE", sCreateDevice, RedirectPacket)

                                        ' The full name, tenant prefix included, is recorded so
                                        ' that the same channel name never triggers a second
                                        ' CREATE.
                                        m_AutoDevices = m_AutoDevices & sDevice & ","
                                    End If
                                End If
                            End If
                        End If
                    Case Else
                        Exit Sub
                End Select
            End If
        End SyncLock

        ' Later events without a unique id keep the value stored earlier.
        If Len(sUniqueId) > 0 Then MyChannel.UniqueId = sUniqueId

        If Len(sCallerId) > 0 Then
            If m_IsClearVox Then
                If Left$(sCallerId, 1) = "*" Then
                    sCallerId = Mid$(sCallerId, 2)
                End If
            End If

            ' Only the first non-empty caller number sticks; NEWCALLERID is the one event that
            ' overwrites it later.
            If Len(MyChannel.CallerTel) = 0 Then MyChannel.CallerTel = sCallerId
        End If

        ' ReturnPacket gathers the extra fields (Filename, Call, Trunk, CallerTel, CalledTel,
        ' DynamicId) sent with the connection event.
        ReturnPacket = New dbPacket

        Select Case sCommand
            Case "NEWCHANNEL"
                ' A new channel in a reserved or down state is stored but reported only by later
                ' events; any other state is mapped in ProcessNewState.
                Select Case UCase(Packet.Value("State", Packet.Value("ChannelStateDesc")))
                    Case "RSVRD", "DOWN" : Exit Sub
                End Select

                GoTo ProcessNewState
            Case "TRANSFER", "HANGUP"
                ' The entry leaves Channels, but MyChannel is still held here, so ProcessState
                ' still posts CLEARED for it.
                sOldState = "CLEARED"

                SyncLock Channels
                    Channels.Remove(sChannelId)
                End SyncLock
            Case "RECORDINGFILENAME"
                ' Reusing the current state posts the filename without changing the call state.
                sOldState = MyChannel.State

                sRecording = CStr(Packet.Value("Value"))
                ' Separators become backslashes and the extension changes, so "/var/rec/a.wav"
                ' becomes "\var\rec\a.mp3".
                sRecording = Replace(Replace(sRecording, "/", "\"), ".wav", ".mp3")

                ReturnPacket.Value("Filename") = sRecording
            Case "RENAME"
                ' On these systems only Local/ renames matter. The channel named Newname and this
                ' channel's partner are linked to each other, and ProcessState later stops at its
                ' Local/ check, so this branch relinks the pair and posts nothing.
                If m_IsIPCortex Or m_IsLCC Or m_IsGigaset Or m_IgnoreLocal Then
                    If UCase(Left$(sChannelId, 6)) = "LOCAL/" Then
                        Dim LocalChannel As Channel = Nothing
                        Dim RemoteChannel As Channel = Nothing

                        SyncLock Channels
                            If Channels.TryGetValue(Packet.Value("Newname"), LocalChannel) And Channels.TryGetValue(MyChannel.OtherId, RemoteChannel) Then
                                LocalChannel.OtherId = RemoteChannel.ChannelId
                                RemoteChannel.OtherId = LocalChannel.ChannelId
                                LocalChannel.OtherUniqueId = RemoteChannel.UniqueId
                                RemoteChannel.OtherUniqueId = LocalChannel.UniqueId
                                LocalChannel.OtherTel = RemoteChannel.CallerTel
                                RemoteChannel.OtherTel = LocalChannel.CallerTel
                            Else
                                Exit Sub
                            End If
                        End SyncLock

                        GoTo ProcessState
                    Else
                        Exit Sub
                    End If
                Else
                    ' If an earlier rename parked a channel under "RENAME-" plus this name, that
                    ' parked entry is the one moved. A new name that is already taken is stored
                    ' under "RENAME-" plus the new name, so renaming A to B while B exists keeps
                    ' both, and a later rename from B moves the parked entry.
                    SyncLock Channels
                        If Channels.ContainsKey("RENAME-" & sChannelId) Then
                            Channels.TryGetValue("RENAME-" & sChannelId, MyChannel)
                            sChannelId = "RENAME-" & sChannelId
                        End If

                        Channels.Remove(sChannelId)

                        MyChannel.ChannelId = Packet.Value("NewName")
                        MyChannel.UniqueId = Packet.Value("NewUniqueId")

                        If Channels.ContainsKey(MyChannel.ChannelId) Then
                            Channels.Add("RENAME-" & MyChannel.ChannelId, MyChannel)
                        Else
                            Channels.Add(MyChannel.ChannelId, MyChannel)
                        End If
                    End SyncLock
                End If

                ' Renames handled here only re-key the dictionary and never post an event.
                Exit Sub
            Case "HOLD"
                ' Status true gives HELD and anything else gives CONNECTED.
                sOldState = IIf(IsTrue(Packet.Value("Status")), "HELD", "CONNECTED")
            Case "PARKEDCALL"
                sOldState = "PARKED"
            Case "UNPARKEDCALL"
                sOldState = "CONNECTED"
            ' The picking channel takes over the picked-up channel's far end and direction. The
            ' target is then removed and CLEARED is posted for its device, while this channel
            ' keeps its current state.
            Case "PICKUP"
                Dim sTargetChannel As String
                Dim PickedUp As Channel

                sTargetChannel = CStr(Packet.Value("TargetChannel"))

                PickedUp = Nothing
                If Len(sTargetChannel) > 0 Then
                    If Channels.TryGetValue(sTargetChannel, PickedUp) Then
                        MyChannel.OtherId = PickedUp.OtherId
                        MyChannel.OtherTel = PickedUp.OtherTel
                        MyChannel.OtherUniqueId = PickedUp.OtherUniqueId

                        MyChannel.Outbound = PickedUp.Outbound

                        SyncLock Channels
                            Channels.Remove(sTargetChannel)
                        End SyncLock

                        PostConnectionEvent(PickedUp.Device, PickedUp.Id, "CLEARED", Nothing)
                    End If
                End If
            Case "ORIGINATERESPONSE"
                sOldState = "DIALING"
                ' The originated number in Exten becomes the far party's number.
                MyChannel.OtherTel = GetTel(Packet.Value("Exten"), True)
            Case "DIAL", "DIALBEGIN"
                ' The Outbound field defaults to "1" when the event does not carry it.
                MyChannel.Outbound = IsTrue(Packet.Value("Outbound", "1"))

                MyChannel.OtherId = Packet.Value("Destination")
                MyChannel.OtherUniqueId = Packet.Value("DestUniqueId")

                sOtherTel = Packet.Value("Dialstring")
                ' Adding the separator lets InStr find it at the end when it is absent, so
                ' "201@from-internal" becomes "201" and "201" stays "201".
                sOtherTel = Left$(sOtherTel, InStr(sOtherTel & "/", "/") - 1)
                sOtherTel = Left$(sOtherTel, InStr(sOtherTel & "@", "@") - 1)

                ' Each platform branch below decides the direction and which of CallerTel and
                ' OtherTel gets the dialled number. On IPCortex with a Local/ destination, the
                ' call is outbound when the caller number differs from the dialled one, and then
                ' the device's own number is used as CallerTel.
                If m_IsIPCortex AndAlso UCase(Left$(MyChannel.OtherId, 6)) = "LOCAL/" Then
                    MyChannel.Outbound = (Packet.Value("CallerIdNum") <> sOtherTel)

                    If MyChannel.Outbound Then
                        sOtherTel = ""

                        MyChannel.CallerTel = GetTel(sDevice, False)
                    End If
                ElseIf m_IsGigaset Then
                    If Not MyChannel.Outbound Then
                        If UCase(Left$(MyChannel.OtherId, 6)) = "LOCAL/" Then
                            MyChannel.CallerTel = GetTel(Packet.Value("ConnectedLineNum", MyChannel.CallerTel), False)
                        End If

                        MyChannel.OtherTel = sOtherTel
                    End If
                ElseIf m_IsIPCortex Then
                    If MyChannel.Outbound Then
                        MyChannel.OtherTel = GetTel(Packet.Value("ConnectedLineNum", MyChannel.OtherTel), False)
                    Else
                        MyChannel.CallerTel = GetTel(Packet.Value("ConnectedLineNum", MyChannel.CallerTel), False)
                        MyChannel.OtherTel = sOtherTel
                    End If
                Else
                    ' vbTextCompare makes both searches case-insensitive; a Local/ CTI-MAKECALL
                    ' destination marks the call outbound from this device.
                    If InStr(MyChannel.OtherId, "LOCAL/", vbTextCompare) > 0 And (m_IsIPCortex Or InStr(MyChannel.OtherId, "CTI-MAKECALL", vbTextCompare) > 0) Then
                        MyChannel.Outbound = True
                        sOtherTel = ""

                        MyChannel.CallerTel = GetTel(sDevice, False)
                    Else
                        If m_IsFonality Then
                            sOtherTel = Packet.Value("Dialstring")

                            If InStr(sOtherTel, "/") Then
                                sOtherTel = Mid$(sOtherTel, InStr(sOtherTel & "/", "/") + 1)
                                sOtherTel = Mid$(sOtherTel, InStr(sOtherTel & "*", "*") + 1)

                                MyChannel.OtherTel = sOtherTel
                            Else
                                GoTo LookupOtherTel
                            End If
                        ElseIf m_IsClearVox Then
                            If Len(MyChannel.OtherTel) = 0 And Len(sOtherTel) > 0 Then
                                MyChannel.OtherTel = sOtherTel
                            End If

                            If MyChannel.Outbound Then
                                MyChannel.CallerTel = GetTel(sDevice, False)
                            End If
                        ElseIf m_IsZycoo Then
                            ' ChannelStateDesc defaults to "DOWN" here, so a Dial event without it
                            ' is ignored.
                            Select Case UCase(Packet.Value("ChannelStateDesc", "DOWN"))
                                Case "DOWN" : Exit Sub
                            End Select

                            If Len(MyChannel.OtherTel) = 0 And Len(sOtherTel) > 0 Then
                                MyChannel.OtherTel = sOtherTel
                            End If

                            If MyChannel.Outbound Then
                                MyChannel.CallerTel = GetTel(sDevice, False)
                            Else
                                MyChannel.CallerTel = sCallerId
                            End If
                        ElseIf m_IsMyPBX Then
                            If MyChannel.Outbound Then
                                If Left$(sChannelId, 6) = "DAHDI/" Then
                                    ' For an outbound DAHDI call the known far number is written
                                    ' back into the packet's CallerIDNum field.
                                    Packet.Value("CallerIDNum") = MyChannel.OtherTel
                                Else
                                    MyChannel.CallerTel = GetTel(sDevice, False)
                                End If
                            Else
                                MyChannel.CallerTel = sOtherTel
                            End If

                            sExten = ""

                            ' Inbound calls prefer the number found by GetOtherTel over the
                            ' dialled one, and OtherTel is filled only while it is still empty.
                            If Not MyChannel.Outbound Then sExten = GetOtherTel(MyChannel)

                            If Len(sExten) > 0 Then
                                sOtherTel = sExten
                            End If

                            If Len(MyChannel.OtherTel) = 0 And Len(sOtherTel) > 0 Then
                                MyChannel.OtherTel = sOtherTel
                            End If
                        Else
' The directory entry "Channels\Channel<number>\Device" is tried first, and GetOtherTel is used
' only when that is empty.
LookupOtherTel:
                            MyChannel.OtherTel = m_Dir.Value("Channels\Channel" & sOtherTel & "\Device")
                            If Len(MyChannel.OtherTel) = 0 Then
                                sOtherTel = GetOtherTel(MyChannel)

                                MyChannel.OtherTel = sOtherTel
                            End If
                        End If
                    End If
                End If

                ' A NOANSWER dial status overrides this and leaves the channel CONNECTED.
                sOldState = IIf(MyChannel.Outbound, "DIALING", "RINGING")

                Select Case UCase(Packet.Value("DialStatus"))
                    Case "NOANSWER"
                        sOldState = "CONNECTED"
                End Select
            Case "MUSICONHOLD"
                ' Music on hold changes the other party's channel, so UpdateOtherChannel swaps to
                ' it. Clearing bIsTrunk stops ProcessState from overwriting that channel's
                ' OtherTel with a trunk name.
                sOldState = IIf(Packet.Value("State") = "Stop", "CONNECTED", "HELD")
                bIsTrunk = False

                GoTo UpdateOtherChannel
            Case "USEREVENT"
                If UCase(Packet.Value("UserEvent")) <> "MOH" Then Exit Sub

                ' Only the "MOH" user event is used: "RUN" marks the partner HELDXFER, and any
                ' other state marks it CONNECTED.
                sOldState = IIf(UCase(Packet.Value("State")) = "RUN", "HELDXFER", "CONNECTED")

                GoTo UpdateOtherChannel
            Case Else
                GoTo UpdateCallerId
        End Select

        GoTo ProcessState

UpdateOtherChannel:
        ' MyChannel, sChannelId and sDevice are swapped to the partner channel, while lpDevice
        ' still describes the original device; an unknown partner drops the event.
        sChannelId = GetOtherChannelId(MyChannel)
        If Len(sChannelId) = 0 Then Exit Sub

        MyChannel = Nothing
        SyncLock Channels
            Channels.TryGetValue(sChannelId, MyChannel)
        End SyncLock

        If MyChannel Is Nothing Then Exit Sub

        sDevice = GetDevice(sChannelId, sChannelDevice, True)
        GoTo ProcessState

UpdateCallerId:
        ' This second dispatch handles queue, agent and bridge events, and every other command
        ' goes on to UpdateNotNewCallerId.
        Select Case sCommand
            Case "CALLQUEUEMEMBER"
                Dim sDestId As String
                Dim DestChannel As Channel

                ' The two channels are linked both ways: the queue member sees the caller's number
                ' as OtherTel and the number the caller dialled as its own CallerTel.
                sDestId = Packet.Value("DestinationChannel", "x")

                DestChannel = Nothing
                SyncLock Channels
                    If Channels.TryGetValue(sDestId, DestChannel) Then
                        MyChannel.OtherId = DestChannel.ChannelId
                        MyChannel.OtherUniqueId = DestChannel.UniqueId

                        DestChannel.OtherId = MyChannel.ChannelId
                        DestChannel.OtherUniqueId = MyChannel.UniqueId

                        DestChannel.OtherTel = MyChannel.CallerTel
                        DestChannel.CallerTel = MyChannel.OtherTel
                    End If
                End SyncLock
            Case "AGENTCALLED"
                Dim sDestId As String
                Dim DestChannel As Channel

                ' The link is one-way: only the calling channel learns its partner and the
                ' partner's number.
                sDestId = Packet.Value("Channel2")

                DestChannel = Nothing
                SyncLock Channels
                    If Channels.TryGetValue(sDestId, DestChannel) Then
                        MyChannel.OtherId = DestChannel.ChannelId
                        MyChannel.OtherUniqueId = DestChannel.UniqueId
                        MyChannel.OtherTel = DestChannel.CallerTel
                    End If
                End SyncLock
            Case "BRIDGE"
                ' Unlink is ignored and Link always goes through. Any other bridge state is
                ' accepted only for a channel still ringing back or dialing, or on IPCortex, and
                ' never for a held IPCortex channel or a Local/ partner.
                Select Case UCase(Packet.Value("BridgeState"))
                    Case "UNLINK"
                        Exit Sub
                End Select

                Select Case UCase(Packet.Value("BridgeState"))
                    Case "LINK"
                    Case Else
                        If m_IsIPCortex And MyChannel.State = "HELD" Then Exit Sub
                        If UCase(Left$(Packet.Value("Channel2"), 6)) = "LOCAL/" Then Exit Sub

                        If MyChannel Is Nothing Then Exit Select
                        If MyChannel.State = "RINGBACK" Or MyChannel.State = "DIALING" Then Exit Select

                        If m_IsIPCortex Then Exit Select

                        Exit Sub
                End Select

                MyChannel.OtherId = Packet.Value("Channel2")
                MyChannel.OtherUniqueId = Packet.Value("UniqueId2")

                sOldState = "CONNECTED"
                ' An IPCortex channel that is still ringing keeps RINGING; in every other case it
                ' becomes CONNECTED and takes its direction from the packet.
                If m_IsIPCortex And MyChannel.State = "RINGING" Then
                    sOldState = MyChannel.State
                Else
                    MyChannel.Outbound = IsTrue(Packet.Value("Outbound"))
                End If
                ' OtherTel changes only when CallerId2 is present and differs from the current
                ' value.
                If Packet.Value("CallerId2", MyChannel.OtherTel) <> MyChannel.OtherTel Then
                    MyChannel.OtherTel = Packet.Value("CallerId2")
                End If
            Case "BRIDGEENTER"
                ' Entering a bridge only promotes a dialing or ringing-back channel; in any other
                ' case the state is left unchanged.
                If MyChannel.State = "RINGBACK" Or MyChannel.State = "DIALING" Then
                    sOldState = "CONNECTED"
                End If
            Case "LINK", "BRIDGE"
                MyChannel.OtherId = Packet.Value("Channel2")
                MyChannel.OtherUniqueId = Packet.Value("UniqueId2")

                sOldState = "CONNECTED"
                If m_IsIPCortex And MyChannel.State = "RINGING" Then
                    sOldState = MyChannel.State
                Else
                    MyChannel.Outbound = IsTrue(Packet.Value("Outbound"))
                End If

                If Packet.Value("CallerId2", MyChannel.OtherTel) <> MyChannel.OtherTel Then
                    MyChannel.OtherTel = Packet.Value("CallerId2")
                End If
            Case "UNLINK"
                ' Unlink events are ignored whatever Channel2 is.
                If UCase(Left$(Packet.Value("Channel2"), 6)) = "LOCAL/" Then Exit Sub

                Exit Sub
            Case "NEWSTATE"
                GoTo ProcessNewState
            Case Else
                GoTo UpdateNotNewCallerId
        End Select

        GoTo ProcessState

ProcessNewState:
        ' Maps the channel-state name to a connection state. A ringing channel whose Exten is "s"
        ' is taken as the device calling out, and any other ringing channel as an incoming call.
        Select Case UCase(Packet.Value("State", Packet.Value("ChannelStateDesc")))
            Case "RINGING"
                If Packet.Value("Exten") = "s" Then
                    sOldState = "DIALING"

                    MyChannel.Outbound = True
                Else
                    sOldState = "RINGING"

                    MyChannel.Outbound = False
                End If

                ' On the first state after creation, a click-to-call name, or on IPCortex a caller
                ' number equal to the connected-line number, marks a DIALBACK. The defaults "x"
                ' and "y" keep two missing fields from matching.
                If MyChannel.State = "NEW" Then
                    If Packet.Value("CallerIdName") = "Click-to-call" Or (m_IsIPCortex = True And Packet.Value("CallerIdNum", "x") = Packet.Value("ConnectedLineNum", Packet.Value("CallerIDName", "y"))) Then
                        sOldState = "DIALBACK"

                        MyChannel.Outbound = True
                        ' The far number is the caller id unless that is just the device itself,
                        ' and the device's own number becomes CallerTel.
                        MyChannel.OtherTel = IIf(MyChannel.CallerTel = sDevice, "", MyChannel.CallerTel)

                        MyChannel.CallerTel = GetTel(sDevice, False)

                        ' Gigaset gets no SIP NOTIFY; the other systems send Event: talk to the
                        ' channel through different commands.
                        If m_IsGigaset Then

                        ElseIf m_UseNotify Then
                            SendCommand("SIPNotifyChan", "", "Event: talk", "Channel: " & MyChannel.ChannelId)
                        ElseIf m_IsIPCortex Then
                            SendCommand("SIPNotifyEvent", "", "Event: talk", "Channel: " & MyChannel.ChannelId)
                        End If
                    End If
                Else
                    If m_IsIPCortex AndAlso UCase(Left$(MyChannel.OtherId, 6)) = "LOCAL/" Then
                        sOldState = "DIALBACK"

                        MyChannel.Outbound = True
                    ElseIf m_IsClearVox Or m_UseNotify Then
                        MyChannel.OtherTel = Packet.Value("ConnectedLineNum")
                    End If
                End If

                sOtherChannelId = GetOtherChannelId(MyChannel)

                If Len(sOtherChannelId) > 0 Then
                    OtherChannel = Nothing
                    If Channels.TryGetValue(sOtherChannelId, OtherChannel) Then
                        ' If the partner recorded this device as OppositeHeld, the channel comes
                        ' up HELD instead; the mark is cleared either way.
                        If OtherChannel.OppositeHeld = sDevice Then sOldState = "HELD"

                        OtherChannel.OppositeHeld = ""
                    End If
                End If

                ' On other systems an incoming ring on a forwarded device redirects the calling
                ' channel to the ForwardState number. It uses the device's Context, or m_Context,
                ' or "default", and turns off auto-answer first; with DND set this channel is hung
                ' up instead.
                If Not (m_IsIPCortex Or m_IsClearVox Or m_IsGigaset) Then
                    If sOldState = "RINGING" AndAlso Not lpDevice Is Nothing Then
                        If IsTrue(lpDevice.Value("ForwardState")) Then
                            sDestination = lpDevice.Value("Context", IIf(Len(m_Context) = 0, "default", m_Context))

                            SetAutoAnswer(sOtherChannelId, False)

                            SendCommand("Redirect", "", "Channel: " & sOtherChannelId, "Exten: " & lpDevice.Value("ForwardState"), "Context: " & sDestination, "Priority: 1")
                        ElseIf IsTrue(lpDevice.Value("DndState")) Then
                            SendCommand("Hangup", "", "Channel: " & sChannelId)
                        End If
                    End If
                End If
            Case "RING"
                sOldState = "DIALING"

                MyChannel.Outbound = True
                ' In the RING state Exten holds the number this device is dialling.
                MyChannel.OtherTel = Packet.Value("Exten")
            Case "DOWN"
                sOldState = "DISCONNECTED"
            Case "UP"
                sOldState = "CONNECTED"

                ' Answering keeps a DIALBACK or DIALING channel in DIALING with the device's own
                ' number as caller, because only the device's side is up yet.
                If MyChannel.State = "DIALBACK" Or MyChannel.State = "DIALING" Then
                    sOldState = "DIALING"

                    MyChannel.CallerTel = GetTel(sDevice, False)
                End If
            Case "DIALING"
                sOldState = "DIALING"

                MyChannel.Outbound = True

                If m_IsIPCortex Then Exit Sub
            Case "RSRVD"
                ' Reserved channels produce no event; any unrecognised state name counts as
                ' CONNECTED.
                Exit Sub
            Case Else
                sOldState = "CONNECTED"
        End Select

UpdateNotNewState:
        ' A ForeignId, when present, replaces the partner's unique id.
        sCallId = CStr(Packet.Value("ForeignId"))
        If Len(sCallId) > 0 Then MyChannel.OtherUniqueId = sCallId

        GoTo ProcessState

UpdateNotNewCallerId:
        Select Case sCommand
            Case "NEWCALLERID"
                sCallId = ""
                MyChannel.CallerTel = sCallerId
            Case "JOIN"
            Case "LEAVE"
            Case Else
                sCallId = ""
                Exit Sub
        End Select

ProcessState:
        ' An empty pending state means the event changes only the data and keeps the current
        ' state.
        If Len(sOldState) > 0 Then
            MyChannel.State = sOldState
        End If

        ' A channel is never its own partner, so a matching id is cleared.
        If MyChannel.UniqueId = MyChannel.OtherUniqueId Then MyChannel.OtherUniqueId = ""

        ' Outside IPCortex, a non-DAHDI trunk channel takes its far number from the channel name
        ' through GetDevice.
        If bIsTrunk Then
            If Not m_IsIPCortex Then
                If Left$(sChannelId, 6) <> "DAHDI/" Then
                    MyChannel.OtherTel = GetDevice(sChannelId, "", False)
                End If
            End If
        End If

        If UCase(Left$(MyChannel.ChannelId, 6)) = "LOCAL/" Then
        Else
            If Not bIsTrunk Then
                ' When a non-trunk, non-Local device starts dialing, each other CONNECTED
                ' connection on that device is posted as HELDXFER. Entries that are Nothing or
                ' have no Id are skipped, and so is this channel's own Id.
                If sOldState = "DIALING" Then
                    For Each ConnLoop In Connections
                        If ConnLoop Is Nothing Then Continue For
                        If Len(ConnLoop.Id) = 0 Then Continue For

                        If ConnLoop.Id = MyChannel.Id Then Continue For

                        If ConnLoop.Value("Device") <> sDevice Then Continue For

                        If ConnLoop.Value("State") = "CONNECTED" Then
                            PostConnectionEvent(sDevice, ConnLoop.Id, "HELDXFER", Nothing)
                        End If
                    Next
                End If
            End If
        End If

        sCallId = ""
        ' The trunk is looked up from this channel first and then from its partner, and sCallId is
        ' reset before the lookups.
        sTrunkId = GetTrunk(sChannelId, sCallId)

        If Len(sTrunkId) = 0 Then sTrunkId = GetTrunk(MyChannel.OtherId, sCallId)

        With ReturnPacket
            .Value("Call") = sCallId
            .Value("Trunk") = sTrunkId
        End With

        ' On an outbound call the device's own number is the caller; on an inbound call the far
        ' number is.
        If MyChannel.Outbound Then
            ReturnPacket.Value("CallerTel", True) = MyChannel.CallerTel
            ReturnPacket.Value("CalledTel", True) = MyChannel.OtherTel
        Else
            ReturnPacket.Value("CallerTel", True) = MyChannel.OtherTel
            ReturnPacket.Value("CalledTel", True) = MyChannel.CallerTel
        End If

        ' No event is posted for a channel whose stored device differs from the resolved one, or
        ' whose state is still NEW.
        If MyChannel.Device <> sDevice Then Exit Sub
        If MyChannel.State = "NEW" Then Exit Sub

        ' A held channel whose Id is the pending transfer entry "d" plus the device is reported as
        ' HELDXFER.
        If MyChannel.State = "HELD" And m_Xfers.Value("d" & sDevice) = MyChannel.Id Then MyChannel.State = "HELDXFER"

        ReturnPacket.Value("DynamicId") = MyChannel.ChannelId

        ' Bridge/, Local/ and AsyncGoto/ pseudo channels never reach PostConnectionEvent.
        If UCase(Left$(MyChannel.ChannelId, 7)) = "BRIDGE/" Then Exit Sub
        If UCase(Left$(MyChannel.ChannelId, 6)) = "LOCAL/" Then Exit Sub

        If UCase(Left$(MyChannel.ChannelId, 10)) = "ASYNCGOTO/" Then Exit Sub

        ' Only monitored devices are reported: "*501" is looked up as "MonS501", and the "###"
        ' default marks a device with no entry.
        If Monitors.Value("Mon" & Replace(sDevice, "*", "S"), "###") = "###" Then Exit Sub

        ' With auto-forward on, a ringing connection is deflected to the ForwardState number or,
        ' with DND set, hung up through ConnectionCommand.
        If m_AutoForward = True And sOldState = "RINGING" Then
            If Not (lpDevice Is Nothing) Then
                RedirectPacket = New dbPacket

                RedirectPacket.Value("Device") = sDevice
                RedirectPacket.Value("Connection") = MyChannel.Id

                If IsTrue(lpDevice.Value("ForwardState")) Then
                    RedirectPacket.Value("Command") = "Deflect"
                    RedirectPacket.Value("Destination") = lpDevice.Value("ForwardState")

                    ConnectionCommand(RedirectPacket)
                ElseIf IsTrue(lpDevice.Value("DndState")) Then
                    RedirectPacket.Value("Command") = "Hangup"

                    ConnectionCommand(RedirectPacket)
                End If
            End If
        End If

        If m_Debug > 0 Then DiagnosticsOutput(sCommand & "  :  " & sDevice & "  :  " & MyChannel.State & "  :  " & MyChannel.Id & "  :  " & ReturnPacket.DebugOutput, "", "", "")

        ' The event carries the final state and this channel's Id for the device.
        PostConnectionEvent(sDevice, MyChannel.Id, MyChannel.State, ReturnPacket)

        Exit Sub

Err_:
        ' The error is logged with the method name, and Resume Next returns to the statement after
        ' the failing one.
        DealError(Err.Description & "  @  " & "ProcessCallEvent")
        Resume Next
    End Sub
End Class
