Imports UCClient
Imports Microsoft.Rtc.Signaling

''' <summary>
''' The SIP side of the gateway: listens for the Lync/OCS front end on the OCS page's TcpPort (and TlsPort with
''' its certificate), wraps each party's session in an ocsSession, and sends CSTA events to the sessions that
''' monitor a device.
''' </summary>
Module Signalling
    Public Sessions As New List(Of ocsSession)
    Private m_Listeners As New List(Of SignalingListener)

    Public Sub InitializeGateway()
        On Error GoTo eh
        UninitializeGateway()

        Dim iTcpPort As Integer = Val(gConfig.Value("TcpPort", GetSetting("Machine\TcpPort", "0")))
        Dim iTlsPort As Integer = Val(gConfig.Value("TlsPort", GetSetting("Machine\TlsPort", "0")))
        If iTcpPort > 0 Then StartListener(iTcpPort, Nothing)
        If iTlsPort > 0 Then StartListener(iTlsPort, GetLocalCertificate(gConfig.Value("CertificateId", "")))
        Exit Sub
eh:
        DealError(Err.Description & "  @  Signalling.InitializeGateway")
        Resume Next
    End Sub

    Private Sub StartListener(iPort As Integer, oCertificate As System.Security.Cryptography.X509Certificates.X509Certificate2)
        On Error GoTo eh
        Dim l As New SignalingListener(iPort, oCertificate)
        AddHandler l.SessionReceived, AddressOf Listener_SessionReceived
        l.Start()
        SyncLock m_Listeners
            m_Listeners.Add(l)
        End SyncLock
        SendText("Listening on port " & iPort & IIf(oCertificate Is Nothing, "", " (TLS)"))
        Exit Sub
eh:
        SendText("Cannot listen on port " & iPort & ": " & Err.Description)
    End Sub

    Private Sub Listener_SessionReceived(sender As Object, e As SessionReceivedEventArgs)
        On Error GoTo eh
        Dim s As New ocsSession(e.Session)
        SyncLock Sessions
            Sessions.Add(s)
        End SyncLock
        ListAdd("Session: " & e.Session.RemoteParticipant.Uri)
        e.Session.Accept()
        Exit Sub
eh:
        DealError(Err.Description & "  @  Signalling.Listener_SessionReceived")
        Resume Next
    End Sub

    Public Sub UninitializeGateway()
        On Error GoTo eh
        SyncLock m_Listeners
            For Each l As SignalingListener In m_Listeners
                l.Stop()
            Next
            m_Listeners.Clear()
        End SyncLock
        For Each s As ocsSession In CurrentSessions()
            s.Terminate()
        Next
        SyncLock Sessions
            Sessions.Clear()
        End SyncLock
        Exit Sub
eh:
        DealError(Err.Description & "  @  Signalling.UninitializeGateway")
        Resume Next
    End Sub

    Private Function CurrentSessions() As List(Of ocsSession)
        SyncLock Sessions
            Sessions.RemoveAll(Function(s) s.Disconnected)
            Return New List(Of ocsSession)(Sessions)
        End SyncLock
    End Function

    ''' <summary>Sends the event's XML to every session that monitors the device.</summary>
    Public Sub RaiseConnEvent(sDevice As String, xPacket As dbPacket)
        On Error GoTo eh
        For Each s As ocsSession In CurrentSessions()
            If InStr("," & s.Devices, "," & sDevice & ",") > 0 Then s.SendInfoMessage(xPacket.OuterXml)
        Next
        Exit Sub
eh:
        DealError(Err.Description & "  @  Signalling.RaiseConnEvent")
        Resume Next
    End Sub

    ''' <summary>As RaiseConnEvent, a moment later on another thread, so that the answer to the request goes first.</summary>
    Public Sub RaiseAsyncEvent(sDevice As String, xPacket As dbPacket)
        System.Threading.ThreadPool.QueueUserWorkItem(
            Sub()
                System.Threading.Thread.Sleep(20)
                RaiseConnEvent(sDevice, xPacket)
            End Sub)
    End Sub
End Module
