Imports System.Threading

''' <summary>
''' The other half of defSession: the dispatcher of the Session commands (those that are not Get, Set, Create,
''' Delete, Monitor, Count or Host).
''' </summary>
Partial Class defSession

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

End Class
