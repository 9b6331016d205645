Imports System.Threading

''' <summary>
''' The other half of defSession: the dispatcher of the Session commands (those that are not Get, Set, Create,
''' Delete, Monitor, Count or Host).
''' </summary>
Partial Class defSession
    Private Shared OnlineTimer As Timer

    ''' <summary>A session is made by its connection: a Create that names no entity (041's licence page) makes none.</summary>
    Public Overrides Function ProcessCreate(ByRef Msg As QueueMessage) As Response
        Return New Response("FAILURE", "COMMANDNOTSUPPORTED")
    End Function

    Public Overrides Function ProcessOther(ByRef Msg As QueueMessage) As Response
        On Error GoTo ErrorHandler
        GoTo Body
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  defSession.ProcessOther")
        Resume Next
Body:
        Dim oPacket As New dbPacket("Packet")
        Select Case UCase(Msg("Command"))
            Case "GETID"
                oPacket.Value("SessionId") = Msg.SessionId
                Return New Response("SUCCESS", oPacket)
            Case "LOGIN", "LOGINNT", "LOGINSERVICE"
                Return Login(Msg)
            Case "PING"
                Return New Response("SUCCESS")
            Case "REQUESTRESOURCE"
                Return RequestResource(Msg)
            Case "RELEASERESOURCE"
                Return ReleaseResource(Msg.SessionId, UCase(Msg("Computer")), UCase(Msg("Resource")))
            Case "DEBUG"
                Return Debug(Msg)
            Case "MONITOREND"
                MonitorEnd(Msg)
                Return New Response("SUCCESS")
            Case "GETPOLICY"
                Return GetPolicy(Msg)
            Case "TEXTINIT", "TEXTCOMMAND"
                Return TextCommands.ProcessTextCommand(Msg)
            Case "INITDB"
                Database.InitDb()
                Database.InitDbVars()
                InitEntities()
                ReloadFederations()
                ' The ONLINE system page is looked at now and then: its Active flag turns the relay on or off
                OnlineTimer = New Timer(AddressOf OnlineCheck, Nothing, 0, 10000)
                Return Nothing
            Case "JOINCALLS"
                Return JoinCalls(Msg)
            Case "SEARCHLOCATION"
                Return SearchLocation(Msg)
            Case "GETSERVERHEALTH"
                Return GetServerHealth(Msg)
            Case "GETDATABASESIZE"
                Return GetDatabaseSize(Msg)
            Case "GETPBXDATA"
                oPacket.Append(GetPBXData(Msg("PBX")))
                Return New Response("SUCCESS", oPacket)
            Case "GETLOCATIONS"
                ' The locations (area and country of each equipment's LocationAreaId) looked up so far: Loc<id> entries
                oPacket.Append(Areas.gLocations.Clone("Locations"))
                Return New Response("SUCCESS", oPacket)
            Case "GETCALL"
                Return GetCall(Msg("CallId", ""))
            Case "STARTSERVICE", "STOPSERVICE"
                Return ServiceCommand(Msg)
            Case "RESET"
                ' Reset ends a session: its link is closed, as a refused link is, and its OnClose takes it from the list
                Dim oReset As dbEntity = GetEntity(Msg("Id", ""))
                If oReset Is Nothing OrElse oReset.HostSession Is Nothing OrElse oReset.HostSession.m_Socket Is Nothing Then Return New Response("FAILURE", "NOENTITY")
                oReset.HostSession.m_Socket.Close()
                Return New Response("SUCCESS")
            Case "UPLOADFILE"
                ' Files are kept in the server's Files folder; a photo gets a name of its own so users' photos don't clash
                oPacket.Value("Filename") = IIf(IsTrue(Msg("Photo")), Common.GetGuid(False) & IO.Path.GetExtension(Msg("Name", "")), Common.FileEnd(Msg("Name", "")))
                IO.Directory.CreateDirectory(gCurrPath & "Files")
                IO.File.WriteAllBytes(gCurrPath & "Files\" & oPacket.Value("Filename"), Convert.FromBase64String(Msg("Data", "")))
                Return New Response("SUCCESS", oPacket)
            Case "DOWNLOADFILE"
                Dim sFile As String = gCurrPath & "Files\" & Common.FileEnd(Msg("File", ""))
                If Not Common.Exist(sFile) Then Return New Response("FAILURE", "NOENTITY")
                oPacket.Value("Data") = Convert.ToBase64String(IO.File.ReadAllBytes(sFile))
                Return New Response("SUCCESS", oPacket)
        End Select
        Return MyBase.ProcessOther(Msg)
    End Function

    ''' <summary>
    ''' Debug: a Session monitor (MonitorId, Filter) that also gets each request and response of the sessions it takes
    ''' (ServerTcpSession.DebugCheck); those sessions are marked Debug, which the monitor gets as their Update.
    ''' </summary>
    Private Function Debug(ByVal Msg As QueueMessage) As Response
        Dim oResponse As Response = ProcessMonitor(Msg)
        SyncLock Monitors
            For Each oMon As Monitor In Monitors
                If oMon.Id = oResponse.Packet.Value("MonitorId") AndAlso oMon.HostSession Is Msg.m_TcpSession Then oMon.Debug = True
            Next
        End SyncLock
        Dim oSet As New QueueMessage(New dbPacket("Packet"), Msg.m_TcpSession)
        oSet.SubPacket("Filter") = Msg.SubPacket("Filter", True)
        oSet.Packet.Value("Values\Debug") = "1"
        ProcessSet(oSet)
        Return oResponse
    End Function

    ''' <summary>GetCall: the ended call (CallHistory) with its parties' contacts, and its legs (ConnectionHistory) as Connections.</summary>
    Private Function GetCall(ByVal sCallId As String) As Response
        Dim oGet As New QueueMessage("<Packet><Fields><All/><CallerContact><Name/><ClassType/></CallerContact><CalledContact><Name/><ClassType/></CalledContact></Fields></Packet>")
        oGet.Packet.Value("Filter\Id", True) = sCallId
        Dim oCall As dbPacket = gDefCallHistory.ProcessGet(oGet).Packet.SubPacket("Entities", True).SubPackets.Cast(Of dbPacket)().FirstOrDefault()
        If oCall Is Nothing Then Return New Response("FAILURE", "NOENTITY")
        oGet = New QueueMessage("<Packet><Fields><All/></Fields><Sort><Start/></Sort></Packet>")
        oGet.Packet.Value("Filter\CallHistoryId", True) = sCallId
        oCall.Append(gDefConnectionHistory.ProcessGet(oGet).Packet.SubPacket("Entities", True).Clone("Connections"))
        Dim oPacket As New dbPacket("Packet")
        oPacket.Append(oCall.Clone("Call"))
        Return New Response("SUCCESS", oPacket)
    End Function

    ''' <summary>
    ''' StartService/StopService: the service of this machine that Service names, or, where Service is an equipment's Id
    ''' (041's wizard), the one that hosts it: its Service, else the telephony service (038) for a PBX not hosted yet.
    ''' </summary>
    Private Function ServiceCommand(ByVal Msg As QueueMessage) As Response
        Try
            Dim oEquipment As dbEntity = gDefEquipment.GetEntity(Msg("Service", ""))
            Dim oService As New ServiceProcess.ServiceController(If(oEquipment Is Nothing, Msg("Service", ""), If(Len(oEquipment("Service")) > 0, oEquipment("Service"), "UCTELEPHONY")))
            If UCase(Msg("Command")) = "STARTSERVICE" Then oService.Start() Else oService.Stop()
            Return New Response("SUCCESS")
        Catch ex As Exception
            Return New Response("FAILURE", "NOTAVAILABLE", ex.Message)
        End Try
    End Function

End Class
