Imports System.Threading

''' <summary>
''' The other half of defSession: the dispatcher of the Session commands (those that are not Get, Set, Create,
''' Delete, Monitor, Count or Host).
''' </summary>
Partial Class defSession
    Private Shared OnlineTimer As Timer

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

End Class
