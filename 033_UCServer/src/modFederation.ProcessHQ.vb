Partial Module modFederation

    ''' <summary>The other half of Federation: on an HQ link the packets are those of the local session HqSession.</summary>
    Partial Public Class Federation

        Public Sub ProcessHQ(ByVal Packet As dbPacket)
            On Error GoTo ErrorHandler
            If HqSession Is Nothing Then
                HqSession = New ServerTcpSession(m_Socket, False)
                HqSession.m_Session("Application") = "Online services"
            End If
            HqSession.OnReceive(Packet)
            Exit Sub
ErrorHandler:
            DealErrorSvr(Err.Description & "  @  Federation.ProcessHQ")
            Resume Next
        End Sub

    End Class

End Module
