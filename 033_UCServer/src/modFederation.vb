Module modFederation 'Used only if Gateway server

    Public gFederationActive As Boolean = False
    Public HqSession As ServerTcpSession = Nothing

    Private bThreadActive As Boolean = False
    Private LastCheck As Date = Now
    Private mrPeerAction As New Threading.ManualResetEvent(False)
    Private qPeerAction As New Queue(Of String)

    Private entFederation As dbEntity = Nothing
    Public Federations(0) As Federation

    Public Sub ReloadFederations()
        Static reloadLock As Boolean
        Dim i As Integer, availableSlot As Integer, GetResponse As Response, Packet As dbPacket, ResponsePacket As dbPacket, ExistingFederationPacket As dbPacket
        Dim FederationAlreadyStarted As Boolean, Response2 As Response
        On Error GoTo ErrorHandler

        'Don't allow a reload until this one is finished
        If reloadLock Then Exit Sub
        reloadLock = True

        'Get all federation entities
        GetResponse = gDefGeneral.ProcessGet(New QueueMessage("<Packet><Entity>ExtraData</Entity><Filter><EntityType>FD</EntityType></Filter></Packet>"))
        ResponsePacket = GetResponse.Packet.SubPacket("Entities")
        entFederation = QuickEntity("SYSTEMPAGE", "FEDERATION")

        'Enable federation if present and enabled
        FederationAlreadyStarted = gFederationActive
        If entFederation IsNot Nothing AndAlso Len(entFederation.Id) > 0 Then
            gFederationActive = IsTrue(entFederation("Active"))
        Else
            gFederationActive = False
        End If

        'First shut down any open federations that are not in the packet
        SyncLock Federations
            If Federations(0) IsNot Nothing Then
                Federations(0).m_Socket.Close()
                Federations(0) = Nothing
            End If
            For i = 1 To UBound(Federations)
                If Federations(i) Is Nothing Then
                    If availableSlot = Nothing Then availableSlot = i
                    'This slot is free
                Else
                    ExistingFederationPacket = ResponsePacket("!" & Federations(i).Id, False)
                    If ExistingFederationPacket Is Nothing OrElse ExistingFederationPacket.Valid = False Then
                        If Not Federations(i).m_Socket Is Nothing Then Federations(i).m_Socket.Close()
                        Federations(i) = Nothing
                    Else
                        If Not Federations(i).Packet.OuterXml = ExistingFederationPacket.OuterXml Then
                            'If the packets have changed then reconnect if we change the server
                            If Federations(i).Packet.Value("Server") <> _
                                ExistingFederationPacket.Value("Server") AndAlso Not Federations(i).m_Socket Is Nothing Then
                                Federations(i).m_Socket.Close()
                            End If
                            Federations(i).Packet = ExistingFederationPacket
                            'Make sure that a direct domain is always upper case
                            Federations(i).Packet.Value("Domain") = UCase(Federations(i).Packet.Value("Domain"))
                            Federations(i).Domain = Federations(i).Packet.Value("Domain")
                            Federations(i).Changed = True
                        End If
                        'We have now dealt with this federation, remove it from the packet
                        ResponsePacket.Remove(ExistingFederationPacket)
                    End If
                End If
            Next
            'Now go through the rest of the packet starting a new federation
            For Each Packet In ResponsePacket.SubPackets
                If UCase(Packet.Value("Mode")) = "DIRECT" Then
                    'If there are no more slots then create a new one
                    If availableSlot = Nothing Then
                        availableSlot = UBound(Federations) + 1
                        ReDim Preserve Federations(availableSlot)
                    End If
                    Federations(availableSlot) = New Federation
                    Federations(availableSlot).Id = Packet.Id
                    Federations(availableSlot).Packet = Packet
                    'Make sure that a direct domain is always upper case
                    Federations(availableSlot).Domain = UCase(Federations(availableSlot).Packet.Value("Domain"))
                    Federations(availableSlot).Packet.Value("Domain") = Federations(availableSlot).Domain
                    Federations(availableSlot).Changed = True
                    availableSlot = Nothing
                End If
            Next
        End SyncLock

        If FederationAlreadyStarted = gFederationActive Then
            'Do nothing if it's the same

        ElseIf gFederationActive Then
            'Check which federations are licensed (then UNBLOCK since this covers NoLicense)
            Response2 = gDefSession.ProcessOther(New QueueMessage("<Packet><Command>RequestResource</Command><Resource>FED</Resource></Packet>"))
            If Response2.Result = "SUCCESS" Then
                Queue.QuickSet("SYSTEMPAGE", entFederation.Id, New dbValues("State=READY"))
            Else
                Queue.QuickSet("SYSTEMPAGE", entFederation.Id, New dbValues("State=NOLICENSE"))
                gFederationActive = False
            End If
        ElseIf Not entFederation Is Nothing Then
            Queue.QuickSet("SYSTEMPAGE", entFederation.Id, New dbValues("State=OFFLINE"))
            gDefSession.ProcessOther(New QueueMessage("<Packet><Command>ReleaseResource</Command><Resource>FED</Resource></Packet>"))
        End If

        'If federation is enabled then start thread that monitors it
        If gFederationActive Then
            If Not bThreadActive Then
                bThreadActive = True
                Threading.ThreadPool.QueueUserWorkItem(AddressOf FederationWorker)
            End If
        End If
        reloadLock = False
        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  ReloadFederations")
        Resume Next
    End Sub

    'Workers are started when gFederationActive = True and each federation is restarted when the active state changes
    Public Sub FederationWorker(ByVal state As Object)
        Dim Errored As Boolean, i As Integer
        Dim bKeepAliveLessThanMax As Boolean = False
        On Error GoTo ErrorHandler

        Threading.Thread.Sleep(5000)
        LastCheck = Now

        Do While gFederationActive

            If DateDiff(DateInterval.Second, LastCheck, Now) > IIf(bKeepAliveLessThanMax, 5, 15) Then
                bKeepAliveLessThanMax = False
                SyncLock Federations
                    For i = 0 To UBound(Federations)
                        If Federations(i) Is Nothing Then Continue For
                        Errored = False
                        If Federations(i).m_Socket Is Nothing Then
                            Errored = True
                        ElseIf Not Federations(i).m_Socket.Connected Then
                            Federations(i).m_Socket.Close()
                            Errored = True
                            Federations(i).m_Socket = Nothing
                        ElseIf Federations(i).KeepAlive <= 0 Then
                            Federations(i).m_Socket.Close()
                            Errored = True
                            Federations(i).m_Socket = Nothing
                        End If

                        If Errored Then
                            'Reconnect if we should
                            'Block, Anonymous and Suspicious are guaranteed not to try direct connect
                            'mode="Request" is backup (and prevents outgoing requests - only incoming) 
                            'mode=Direct can be either also check that Federate only causes a reconnect 
                            '               when it hasn't already
                            'If it is called then the individual entry is valid (in the packet)
                            'Check if we need to connect
                            Select Case UCase(Federations(i).Packet.Value("Mode"))
                                Case "BLOCK", "ANONYMOUS", "SUSPICIOUS", "REQUEST"
                                    Continue For
                            End Select
                            Federations(i).Connect(Federations(i).Packet.Value("Server"))
                            Federations(i).Changed = False
                            bKeepAliveLessThanMax = True
                        Else
                            'Change keep alive status to monitor timeout
                            Federations(i).KeepAlive -= 1
                            If Federations(i).KeepAlive < 5 Then
                                'Only try to re-establish actual connections (we have our own 
                                'routines for handling the times when Federate is called)
                                If i >= 1 And UCase(Federations(i).Packet.Value("Mode")) = "DIRECT" And Not Federations(i).Ready Then
                                    'This one is not being used so let's close it and start monitoring it again
                                    Federations(i).m_Socket.Close()
                                    Federations(i).m_Socket = Nothing
                                Else
                                    Federations(i).Send("<Packet><Command>Ping</Command><RequestId>AREYOUTHERE</RequestId></Packet>")
                                End If
                            Else
                                bKeepAliveLessThanMax = True
                            End If
                        End If
                    Next
                End SyncLock
                LastCheck = Now
            End If

            'Check if we need to federate the status of a peer
            If mrPeerAction.WaitOne(5000, False) Then
                Dim sPeerId As String, Entity As dbEntity
                SyncLock qPeerAction
                    sPeerId = qPeerAction.Dequeue
                    If qPeerAction.Count = 0 Then
                        mrPeerAction.Reset()
                    End If
                End SyncLock
                Entity = gDefPeer.GetEntity(sPeerId)
                If Not Entity Is Nothing Then
                    'Only federate when we go from OFFLINE to something else - otherwise we monitor internally
                    If Entity("State", "OFFLINE") = "OFFLINE" Or Entity("State") = "UNKNOWN" Then
                        FederatePeer(sPeerId, Entity)
                    End If
                End If
            End If

        Loop
        bThreadActive = False
        For i = 1 To UBound(Federations)
            If Federations(i) Is Nothing Then Continue For
            If Federations(i).m_Socket Is Nothing Then Continue For
            Federations(i).m_Socket.Close()
        Next

        'Change all peers to OFFLINE (no clean)
        Queue.QuickCommand("Set", "<Entity>Peer</Entity><Filter><All/></Filter><Values><State>OFFLINE</State></Values>", Nothing, Nothing)
        If entFederation IsNot Nothing Then Queue.QuickSet("SYSTEMPAGE", entFederation.Id, New dbValues("State=OFFLINE"))
        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  FederationWorker")
        Resume Next
    End Sub

    Public Sub MonitorPeer(ByVal sId As String) 'Called to kick  off top of this function
        On Error GoTo ErrorHandler

        SyncLock qPeerAction
            qPeerAction.Enqueue(sId)
            mrPeerAction.Set()
        End SyncLock
        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Federation.MonitorPeer")
        Resume Next
    End Sub

    Private Sub FederatePeer(ByVal sId As String, ByVal Entity As dbEntity)
        Dim i As Integer, sDomain As String, sShortName As String
        On Error GoTo ErrorHandler

        'The domain of the peer defaults to the part of the short name after the @
        sShortName = CType(Entity("ShortName"), String)
        sDomain = UCase(Entity("Domain", Mid(sShortName, InStr(sShortName & "@", "@") + 1)))

        'Update peer to sync
        sShortName = Left(sShortName, InStr(sShortName & "@", "@") - 1)

        'Set State = OFFLINE (Clear Services)
        Queue.QuickSet("PEER", sId, New dbValues("State=OFFLINE"))

        For i = 1 To UBound(Federations)
            If Federations(i) Is Nothing Then Continue For
            If Federations(i).Packet Is Nothing Then Continue For
            If Federations(i).Packet.Value("Domain") = sDomain Then
                Federations(i).MonitorPeer(sId, sShortName)
                Exit Sub
            End If
        Next
        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Federation.FederatePeer")
        Resume Next
    End Sub

    Public Function xParam(ByVal sNode As String, ByVal sValue As Object, Optional ByVal bForce As Boolean = False) As String
        Dim element As Xml.XmlElement
        On Error GoTo ErrorHandler

        If Len(sValue & "") = 0 And bForce = False Then Return ""
        element = CreateElement(sNode)
        element.InnerText = sValue
        Return element.OuterXml
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Federation.xParam")
        Resume Next
    End Function

    Partial Public Class Federation
        Inherits TcpSession
        Private m_SessionId As String = ""
        Public Id As String = "" 'This is the Id of the FD (Object id)
        Public Packet As dbPacket = Nothing
        Public Changed As Boolean = False
        Public Ready As Boolean = False
        'Parameters to control the reconnection logic
        Public KeepAlive As Integer = 5
        Public HqGateway As Boolean = False     'This is an HQ Server so it needs to link to our master server
        Public Domain As String                    'This is the domain of the other HQ Server

        'Used for either side connecting to an existing server or the other end connecting to us
        Public Sub Connect(ByVal sServer As String)
            Dim client As New System.Net.Sockets.TcpClient, nPortNo As Integer
            On Error GoTo ErrorHandler

            nPortNo = Session.DefaultPort
            If InStr(sServer, ":") > 0 Then
                nPortNo = Val(Mid(sServer, InStr(sServer, ":") + 1))
                sServer = Left(sServer, InStr(sServer, ":") - 1)
            End If
            m_Type = ClientSessionType.Packet
            m_Socket = client.Client
            Ready = False

            'Connect
            Queue.QuickSet("FEDERATION", Id, New dbValues("Information=Starting"))
            client.BeginConnect(sServer, nPortNo, AddressOf Connected_Async, client)
            Exit Sub
ErrorHandler:
            DealErrorSvr(Err.Description & "  @  Federation.Connect")
            Resume Next
        End Sub

        Public Sub Connected_Async(ByVal state As Object)
            Dim bAlreadyConnected As Boolean
            On Error GoTo ErrorHandler

            If Not m_Socket.Connected Then Exit Sub
            bAlreadyConnected = True
            m_Socket.BeginReceive(m_ByteBlock, 0, 8192, Net.Sockets.SocketFlags.None, AddressOf DoReceive, m_Socket)
            KeepAlive = 8
            If bAlreadyConnected And HqGateway Then
                HqSession = New ServerTcpSession(m_Socket, False)
                HqSession.m_Session("Application") = "Online services"
            Else
                Queue.QuickSet("FEDERATION", Id, New dbValues("Information=Connected"))
            End If
            Send("<Packet><Command>GetId</Command><Entity>Session</Entity><RequestId>GetSessionId</RequestId></Packet>")
            Exit Sub
ErrorHandler:
            DealErrorSvr(Err.Description & "  @  Federation.Connected_Async")
            Resume Next
        End Sub

        Friend Overrides Sub OnReceive(ByVal Packet As dbPacket)
            On Error GoTo ErrorHandler

            If Ready Then KeepAlive = 10

            'If this is an Hq Server then pass the packet immediately across (replacing the transaction and server id)
            'This request is backward compatible with USC server in that TransportId is the last enterpriseid to modify a message
            If HqGateway Then
                ProcessHQ(Packet)
                Exit Sub
            End If

            'Handle the traffic based on the type of message
            Dim Rid As String = Packet.Value("RequestId", "")
            If Len(Rid) > 0 Then    'This is a response to a packet
                ProcessResponse(Rid, Packet)
            Else 'Event
                ProcessEvent(Packet)
            End If
            Exit Sub
ErrorHandler:
            DealErrorSvr(Err.Description & "  @  Federation.OnReceive")
            Resume Next
        End Sub

        Public Sub ProcessResponse(ByVal sResponseId As String, ByVal Packet As dbPacket)
            Dim Reply As New dbResult(Packet), EntityId As String, Md5 As String
            On Error GoTo ErrorHandler

            Select Case UCase(sResponseId)
                Case "GETSESSIONID"
                    m_SessionId = CType(Packet.Value("SessionId"), String)
                    Md5 = EncodeHash(UCase("Federation:SVC:" & m_SessionId))
                    Send("<Packet><Command>LoginService</Command><Application>Federation</Application>" & _
                               "<RequestId>LoginService</RequestId><Password>" & Md5 & "</Password><Transport>Federation 2.6</Transport></Packet>")

                Case "LOGINSERVICE"
                    'Check for errors (must happen first since the initial state may be an error during login)
                    If Not Reply.Success Then
                        Queue.QuickSet("FEDERATION", Id, New dbValues("Information=" & QT("Failed", False, "", "") & ": " & Reply.ErrorText))
                        Exit Sub
                    End If
                    'Get the id of the other system and domain if we don't have it (otherwise console of either side looks wrong
                    If Len(Me.Packet.Value("ForeignId")) = 0 OrElse Len(Me.Packet.Value("Domain")) = 0 Then
                        Send("<Packet><Entity>SystemPage</Entity><Command>Get</Command><RequestId>GetDomain</RequestId>" & _
                                "<Filter><Id>FEDERATION</Id></Filter></Packet>")
                        Exit Sub
                    End If

                    'Try to reserve a federation license (only valid ones will continue)
                    Send("<Packet><Command>RequestResource</Command><RequestId>Validate1</RequestId><Resource>FED</Resource></Packet>")
                    Exit Sub

                Case "GETDOMAIN" 'System information request
                    EntityId = Reply.FirstEntity.Id
                    If Len(EntityId) = 0 Then
                        Queue.QuickSet("FEDERATION", Me.Id, New dbValues("Information=" & QT("Failed", False, "", "") & ": " & QT("Not ready", False, "", "")))
                        Exit Sub
                    Else
                        ' Make sure that it is active
                        If Not IsTrue(CType(Reply.FirstEntity.Value("Active"), String)) Then
                            Queue.QuickSet("FEDERATION", Me.Id, New dbValues("Information=" & QT("Failed", False, "", "") & ": " & QT("Not active", False, "", "")))
                            Exit Sub
                        Else
                            'Store the id and domain of the other system
                            Queue.QuickSet("FEDERATION", Me.Id, New dbValues("ForeignId=" & Reply.FirstEntity.Value("EnterpriseId") & _
                                ",Domain=" & Replace(CType(Reply.FirstEntity.Value("Domain"), String), ",", "")))
                        End If
                    End If

                    'Try to reserve a federation license (only valid ones will continue)
                    Send("<Packet><Command>RequestResource</Command><RequestId>Validate1</RequestId><Resource>FED</Resource></Packet>")
                    Exit Sub

                Case "VALIDATE1"
                    If Not Reply.Success Then
                        Queue.QuickSet("FEDERATION", Me.Id, New dbValues("Information=" & QT("Failed", False, "", "") & ": " & QT("There are no '<1>' licenses available.", False, "Federation", "")))
                        Exit Sub
                    End If
                    'Check if the other system also has a federation record
                    Send("<Packet><Entity>Federation</Entity><Command>Get</Command><RequestId>Validate2</RequestId><Filter>" & _
                                "<ForeignId>" & gEnterpriseId & "</ForeignId></Filter></Packet>")
                    Exit Sub

                Case "VALIDATE2"
                    EntityId = Reply.FirstEntity.Id
                    If Len(EntityId) = 0 Then
                        Queue.QuickSet("FEDERATION", Me.Id, New dbValues("Information=" & QT("Pending", False, "", "") & ": " & _
                                       QT("Waiting for other party", False, "", "")))
                        'If it doesn't exist then send a request to the other server
                        'We do not check the "Active" state since we also need to handle that if the other party controls us
                        Send("<Packet><Entity>Federation</Entity><Command>Create</Command><RequestId>Validate3</RequestId><Values>" & _
                                "<Mode>Request</Mode>" & _
                                "<ForeignId>" & gEnterpriseId & "</ForeignId>" & _
                                "<Domain>" & entFederation("Domain") & "</Domain>" & _
                                "<Port>" & gBaseTcp & "</Port></Values></Packet>")
                        Exit Sub
                    End If

                    'Make sure that it is trusted or other private federation is offline
                    If IsFalse(CType(Reply.FirstEntity.Value("Trusted"), String)) Then
                        Queue.QuickSet("FEDERATION", Me.Id, New dbValues("Information=" & QT("Pending", False, "", "") & ": " & _
                                       QT("Waiting for other party", False, "", "")))
                        Exit Sub
                    End If

                    'Now monitor all Equipment, Devices and Messages to us
                    Send("<Packet><Entity>Equipment</Entity><Command>Monitor</Command><MonitorId>FedEquipments</MonitorId><RequestId>Equipments</RequestId><SendValues /><Filter>" & _
                                "<ClassType>EP</ClassType></Filter></Packet>")
                    Send("<Packet><Entity>Device</Entity><Command>Monitor</Command><MonitorId>FedDevices</MonitorId><RequestId>Devices</RequestId><SendValues /><Filter>" & _
                                "<ClassType>DE</ClassType><ClassType>DA</ClassType></Filter></Packet>")
                    Send("<Packet><Entity>Message</Entity><Command>Monitor</Command><MonitorId>FedMessages</MonitorId><RequestId>Messages</RequestId><Filter>" & _
                                "<UserId>" & gEnterpriseId & "</UserId></Filter></Packet>")
                    Exit Sub

                Case "VALIDATE3"
                    If Not Reply.Success Then
                        Queue.QuickSet("FEDERATION", Me.Id, New dbValues("Information=" & QT("Failed", False, "", "") & ": " & Reply.DebugOutput))
                    End If
                    Exit Sub

                Case "EQUIPMENTS", "DEVICES"
                    Dim Def As defBase, QMessage As New QueueMessage, Entity As dbPacket
                    Def = IIf(UCase(sResponseId) = "EQUIPMENTS", gDefEquipment, gDefDevice)
                    For Each Entity In Packet.SubPacket("Entities").SubPackets
                        'Skip entities that are remote on the other system
                        If IsTrue(CType(Entity.Value("Remote"), String)) Then Continue For
                        QMessage.Packet.Value("CanCreate") = "1"
                        QMessage.Packet.Value("Filter\Id") = Entity.Id
                        QMessage.SubPacket("Values") = Entity 'Copy the subpacket into Values
                        QMessage.Packet.Value("Values\Remote") = "1"
                        QMessage.Packet.Value("Values\EnterpriseId") = Id
                        Def.ProcessSet(QMessage)
                    Next

                Case "MESSAGES" 'We are only keeping actively updated messages maintained by our System
                    Ready = (UCase(Packet.Value("Result")) = "SUCCESS")
                    Queue.QuickSet("FEDERATION", Me.Id, New dbValues("Information=Ready"))
                    Exit Sub
            End Select

            Exit Sub
ErrorHandler:
            DealErrorSvr(Err.Description & "  @  Federation.ProcessResponse")
            Resume Next
        End Sub

        Public Sub ProcessEvent(ByVal Packet As dbPacket)
            Dim Destination As String, sEvent As String, Entity As dbPacket, Def As defBase, QMessage As QueueMessage
            Dim GetResponse As Response
            On Error GoTo ErrorHandler

            Select Case UCase(Packet.Value("MonitorId"))
                Case "FEDMESSAGES"
                    'Messages EVENT from Other GATEWAY
                    Entity = Packet("Values", True)

                    'Make sure that all messages passed across have the ReplyAddress of the sending Enterprise
                    Destination = CType(Entity.Value("Destination"), String)
                    sEvent = Packet.Value("Event")

                    If sEvent = "INITIAL" Or sEvent = "ADD" Then
                        'Strip the domain from the destination and add the domain of the sender to the reply address
                        Destination = Left(Destination, InStr(Destination & "@", "@") - 1)
                        Entity.Value("Destination") = Destination
                        Entity.Value("UserId") = ""
                        Entity.Value("CreateUserId") = Id
                        Entity.Value("ReplyAddress") = Entity.Value("ReplyAddress") & "@" & Domain

                        gDefMessage.SendMessage(Destination, Entity, "")
                    End If
                    Exit Select

                Case "FEDEQUIPMENTS", "FEDDEVICES"
                    If UCase(Packet.Value("MonitorId")) = "FEDEQUIPMENTS" Then
                        Def = gDefEquipment
                    Else
                        Def = gDefDevice
                        'Not all vendors understand that when TX=0 and RX=0 that it sends through state and contact state
                        'Instead it gets a partial packet - in this case correct the packet before it gets uploaded
                        'Must correct the whole array of values since one may be legit while the others have been omitted
                        Packet.Value("Values\DirectionState", True) = Packet.Value("Values\DirectionState")
                        Packet.Value("Values\ContactState", True) = Packet.Value("Values\ContactState")
                        Packet.Value("Values\DDI", True) = Packet.Value("Values\DDI")
                    End If
                    QMessage = New QueueMessage
                    'Fix assignments and put the correct remote flag
                    If IsTrue(CType(Packet.Value("Values\Remote"), String)) Then Exit Sub
                    'Must force remote to local only when entity is created from federation link
                    Select Case UCase(Packet.Value("Event"))
                        Case "ADD", "UPDATE"
                            QMessage.Packet.Value("CanCreate") = "1"
                            QMessage.Packet.Value("Filter\Id") = Packet.Id
                            QMessage.SubPacket("Values") = Packet("Values")
                            QMessage.Packet.Value("Values\Remote") = "1"
                            QMessage.Packet.Value("Values\EnterpriseId") = Id
                            Def.ProcessSet(QMessage)

                        Case "REMOVE"
                            QMessage.Packet.Value("Filter\Id") = Packet.Id
                            GetResponse = Def.ProcessGet(QMessage)
                            'Only remove if it is remote
                            If IsTrue(CType(GetResponse.Packet.Value("Entities\#1\Remote"), String)) Then
                                Def.ProcessDelete(QMessage)
                            End If
                    End Select

            End Select
            Exit Sub
ErrorHandler:
            DealErrorSvr(Err.Description & "  @  Federation.ProcessEvent")
            Resume Next
        End Sub

        Friend Overrides Sub OnClose()
            Dim bReallyDisconnected As Boolean
            On Error GoTo ErrorHandler
            bReallyDisconnected = HqSession IsNot Nothing
            If bReallyDisconnected And HqGateway Then
                HqSession.OnClose()
            End If
            Queue.QuickSet("FEDERATION", Id, New dbValues("Information=Disconnected"))
            Exit Sub
ErrorHandler:
            DealErrorSvr(Err.Description & "  @  Federation.OnClose")
            Resume Next
        End Sub

        'Interface to other parties to link peer to self  OK
        Public Sub MonitorPeer(ByVal sId As String, ByVal sShortName As String)
            Dim Packet As dbPacket
            On Error GoTo ErrorHandler

            Packet = StringToPacket("<Packet><Entity>Peer</Entity><Command>Monitor</Command></Packet>")
            Packet.Value("MonitorId") = "Peer:" & sId
            Packet.Value("ShortName") = Left(sShortName, InStr(sShortName & "@", "@") - 1)
            Send(Packet.OuterXml)
            Exit Sub
ErrorHandler:
            DealErrorSvr(Err.Description & "  @  Federation.MonitorPeer")
            Resume Next
        End Sub

    End Class

End Module
