''' <summary>
''' Resolves a peer by short name and answers with its class-qualified id and display name. For a
''' REQUEST command it also forwards a message packet to that peer. Users are searched before
''' devices. Monitor messages go straight to the base class. Each method's error handler logs the
''' error with its location and resumes at the next statement.
''' </summary>
Friend Class defPeer
    Inherits defBase
    Public Sub New()
    End Sub
    '------------------------------------------------------------------------------------------------------------------------ MONITOR
    Public Overrides Function ProcessMonitor(ByRef Msg As QueueMessage) As Response
        ' The jump to L1 skips the handler on normal entry, so any runtime error is logged and
        ' execution continues after the statement that failed.
        On Error GoTo L0
        GoTo L1
L0:
        DealErrorSvr(Err.Description & "  @  defPeer.ProcessMonitor")
        Resume Next
L1:

        Return MyBase.ProcessMonitor(Msg)

    End Function
    '------------------------------------------------------------------------------------------------------------------------ OTHER
    Public Overrides Function ProcessOther(ByRef Msg As QueueMessage) As Response
        On Error GoTo L0
        GoTo L1
L0:
        DealErrorSvr(Err.Description & "  @  defPeer.ProcessOther")
        Resume Next
L1:

        Dim oEntity As dbEntity
        Dim oReply As New dbPacket
        Dim ShortName As String = Msg("ShortName")
        Dim ClassType As String = "USER"
        Dim Packet As dbPacket

        If Len(ShortName) = 0 Then Return New Response("FAILURE", "MISSINGPARAMETER")

        ' A user match wins over a device with the same short name; for example, "abc" matching
        ' only a device yields Id "DEVICE:" followed by the device's Id.
        oEntity = gDefUser.GetEntity("ShortName", ShortName, "", "")
        If oEntity Is Nothing Then
            ClassType = "DEVICE"
            oEntity = gDefDevice.GetEntity("ShortName", ShortName, "", "")
        End If
        If oEntity Is Nothing Then Return New Response("FAILURE", "NOENTITY")

        oReply.Value("Id") = ClassType & ":" & oEntity.Id
        oReply.Value("Name") = oEntity("Name")

        ' QUERY only returns the reply built above, and REQUEST returns the same reply after
        ' sending. Commands are matched case-insensitively.
        Select Case UCase(Msg("Command", "", True))
            Case "QUERY"
            Case "REQUEST"
                Packet = New dbPacket
                Packet.Value("ClassType") = "MP"
                Packet.Value("Body") = Msg("Message")
                Packet.Value("ReplyAddress") = Msg("ReplyAddress")
                Packet.Value("ReplyName") = Msg("ReplyName")
                ' If the send fails, NODESTINATION is returned in place of the reply.
                If Not gDefMessage.SendMessage(oEntity("ShortName"), Packet, "") Then Return New Response("FAILURE", "NODESTINATION")

            Case Else
                Return New Response("FAILURE", "COMMANDNOTSUPPORTED")
        End Select


        Return New Response("SUCCESS", oReply)

    End Function
End Class
