' Implements the equipment interface for a CSTA telephony link that takes connections over TCP and
' UDP on one configured port and routes commands to per-device session objects. Initialize stores
' the configuration and the global instance; Connect then reads settings, starts the TCP listener,
' the UDP receiver and a keep-alive worker, and resets the device list. UDP datagrams go through
' ReceiveText, which splits a text header from an XML body and passes both to ProcessCsta under a
' shared lock. Client commands look up a uaCstaDevice by user id or device and delegate to it.
' Disconnect sets m_Quit, closes both sockets and terminates every device.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Threading
Imports System.Text
Imports System.Math

Imports System.Net
Imports System.Net.Sockets
Imports System.Web
Imports System.Xml
Imports UCClient
Imports UCClient.Telephony
Partial Public Class Equipment
    Implements UCClient.Interfaces.IEquipment

    ''' <summary>
    ''' Writes one timestamped line to a per-device log file, and only when the debug level is 3 or
    ''' higher. m_DebugDir is set only by the DebugMode setter, so that must run first.
    ''' </summary>
    Public Sub DebugOutput(ByVal sDevice As String, ByVal sText As String)
        On Error GoTo ErrorHandler
        If m_Debug >= 3 Then
            ' From here on, failures to build the path, delete or write are skipped silently, so
            ' logging can never raise into the caller.
            On Error Resume Next
            ' Characters that are awkward in file names are replaced; for example "sip:100@host"
            ' becomes "Devsip_100_host.txt" in the log directory.
            Dim sDiagFile As String = m_DebugDir & "Dev" & Replace(Replace(Replace(Replace(sDevice, "/", "_"), "*", "-"), "@", "_"), ":", "_") & ".txt"
            ' A log file above 10,000,000 bytes is deleted, so the next write starts it again from
            ' empty instead of letting it grow without limit.
            If File.Exists(sDiagFile) AndAlso FileLen(sDiagFile) > 10000000 Then
                Kill(sDiagFile)
            End If
            My.Computer.FileSystem.WriteAllText(sDiagFile, Now.ToString & "  " & sText & vbCrLf, True)
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & " @ Equipment.DebugOutput")
        Resume Next
    End Sub
    Public Property DebugMode() As Integer Implements UCClient.Interfaces.IEquipment.DebugMode
        Get
            Return m_Debug
        End Get
        Set(ByVal value As Integer)
            m_Debug = value
            ' Logs go to a Log folder under the application directory, and the path keeps its
            ' trailing backslash for DebugOutput to join file names onto.
            m_DebugDir = My.Application.Info.DirectoryPath & "\Log\"
            ' A failure to create the folder is ignored; later writes then fail quietly inside
            ' DebugOutput.
            On Error Resume Next
            My.Computer.FileSystem.CreateDirectory(m_DebugDir)
        End Set
    End Property

    ''' <summary>
    ''' Shows the modal configuration form, which works on ConfigTemp, and returns whatever
    ''' ConfigTemp holds after the dialog closes.
    ''' </summary>
    Public Function Configure(ByVal Config As dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Configure
        On Error GoTo ErrorHandler

        Dim frmTmp As New frmConfig
        ConfigTemp = Config
        frmTmp.ShowDialog()
        frmTmp.Dispose()
        Return New dbResult("SUCCESS", ConfigTemp)

ErrorHandler:
        DealError(Err.Description & " @ Configure")
        Resume Next
    End Function

    ''' <summary>
    ''' Needs Initialize to have run first, because every setting here is read from m_Config.
    ''' </summary>
    Public Function Connect() As dbResult Implements UCClient.Interfaces.IEquipment.Connect

        Dim sErr As String = ""
        On Error GoTo ErrorHandler

        ' The port falls back to the current m_Port when not configured, and the same number is
        ' used for both TCP and UDP below.
        m_Port = Val(m_Config.Value("Port", m_Port))
        m_Trunk = m_Config.Value("TrunkAccess")
        m_Password = m_Config.Value("Password")

        ' Trunk length defaults to 2 when absent; Val turns non-numeric text into 0.
        m_TrunkLength = Val(m_Config.Value("TrunkLength", "2"))
        m_AutoCreate = IsTrue(m_Config.Value("AutoCreate"))
        m_IsNfon = UCase(m_Config.Value("PbxFullType", "")) = "NFON"
        m_Mirage = Val(m_Config.Value("Mirage"))
        m_IncludeTenantInId = IsTrue(m_Config.Value("IncludeTenantInId", "0"))

        m_aTcpListen = New TcpListener(IPAddress.Any, m_Port)
        m_aTcpListen.Start()
        ' Each accept callback arms the next accept, so this one call keeps the listener accepting
        ' until it is stopped.
        m_aTcpListen.BeginAcceptSocket(AddressOf DoAcceptSocketCallback, m_aTcpListen)

        m_UDP = New UdpClient(m_Port)
        m_UDP.BeginReceive(AddressOf asyncReceiveUdpData, m_UDP)

        ' Slot 0 is never used; each loop over m_Devices starts at index 1, so this leaves an
        ' empty device list.
        ReDim m_Devices(0)

        ' m_Quit must be cleared before the keep-alive worker starts, or its loop would exit at
        ' once.
        m_Quit = False
        ThreadPool.QueueUserWorkItem(AddressOf KeepAlive_Worker, Nothing)

        PostEquipmentInformation("Connected")
        PostEquipmentState("CONNECTED")


        Return New dbResult("SUCCESS")

        Exit Function

ErrorHandler:
        sErr = Err.Description
        DealError(sErr & " @ Connect")
        ' Any error during start-up stops the listener so the port is released, and the error text
        ' comes back in a FAILURE result.
        If m_aTcpListen IsNot Nothing Then m_aTcpListen.Stop()
        Return New dbResult("FAILURE", sErr)

    End Function

    ''' <summary>
    ''' Wraps each accepted socket in a CstaEndpoint and arms the next accept.
    ''' </summary>
    Public Sub DoAcceptSocketCallback(ByVal ar As IAsyncResult)
        On Error GoTo ErrorHandler
        Dim sErr As String = ""
        Dim aListener As TcpListener
        Dim aEndPoint As CstaEndpoint
        aListener = CType(ar.AsyncState, TcpListener)

        ' An error while ending the accept or building the endpoint is skipped so that the accept
        ' below is still re-armed.
        On Error Resume Next
        aEndPoint = New CstaEndpoint(aListener.EndAcceptSocket(ar))

        On Error GoTo ErrorHandler
        aListener.BeginAcceptSocket(AddressOf DoAcceptSocketCallback, aListener)

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  DoAcceptSocketCallback")
        Resume Next
    End Sub
    ''' <summary>
    ''' Completes one UDP receive, re-arms the next receive, and passes the datagram as UTF-8 text
    ''' to ReceiveText. The error handler sets bError and resumes, so each step checks bError to see
    ''' whether the line before it raised.
    ''' </summary>
    Public Sub asyncReceiveUdpData(ByVal Result As IAsyncResult)
        Dim bError As Boolean = False
        On Error GoTo SkipError
        Dim udpreceiveBuf As [Byte]()
        Dim ServerEp As System.Net.IPEndPoint
        Dim aUdp As UdpClient
        Dim sText As String = Nothing
        ServerEp = Nothing
        aUdp = DirectCast(Result.AsyncState, UdpClient)
        If Not (aUdp Is Nothing) Then

            ' If EndReceive raises, such as after Disconnect closes the socket, the handler sets
            ' bError, which is captured here as a read error.
            udpreceiveBuf = aUdp.EndReceive(Result, ServerEp)
            Dim bReadError As Boolean = bError
            bError = False
            If bReadError Then DealError("Connection reset  @  ReceiveUdpData")
            ' After a read error during shutdown no new receive is armed, which ends the receive
            ' chain.
            If bReadError AndAlso m_Quit Then Exit Sub
            m_UDP.BeginReceive(AddressOf asyncReceiveUdpData, m_UDP)
            ' bError is set by the handler if the re-arm raised. One more re-arm is
            ' tried, and RESTARTING is reported only if that also fails.
            If bError Then
                bError = False
                m_UDP.BeginReceive(AddressOf asyncReceiveUdpData, m_UDP)
                If bError Then
                    DealError("Connection restarted  @  ReceiveUdpData")
                    PostEquipmentState("RESTARTING")
                End If
            End If
            ' On a read error there is no buffer to decode, so the datagram is dropped after the
            ' re-arm attempt.
            If bReadError Then Exit Sub
            sText = Encoding.UTF8.GetString(udpreceiveBuf, 0, udpreceiveBuf.Length)

        End If

        ' This threshold is above 3, stricter than the level-3 check in DebugOutput.
        If gEquipment.m_Debug > 3 Then DiagnosticsOutputDev(ServerEp, "UDP" & vbTab & sText)
        ReceiveText(sText, ServerEp)

        Exit Sub
SkipError:
        bError = True
        DealError(Err.Description & "  @  asyncReceiveUdpData")
        Resume Next

    End Sub
    ''' <summary>
    ''' Splits a message into a text header and an XML body, fills oHeader with the command and the
    ''' "Name: value" lines, and hands both to ProcessCsta. The SyncLock runs only one message at a
    ''' time.
    ''' </summary>
    Public Sub ReceiveText(ByVal sText As String, ByVal Ep As Net.IPEndPoint)
        On Error GoTo ErrorHandler

        Dim sParam As String, oHeader As New dbPacket("Header")

        Dim oPacket As dbPacket, sXML As String

        SyncLock mrSync

            ' Appending the marker makes InStr always find it; with no XML it matches past the
            ' end, so sXML is empty and the whole text stays as header.
            sXML = Mid(sText, InStr(sText & "<?xml", "<?xml", CompareMethod.Text))
            oPacket = GetPacket(sXML)

            sText = Left(sText, InStr(sText & "<?xml", "<?xml", CompareMethod.Text) - 1)

            ' For "NOTIFY x SIP/2.0" plus CRLF, Command is "NOTIFY" and CommandFull is the whole
            ' first line up to the CR.
            oHeader.Value("Command") = Left(sText, InStr(sText & " ", " ", CompareMethod.Text) - 1)
            oHeader.Value("CommandFull") = Left(sText, InStr(sText & vbCr, vbCr, vbTextCompare) - 1)

            ' The +2 skips a CR LF pair, so header lines are expected to end in CRLF.
            sText = Trim(Mid(sText, InStr(sText & vbCr, vbCr, CompareMethod.Text) + 2))
            Do While Len(sText) > 0
                ' A line starting with a colon gives an empty name; it is skipped by the step
                ' below, which moves on to the next line.
                sParam = Left(sText, InStr(sText & ":", ":", CompareMethod.Text) - 1)
                If Len(sParam) > 0 Then
                    sText = Mid(sText, InStr(sText & ":", ":", CompareMethod.Text) + 1)
                    oHeader.Value(sParam) = Trim(Left(sText, InStr(sText & vbCr, vbCr, vbTextCompare) - 1))
                End If
                sText = Mid(sText, InStr(sText & vbCr, vbCr, vbTextCompare) + 2)
            Loop
            ProcessCsta(Ep, oHeader, oPacket)
        End SyncLock
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  ReceiveText")
        Resume Next
    End Sub
    ''' <summary>
    ''' Parses XML text into a dbPacket built from the last top-level node, which is the root
    ''' element after any prolog. Empty input, a parse failure or a non-element result give an empty
    ''' dbPacket, since errors are resumed and fall through to the final return.
    ''' </summary>
    Public Function GetPacket(ByVal sXml As String)
        On Error Resume Next


        If Len(sXml) > 0 Then

            Dim Document As XmlDocument = New XmlDocument()
            ' With no resolver, external entities and DTDs are not fetched while loading.
            Document.XmlResolver = Nothing
            Document.LoadXml(sXml)
            Document.PreserveWhitespace = False

            If Document Is Nothing OrElse Len(Document.OuterXml) = 0 OrElse Left(Document.LastChild.OuterXml, 2) = "<?" Then
                DealError("GetPacket error: " & sXml)
            End If
            ' The node is imported into XmlHelper.gxDoc so that every packet's element belongs to
            ' that one shared document.
            Dim aNode As XmlNode = XmlHelper.gxDoc.ImportNode(Document.LastChild, True)
            If TypeOf aNode Is XmlElement Then
                Return New dbPacket(CType(aNode, System.Xml.XmlElement))
            Else
                DealError("GetPacket error2: " & sXml)
            End If
        End If


        Return New dbPacket()

    End Function
    ''' <summary>
    ''' Runs on a pool thread and calls KeepAlive on each device until m_Quit is set. The device
    ''' count is read again on each pass, so devices added meanwhile join the next round.
    ''' </summary>
    Public Sub KeepAlive_Worker(ByVal state As Object)
        On Error GoTo ErrorHandler

        Dim iLap As Integer
        Dim i As Integer

        While m_Quit = False
            ' Spreads one round over about 28 seconds: with 4 devices each waits 7000 ms after its
            ' call, and with 3 the 9333.33 is rounded to 9333. An empty list still ends up
            ' sleeping only the 2 seconds below.
            iLap = 28000 / Max(1, UBound(m_Devices))
            For i = 1 To UBound(m_Devices)
                If m_Devices(i) IsNot Nothing Then
                    m_Devices(i).KeepAlive()
                End If
                System.Threading.Thread.Sleep(iLap)
            Next
            System.Threading.Thread.Sleep(2000)
        End While

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ KeepAlive_Worker")
        Resume Next
    End Sub
    Public Function Disconnect() As dbResult Implements UCClient.Interfaces.IEquipment.Disconnect
        On Error GoTo ErrorHandler

        ' Setting m_Quit first stops the keep-alive loop and keeps the UDP callback from re-arming
        ' after the socket is closed.
        m_Quit = True
        If m_aTcpListen IsNot Nothing Then m_aTcpListen.Stop()
        If m_UDP IsNot Nothing Then m_UDP.Close()
        Dim i As Integer
        For i = 1 To UBound(m_Devices)
            If m_Devices(i) IsNot Nothing Then
                m_Devices(i).Terminate()
            End If
        Next
        ' Clears the device list back to its unused slot 0, the same state Connect sets up.
        ReDim m_Devices(0)

        PostEquipmentInformation("Disconnected")
        PostEquipmentState("DISCONNECTED")

        Return New dbResult("SUCCESS")

        Exit Function
ErrorHandler:
        DealError(Err.Description & " @ Disconnect")
        Resume Next
    End Function
    ''' <summary>
    ''' Routes a feature command to the device found by UserId, or by Device when UserId is empty,
    ''' and reports NOSESSION when neither matches.
    ''' </summary>
    Public Function FeatureCommand(ByVal Packet As dbPacket) As dbResult Implements UCClient.Interfaces.IEquipment.FeatureCommand
        On Error GoTo ErrorHandler

        Dim oDevice As uaCstaDevice
        If Len(Packet.Value("UserId")) > 0 Then
            oDevice = GetCstaDevice(Packet.Value("UserId"))
        Else
            oDevice = GetCstaDevice(Packet.Value("Device"))
        End If
        If oDevice Is Nothing Then
            Return New dbResult("FAILURE", "NOSESSION")
        Else
            Return oDevice.FeatureCommand(Packet)
        End If

        Exit Function

ErrorHandler:
        DealError(Err.Description & " @ FeatureCommandCsta")
        Resume Next
    End Function

    Public Function GetProperty(ByVal sProperty As String) As Object Implements UCClient.Interfaces.IEquipment.GetProperty
        On Error GoTo ErrorHandler

        ' Property names are matched case-insensitively; unknown names return Nothing.
        Select Case UCase(sProperty)
            Case "EXCLUSIVESTART"
                Return False
            Case "CONFIGURATION"
                Return m_Config
            Case "CAPABILITIES"
                If m_IsNfon Then
                    ' Capabilities are a comma-separated Name=Yes/No list wrapped in a packet.
                    Return New dbPacket("Capabilities", "Agent=No,BlindTransfer=Yes,ClearHold=Yes,Conference=Yes,Deflect=Yes,Pickup=Yes,VoiceMail=No,Volume=No,Dnd=Yes,Forward=Yes")
                Else
                    Return New dbPacket("Capabilities", "Agent=No,BlindTransfer=Yes,ClearHold=Yes,Conference=Yes,Deflect=Yes,Pickup=Yes,VoiceMail=No,Volume=No,Dnd=Yes,Forward=Yes")
                End If
        End Select
        Return Nothing
        Exit Function

ErrorHandler:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Function
    Public Sub SetProperty(ByVal sProperty As String, ByVal oValue As Object) Implements UCClient.Interfaces.IEquipment.SetProperty
        On Error GoTo ErrorHandler

        Select Case UCase(sProperty)
            Case "DEVICES"
                m_EntDevices = CType(oValue, dbPacketList)
            Case "BRANDING"
                ' Sets m_IsDalmetro when the branding packet's PartnerId matches the given id,
                ' ignoring case; a missing PartnerId gives False.
                m_IsDalmetro = UCase(oValue.GetText("PartnerId", "")) = "DALMETRO"
        End Select

        Exit Sub
ErrorHandler:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Sub

    ''' <summary>
    ''' Must run before Connect: it stores the configuration Connect reads and sets gEquipment,
    ''' which the UDP callback uses.
    ''' </summary>
    Public Function Initialize(ByVal Config As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Initialize
        On Error GoTo ErrorHandler


        m_Config = Config

        gEquipment = Me

        Return New dbResult("SUCCESS")

        Exit Function
ErrorHandler:
        DealError(Err.Description & " @ Initialize")
        Resume Next
    End Function
    ''' <summary>
    ''' Builds a Directory packet with one Extension per non-null line of every device, each holding
    ''' the line's short name and full device id as UserId.
    ''' </summary>
    Public Function GetDirectory() As dbResult Implements UCClient.Interfaces.IEquipment.GetDirectory
        On Error GoTo ErrorHandler

        Dim Directory As New dbPacket("Directory")
        Dim Ext As dbPacket
        Dim oList As dbPacket = Directory.SubPacket("Extensions", True)
        Dim i As Integer

        For i = 1 To UBound(m_Devices)
            If m_Devices(i) IsNot Nothing Then
                For Each oLine As uaCstaDevice.uaCstaLine In m_Devices(i).Lines
                    If oLine IsNot Nothing Then
                        Ext = New dbPacket("Extension")
                        Ext.Value("ShortName") = oLine.ShortName
                        Ext.Value("UserId") = oLine.FullDeviceId
                        oList.Append(Ext)
                    End If
                Next
            End If
        Next

        Return New dbResult("SUCCESS", Directory)

        Exit Function

ErrorHandler:

        DealError(Err.Description & " @ GetDirectory")
        Resume Next
    End Function
    Public Function Monitor(ByVal sDevice As String, ByVal sClassType As String, ByVal sDeviceId As String) As dbResult Implements UCClient.Interfaces.IEquipment.Monitor
        On Error GoTo ErrorHandler


        PostEquipmentInformation("Monitoring: " & sDevice & " - " & sDeviceId)

        ' m_MonitorPending is a comma-separated list of device ids still waiting for a session.
        Dim oDevice As uaCstaDevice = GetCstaDevice(sDeviceId, True)
        ' Any pending entry for this id is removed first, so a retry never duplicates it; with
        ' ",100,200," and id 100 with no device, the list becomes ",200," and then ",200,100,".
        m_MonitorPending = Replace(m_MonitorPending, "," & sDeviceId & ",", ",")
        If oDevice Is Nothing Then
            m_MonitorPending = m_MonitorPending & sDeviceId & ","
            Return New dbResult("FAILURE", "NOSESSION")
        Else
            Return oDevice.Monitor(sDevice)
        End If

        Exit Function
ErrorHandler:
        DealError(Err.Description & " @ Monitor")
        Resume Next
    End Function
    ''' <summary>
    ''' Always reports COMMANDNOTSUPPORTED to the caller; device snapshots are reached only through
    ''' Snapshot_Private.
    ''' </summary>
    Public Function Snapshot(ByVal sDevice As String) As dbResult Implements UCClient.Interfaces.IEquipment.Snapshot
        On Error GoTo ErrorHandler


        Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

        Exit Function
ErrorHandler:
        DealError(Err.Description & " @ Snapshot")
        Resume Next

    End Function
    Public Sub Snapshot_Private(ByVal sDevice As String)
        On Error GoTo ErrorHandler

        ' If no device is found, the Snapshot call raises, and the handler only logs the error.
        Dim oDevice As uaCstaDevice = GetCstaDevice(sDevice, False)
        oDevice.Snapshot(sDevice)

        Exit Sub
ErrorHandler:
        DealError(Err.Description & " @ Snapshot_Private")
        Resume Next
    End Sub
    Public Function Unmonitor(ByVal sDevice As String, ByVal sUserId As String) As dbResult Implements UCClient.Interfaces.IEquipment.Unmonitor
        On Error GoTo ErrorHandler

        ' The session is found by user id, while the monitored device name goes on to that
        ' session's Unmonitor.
        Dim oDevice As uaCstaDevice = GetCstaDevice(sUserId, False)
        If oDevice Is Nothing Then
            Return New dbResult("FAILURE", "NOSESSION")
        Else
            Return oDevice.Unmonitor(sDevice)
        End If
        Exit Function
ErrorHandler:
        DealError(Err.Description & " @ Unmonitor")
        Resume Next
    End Function

    Public Function AgentCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.AgentCommand
        On Error GoTo ErrorHandler
        Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

        Exit Function
ErrorHandler:
        DealError(Err.Description & " @ AgentCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' Uses the same lookup as FeatureCommand: UserId first, then Device, and NOSESSION when no
    ''' device matches.
    ''' </summary>
    Public Function ConnectionCommand(ByVal Packet As dbPacket) As dbResult Implements UCClient.Interfaces.IEquipment.ConnectionCommand
        On Error GoTo ErrorHandler

        Dim oDevice As uaCstaDevice
        If Len(Packet.Value("UserId")) > 0 Then
            oDevice = GetCstaDevice(Packet.Value("UserId"))
        Else
            oDevice = GetCstaDevice(Packet.Value("Device"))
        End If
        If oDevice Is Nothing Then
            Return New dbResult("FAILURE", "NOSESSION")
        Else
            Return oDevice.ConnectionCommand(Packet)
        End If

        Exit Function
ErrorHandler:
        DealError(Err.Description & " @ ConnectionCommand")
        Resume Next
    End Function
End Class
