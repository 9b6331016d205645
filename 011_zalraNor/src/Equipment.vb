' Drives a PBX through the Mitai API and reports everything as dbPacket events through
' EquipmentEvent. Connect opens the link on a pool thread and starts a keep-alive poller. Monitor
' queues devices for a single worker, which records each monitor handle against its device name in
' m_Monitors so that ProcessEvent can turn callbacks back into device, agent and connection
' updates. ProcessCallEvent maps call events to connection states, and PostConnectionEvent keeps
' the shared Connections table, where those events rename, create and clear entries. GetDirectory
' separately logs into a text session, requests formprint reports and parses them into Directory
' events. Errors go to DealError and execution resumes at the next statement.
Imports System.Threading

Imports UCClient
Imports UCClient.dbPacket
Imports UCClient.dbResult
Imports System.Text

Public Class Equipment
    Implements UCClient.Interfaces.IEquipment

    Private m_Ip As String = ""
    Private m_Port As Integer
    ''' <summary>
    ''' Two-way map of monitor handles. Dev&lt;device&gt; holds the handle and Mon&lt;handle&gt;
    ''' holds the device name, with a suffix of :entry or :index for intersect and group member
    ''' monitors. The Acd and Trunks keys hold the global feature monitors opened by Connect_Worker.
    ''' </summary>
    Private m_Monitors As New UCClient.dbPacket
    Private m_Quit As Boolean = False
    Private m_Connecting As Boolean = False
    ''' <summary>
    ''' Seconds left before the directory watchdog acts. It is set to 20 at start and on each text
    ''' received, to 10 on connect, and to -1 to end the watchdog loop.
    ''' </summary>
    Private m_DirectoryPrompt As Integer = 0

    Private EventSynch As New System.Threading.ManualResetEvent(False)
    Private WithEvents m_Session As UCClient.ClientTcpSession
    Private WithEvents m_SessionOut As UCClient.ClientTcpSession
    Friend m_Exts As New UCClient.dbPacket("Extensions")
    ''' <summary>
    ''' Pending blind transfers keyed X&lt;monitor id&gt;, each holding the connection to transfer
    ''' once the consultation call is invoked.
    ''' </summary>
    Private m_Transfers As New UCClient.dbPacket("Transfers")
    ''' <summary>
    ''' Suffix appended to every formprint command to select the output port; GetDirectory replaces
    ''' it according to the Lpr3 setting.
    ''' </summary>
    Private m_DirTerm As String = " /port lpr1" & vbNewLine
    Private m_Lpr3 As Boolean = False
    ''' <summary>
    ''' Taken from the LegacyCalled setting; when it is set, ProcessCallEvent merges the remote
    ''' party block first for every device, not only for trunks.
    ''' </summary>
    Private m_LegacyCalled As Boolean
    Private m_TransferData As New UCClient.dbPacket
    ''' <summary>
    ''' Two-way agent map: d&lt;device&gt; gives the agent logged on at that device, and
    ''' a&lt;agent&gt; gives the agent's device.
    ''' </summary>
    Private m_Agents As New UCClient.dbPacket
    ''' <summary>
    ''' Trunk access prefix that GetDevice strips from called numbers; the configuration default is
    ''' 9.
    ''' </summary>
    Private m_TrunkAccess As String = ""
    Private m_hPBX As Integer
    ''' <summary>
    ''' True while a Monitor_Async worker is draining fifoMons; both the flag and the queue are only
    ''' touched under fifoMons.SyncRoot.
    ''' </summary>
    Private bAsyncMon As Boolean
    Private fifoMons As New System.Collections.Queue
    ''' <summary>
    ''' Serializes the mtQueryDeviceFeature calls in SnapshotAgent, which can run on several pool
    ''' threads at once.
    ''' </summary>
    Private mrSnap As New Object
    ''' <summary>
    ''' Directory output gathered from both text sessions until a formprint completion marker
    ''' appears.
    ''' </summary>
    Private m_Buffer As String = ""
    ''' <summary>
    ''' Connection table. Slot 0 is never used and searches run from 1. A slot whose Id is empty is
    ''' free for reuse, and mrConn guards the table while slots are searched or created.
    ''' </summary>
    Public Connections(0) As Connection
    ''' <summary>
    ''' Sequence number stamped on every posted event; it is advanced under mrEventNo and wraps
    ''' after 100000.
    ''' </summary>
    Private EventNo As Integer = 0
    Private mrEventNo As New Object
    Private mrConn As New Object
    Private IsInit As Boolean = False
    Protected m_Id As String = ""
    Public m_Debug As Integer = 0
    Public m_DebugDir As String = ""
    Friend m_Config As New dbPacket
    ''' <summary>
    ''' MonitorWait marks a monitor request in progress, and MonitorTodo queues later requests as
    ''' device,class; entries until MonitorWaitCheck hands them out.
    ''' </summary>
    Private MonitorWait As Boolean = False
    Private MonitorTodo As String = ""
    ''' <summary>
    ''' Same busy flag and queue for snapshots, with entries that hold only the device name.
    ''' </summary>
    Private SnapshotWait As Boolean = False
    Private SnapshotTodo As String = ""
    Private m_Disconnect As Boolean = False
    ''' <summary>
    ''' When false, connection events without a delay are raised on the posting thread; when true,
    ''' they go through the thread pool.
    ''' </summary>
    Private m_EventPool As Boolean = False

    Public Event EquipmentEvent(ByVal xPacket As UCClient.dbPacket) Implements UCClient.Interfaces.IEquipment.EquipmentEvent


    ''' <summary>
    ''' Shows the configuration dialog over the shared ConfigTemp and returns whatever ConfigTemp
    ''' holds once the dialog closes, always as SUCCESS. An error in the dialog is logged, and
    ''' execution still reaches the return.
    ''' </summary>
    Public Function Configure(ByVal Config As dbPacket) As dbResult Implements UCClient.Interfaces.IEquipment.Configure
        On Error GoTo ErrorLabel
        Dim frm As New frmConfig, Result As dbResult
        ConfigTemp = Config
        frm.ShowDialog()
        frm.Dispose()
ExitProc:
        Return New dbResult("SUCCESS", ConfigTemp)
ErrorLabel:
        DealError(Err.Description & " @ Configure")
        Resume Next
    End Function

    ''' <summary>
    ''' Refuses while a connection attempt is running. Otherwise it clears the monitor map,
    ''' publishes this instance in gEquipment and hands the work to Connect_Worker on the thread
    ''' pool. The caller gets PENDING and learns the outcome from the CONNECTED, DISCONNECTED and
    ''' RESTARTING state events.
    ''' </summary>
    Public Function Connect() As dbResult Implements UCClient.Interfaces.IEquipment.Connect
        On Error GoTo ErrorLabel
        If m_Connecting Then
            Return New dbResult("FAILURE", "WRONGSTATE")
        End If

        m_Monitors = New UCClient.dbPacket

        gEquipment = Me
        ThreadPool.QueueUserWorkItem(AddressOf Connect_Worker, Nothing)
        Return New dbResult("PENDING")

ErrorLabel:
        DealError(Err.Description & " @ Connect")
        Resume Next
    End Function

    Public Sub Connect_Worker(ByVal state As Object)
        On Error GoTo ErrorLabel
        Dim xResult As New dbPacket, hPBX As UInteger, Result As Integer, hAcd As Integer, hTrunks As Integer, Description As String, Flag As Boolean = False
        ' IsInit is kept on the instance, so mtInit runs once, and again only after a failed
        ' attempt or Disconnect resets it.
        If m_Connecting Then Exit Sub
        ' The flag is cleared only at the end of this method, so Connect and Disconnect refuse
        ' with WRONGSTATE for the whole attempt.
        m_Connecting = True

        ' Settings are read again on every attempt, so a changed Ip or TrunkAccess takes effect at
        ' the next connect.
        m_Ip = m_Config.Value("Ip", "")
        m_TrunkAccess = m_Config.Value("TrunkAccess", "9")
        m_LegacyCalled = IsTrue(m_Config.Value("LegacyCalled"))
        PostEquipmentInformation("Mitai version:" & Mitai.mtVersion())
        PostEquipmentInformation("Connecting to " & m_Ip)

        If Not IsInit Then
            IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Mitai")
            Result = Mitai.mtInit(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Mitai")
            IsInit = True
            PostEquipmentInformation("Initialization:" & Mitai.mtGetText(Mitai.SX_ERROR_CODE, Result))
        End If

        ' mtOpenPBX fills m_hPBX, which every later call uses; gAddrCommsErrorProc here and
        ' gAddrEventProc1 below are the addresses handed to the library as callbacks.
        Result = Mitai.mtOpenPBX(m_hPBX, m_Ip, gAddrCommsErrorProc)
        PostEquipmentInformation("Open:" & Mitai.mtGetText(Mitai.SX_ERROR_CODE, Result))

        If Result = 0 Then
            Result = Mitai.mtSetCallback(m_hPBX, gAddrEventProc1)
            PostEquipmentInformation("Callbacks:" & Mitai.mtGetText(Mitai.SX_ERROR_CODE, Result))
            Result = Mitai.mtActivateCallbacks(m_hPBX)
            PostEquipmentInformation("Activate:" & Mitai.mtGetText(Mitai.SX_ERROR_CODE, Result))

            If Result = 0 Then
                ' The ACD and trunk feature monitor handles are kept under the Acd and Trunks keys
                ' so that Disconnect can stop them.
                Result = Mitai.mtFeatureMonitor(m_hPBX, hAcd, Mitai.SX_ALL_ACD_DEVICES)
                PostEquipmentInformation("Monitor ACD:" & Mitai.mtGetText(Mitai.SX_ERROR_CODE, Result))
                If Result = 0 Then m_Monitors.Value("Acd") = hAcd
                Result = Mitai.mtFeatureMonitor(m_hPBX, hTrunks, Mitai.SX_ALL_TRUNKS)
                PostEquipmentInformation("Monitor Trunks:" & Mitai.mtGetText(Mitai.SX_ERROR_CODE, Result))
                If Result = 0 Then m_Monitors.Value("Trunks") = hTrunks

                ' Result here comes from the trunk monitor, which overwrote the ACD result, so
                ' only the trunk monitor decides whether the connection counts as complete.
                If Result = 0 Then
                    PostEquipmentInformation("Connection completed without error")
                    PostEquipmentState("CONNECTED")
                    m_Quit = False
                    ' m_Quit is reset before the keep-alive worker starts; a value left set by an
                    ' earlier Disconnect would otherwise end its loop at once.
                    ThreadPool.QueueUserWorkItem(AddressOf KeepAlive_Worker, Nothing)
                    Flag = True
                End If
            End If
        End If

        ' On any failure the PBX handle is closed and zeroed, and IsInit is reset so the next
        ' attempt runs mtInit again. RESTARTING is posted after DISCONNECTED.
        If Not Flag Then
            PostEquipmentInformation("Connection complete with errors")
            PostEquipmentState("DISCONNECTED")
            If m_hPBX Then Result = Mitai.mtClosePBX(m_hPBX)
            m_hPBX = 0
            PostEquipmentState("RESTARTING")
            IsInit = False
        End If

        m_Connecting = False
        Exit Sub

ErrorLabel:
        DealError(Err.Description & " @ Connect_Worker")
        Resume Next


    End Sub

    ''' <summary>
    ''' Polls mtCommsError once a second until it reports a nonzero code or m_Quit is set, for
    ''' example by Disconnect. In either case it then waits five seconds and posts DISCONNECTED
    ''' followed by RESTARTING.
    ''' </summary>
    Public Sub KeepAlive_Worker(ByVal state As Object)
        On Error GoTo ErrorLabel
        Dim Result As Integer

        While Not m_Quit
            Thread.Sleep(1000)
            Result = Mitai.mtCommsError()
            If Result <> 0 Then
                PostEquipmentInformation("Comms error: " & CStr(Result))
                m_Quit = True
                Exit While
            End If
        End While

        Thread.Sleep(5000)

        PostEquipmentInformation("Disconnecting")
        PostEquipmentState("DISCONNECTED")

        PostEquipmentInformation("Attemping to restart")
        PostEquipmentState("RESTARTING")
        Exit Sub

ErrorLabel:
        DealError(Err.Description & " @ KeepAlive_Worker")
        Resume Next
    End Sub

    ''' <summary>
    ''' Refused while Connect_Worker is running. Otherwise it logs out any directory sessions and
    ''' stops the ACD and trunk feature monitors. It waits three seconds before closing the PBX
    ''' handle, sets m_Quit to end the keep-alive loop and shuts the library down. Only the
    ''' mtShutdown result decides between SUCCESS and FAILURE.
    ''' </summary>
    Public Function Disconnect() As dbResult Implements UCClient.Interfaces.IEquipment.Disconnect
        On Error GoTo ErrorLabel
        Dim xResult As New dbPacket, Result As Integer

        If m_Connecting Then
            Return New dbResult("FAILURE", "WRONGSTATE")
        End If

        If Not m_Session Is Nothing Then
            ' Ctrl-C, character 3, interrupts any running command before logout, and Escape
            ' followed by 1 is sent before the socket is closed.
            m_Session.Send(Chr(3) & vbLf & "logout" & vbLf) : m_Session.Send(Chr(27) & "1") : m_Session.Close()
        End If
        If Not m_SessionOut Is Nothing Then m_SessionOut.Close()
        PostEquipmentInformation("Disconnecting")
        PostEquipmentState("DISCONNECTED")
        If m_Monitors.Value("Acd", 0) <> 0 Then Result = Mitai.mtStopMonitor(CInt(m_Monitors.Value("Acd", 0)))
        If m_Monitors.Value("Trunks", 0) <> 0 Then Result = Mitai.mtStopMonitor(CInt(m_Monitors.Value("Trunks", 0)))
        m_Monitors = New UCClient.dbPacket
        Thread.Sleep(3000)
        If m_hPBX Then Result = Mitai.mtClosePBX(m_hPBX)
        m_hPBX = 0
        m_Quit = True
        Result = Mitai.mtShutdown()
        ' IsInit is cleared so that the next Connect runs mtInit again after this shutdown.
        IsInit = False
        If Result = 0 Then
            Return New dbResult("SUCCESS")
        Else
            Return New dbResult("FAILURE", "UNDERLYING", Mitai.mtGetText(Mitai.SX_ERROR_CODE, Result))
        End If


ErrorLabel:
        DealError(Err.Description & " @ Disconnect")
        Resume Next
    End Function

    ''' <summary>
    ''' Applies DND, call forwarding or make busy to Device and returns SUCCESS, or FAILURE with the
    ''' library's error text. Any other feature returns COMMANDNOTSUPPORTED without touching the
    ''' PBX.
    ''' </summary>
    Public Function FeatureCommand(ByVal Packet As dbPacket) As dbResult Implements UCClient.Interfaces.IEquipment.FeatureCommand
        On Error GoTo ErrorLabel
        Dim xPacket As UCClient.dbPacket, xDescription As String = ""
        Dim Result As Integer, sDevice As String, sState As String

        Select Case UCase(Packet.Value("Feature"))
            Case "DND"
                sDevice = Packet.Value("Device")
                sState = Packet.Value("State")
                ' An empty State or OFF turns DND off; any other text, such as ON, turns it on.
                If Len(sState) = 0 Or UCase(sState) = "OFF" Then
                    Result = Mitai.mtAlterDeviceFeature(m_hPBX, sDevice, Mitai.SX_FEAT_DND, 0)
                Else
                    Result = Mitai.mtAlterDeviceFeature(m_hPBX, sDevice, Mitai.SX_FEAT_DND, 1)
                End If
            Case "FORWARD"
                sDevice = Packet.Value("Device")
                sState = Packet.Value("State")
                ' For FORWARD, State carries the destination itself. OFF or an empty value cancels
                ' forwarding, and anything else, such as 2001, is sent as the target number.
                If Len(sState) = 0 Or UCase(sState) = "OFF" Then
                    Result = Mitai.mtAlterDeviceFeatureString(m_hPBX, sDevice, Mitai.SX_FEAT_CFALWAYS, 0, "")
                Else
                    Result = Mitai.mtAlterDeviceFeatureString(m_hPBX, sDevice, Mitai.SX_FEAT_CFALWAYS, 1, sState)
                End If
            Case "MAKEBUSY"
                sDevice = Packet.Value("Device")
                sState = Packet.Value("State")
                ' Val gives 0 for an empty value, OFF, 0 and any non-numeric text, so all of these
                ' clear make busy. A number such as 5 sets make busy and then reason code 5, and
                ' only the result of the reason code call is reported.
                If Val(sState) = 0 Or UCase(sState) = "OFF" Then     '2003 -> makebusy; 2114 -> reason code
                    Result = Mitai.mtAlterDeviceFeatureString(m_hPBX, sDevice, Mitai.SX_FEAT_ACD_MAKE_BUSY, 0, "")
                Else
                    Result = Mitai.mtAlterDeviceFeature(m_hPBX, sDevice, Mitai.SX_FEAT_ACD_MAKE_BUSY, 1)
                    Result = Mitai.mtAlterDeviceFeatureInteger(m_hPBX, sDevice, Mitai.SX_FEAT_ACD_MKBSY_CODE, 1, CInt(Val(sState)))
                End If
            Case Else
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        End Select

        If Result = 0 Then
            FeatureCommand = New UCClient.dbResult("SUCCESS")
        Else
            FeatureCommand = New UCClient.dbResult("FAILURE", "UNDERLYING", Mitai.mtGetText(Mitai.SX_ERROR_CODE, Result))
        End If

        Return FeatureCommand

ErrorLabel:
        DealError(Err.Description & " @ FeatureCommand")
        Resume Next
    End Function


    ''' <summary>
    ''' Answers three fixed property names; any other name falls out of the Select and returns
    ''' Nothing. The capabilities string lists the supported features as name=value pairs.
    ''' </summary>
    Public Function GetProperty(ByVal sProperty As String) As Object Implements UCClient.Interfaces.IEquipment.GetProperty
        On Error GoTo ErrorLabel
        Select Case UCase(sProperty)
            Case "EXCLUSIVESTART"
                Return True
            Case "CONFIGURATION"
                Return m_Config
            Case "CAPABILITIES"
                Return New dbPacket("Capabilities", "Agent=Yes,AgentLogin=AgentId,AgentLogout=,BlindTransfer=Yes,ClearHold=Yes,Conference=Yes,Deflect=Yes,Pickup=Yes," & _
                                    "VoiceMail=No,Volume=No,ReverseTrunk=No,NoSnapshotTrunks=0")
        End Select
ExitProc:
        Return Nothing
ErrorLabel:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Function

    Public Sub SetProperty(ByVal sProperty As String, ByVal oValue As Object) Implements UCClient.Interfaces.IEquipment.SetProperty
        On Error GoTo ErrorLabel
ExitProc:
        Exit Sub
ErrorLabel:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Sub

    ''' <summary>
    ''' Keeps the configuration packet that Connect_Worker, GetDirectory and the directory login
    ''' read. It then writes the two embedded DLL resources next to the application if they are not
    ''' already there.
    ''' </summary>
    Public Function Initialize(ByVal Config As dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Initialize
        On Error GoTo ErrorLabel
        m_Config = Config

        UpdateFile(My.Resources.LoggerDll100, "LoggerDll100.dll")
        UpdateFile(My.Resources.MitaiClient100, "MitaiClient100.dll")
        Return New dbResult("SUCCESS")

ErrorLabel:
        DealError(Err.Description & " @ Initialize")
        Resume Next
    End Function
    ''' <summary>
    ''' An existing file is never overwritten, so a DLL already in the application directory stays
    ''' in place; the bytes are written only when the file is absent.
    ''' </summary>
    Private Sub UpdateFile(ByVal Bytes As Byte(), ByVal sFilename As String)
        On Error GoTo ErrorLabel
        sFilename = My.Application.Info.DirectoryPath & "\" & sFilename
        If Exist(sFilename) Then Exit Sub

        Dim fstream As New System.IO.FileStream(sFilename, IO.FileMode.OpenOrCreate)
        fstream.Write(Bytes, 0, Bytes.Length)
        fstream.Close()
        Exit Sub

ErrorLabel:
        DealError(Err.Description & " @ UpdateFile")
        Resume Next
    End Sub

    ''' <summary>
    ''' Starts an asynchronous directory fetch and returns PENDING. The sessions' text handler
    ''' drives the login and report sequence and posts one Directory event per report, while
    ''' GetDirectory_Prompt watches for stalls.
    ''' </summary>
    Public Function GetDirectory() As UCClient.dbResult Implements Interfaces.IEquipment.GetDirectory
        On Error GoTo ErrorLabel
        Dim xResult As New dbPacket
        m_DirectoryPrompt = 20

        PostEquipmentInformation("Fetching directory")

        ' With Lpr3 set, the report is routed to lpr3 and printing is enabled on the same session.
        ' Otherwise output goes to lpr1, which is read through a second session on Lpr1Port
        ' (default 1754) whose text feeds the same handler.
        If IsTrue(m_Config.Value("Lpr3")) Then
            m_DirTerm = " /port lpr3" & vbNewLine & vbLf & "enable print /non" & vbCrLf
            m_Lpr3 = True
        Else
            m_DirTerm = " /port lpr1" & vbNewLine
            m_Lpr3 = False
            m_SessionOut = New UCClient.ClientTcpSession(m_Config.Value("Ip", ""), Val(m_Config.Value("Lpr1Port", "1754")), "Lpr1", UCClient.TcpSession.ClientSessionType.Text, False)
        End If

        m_Session = New UCClient.ClientTcpSession(m_Config.Value("Ip", ""), Val(m_Config.Value("MitelPort", "23")), "Connect", UCClient.TcpSession.ClientSessionType.Text, False)
        ' An empty Tag is the first step of the login state machine in m_Session_AsyncText.
        m_Session.Tag = ""
        ThreadPool.QueueUserWorkItem(AddressOf GetDirectory_Prompt)

ExitProc:
        Return New UCClient.dbResult("PENDING")
ErrorLabel:
        DealError(Err.Description & " @ GetDirectory")
        Resume Next
    End Function

    ''' <summary>
    ''' Watchdog that counts m_DirectoryPrompt down once a second. Text and connection events push
    ''' the count back up, and -1 ends the loop. Each time the count reaches zero, the session has
    ''' been silent for its whole window.
    ''' </summary>
    Public Sub GetDirectory_Prompt(ByVal state As Object)
        On Error GoTo ErrorLabel
        Dim RetryNo As Integer
        Thread.Sleep(1000)

        While m_DirectoryPrompt >= 0
            m_DirectoryPrompt -= 1
            If m_DirectoryPrompt = 0 Then
                RetryNo += 1
                ' Stalls trigger alternating recovery actions. The first and third send Ctrl-C,
                ' the second reopens the session and sends Ctrl-C, and the fourth closes both
                ' sessions and gives up. With the 20-second window, that is about 80 seconds of
                ' silence in all.
                If RetryNo >= 4 Then
                    PostEquipmentInformation("Directory stalled: aborted")
                    m_Session.Close()
                    If Not m_SessionOut Is Nothing Then m_SessionOut.Close()
                    Exit Sub
                End If
                ' RetryNo / 2 equals its integer part only for even counts, so a count of 2 takes
                ' this branch and counts of 1 and 3 take the other.
                If RetryNo / 2 = Int(RetryNo / 2) Then
                    m_Session.Close()
                    m_Session = New UCClient.ClientTcpSession(m_Config.Value("Ip", ""), Val(m_Config.Value("MitelPort", "23")), "Connect", UCClient.TcpSession.ClientSessionType.Text, False)
                    PostEquipmentInformation("Directory stalled: restarted")
                    m_Session.Send(Chr(3))
                Else
                    PostEquipmentInformation("Directory stalled: Ctrl-C sent")
                    m_Session.Send(Chr(3))
                End If
                m_DirectoryPrompt = 20
            End If
            Thread.Sleep(1000)
        End While
        Exit Sub

ErrorLabel:
        DealError(Err.Description & " @ Connect_Worker")
        Resume Next
    End Sub

    ''' <summary>
    ''' Queues the device and class and starts one Monitor_Async worker if none is running. The flag
    ''' is tested and set under the queue lock, so two callers cannot both start a worker. Returns
    ''' PENDING; the outcome arrives as device Update events.
    ''' </summary>
    Public Function Monitor(ByVal sDevice As String, ByVal sClassType As String, ByVal sUserId As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Monitor
        On Error GoTo ErrorLabel

        SyncLock (fifoMons.SyncRoot)
            fifoMons.Enqueue(New String(1) {sDevice, sClassType})
            If Not bAsyncMon Then
                bAsyncMon = True
                ThreadPool.QueueUserWorkItem(AddressOf Monitor_Async) 'Turn on the monitoring loop thread if not running
            End If
        End SyncLock

ExitProc:
        Return New dbResult("PENDING")
ErrorLabel:
        DealError(Err.Description & " @ Monitor")
        Resume Next
    End Function

    ''' <summary>
    ''' Drains fifoMons one request at a time, pausing 50 ms between devices. MonitorDevice runs
    ''' while the queue lock is held, so a Monitor call waits until the current device has been set
    ''' up.
    ''' </summary>
    Public Sub Monitor_Async(ByVal state As Object)
        On Error GoTo ErrorLabel
        Dim Todo As String()
ReDo:
        SyncLock (fifoMons.SyncRoot)
            If fifoMons.Count > 0 Then
                Todo = fifoMons.Dequeue()
                MonitorDevice(Todo(0), Todo(1))
            Else
                ' The flag is cleared under the same lock that Monitor uses, so a request queued
                ' at this moment is either picked up here or starts a new worker.
                bAsyncMon = False
                Exit Sub
            End If
        End SyncLock
        Thread.Sleep(50)
        GoTo ReDo
ErrorLabel:
        DealError(Err.Description & " @ Monitor_Async")
        Resume Next
    End Sub

    ''' <summary>
    ''' Registers PBX monitors for one device and records each handle in m_Monitors in both
    ''' directions. It then enables feature monitoring and takes an agent and feature snapshot. The
    ''' way it monitors depends on the class and on the line type returned by mtLineInformation.
    ''' </summary>
    Public Sub MonitorDevice(ByVal sDevice As String, ByVal sClassType As String)
        On Error GoTo ErrorLabel
        Dim xResult As New dbPacket, Result As Integer, hDevice As Integer, hDevice2 As Integer
        Dim xDevices As String = Space(200), xData As String = Space(600), sDevice2 As String
        Dim lType As Integer, lCount As Integer, lnType As Integer, i As Integer, xA As String, bAvailableNew As Boolean


        'Set MONITOR

        If sClassType = "DT" Then
            ' For the DT class, a name made of L and a positive number is a trunk monitored by its
            ' number, so L12 becomes trunk 12. Any other name is monitored as a peer and, on
            ' result 1459, retried with Proper applied to the name.
            If UCase(Left(sDevice, 1)) = "L" AndAlso Val(Mid(sDevice, 2)) > 0 Then
                Result = Mitai.mtMonitorTrunk(m_hPBX, hDevice, Val(Mid(sDevice, 2)))
            Else
                Result = Mitai.mtMonitorPeer(m_hPBX, hDevice, sDevice)
                If Result = 1459 Then
                    Result = Mitai.mtMonitorPeer(m_hPBX, hDevice, Proper(sDevice, False))
                End If
            End If
            ' Only a successful DT monitor is mapped, and the ONLINE or OFFLINE update is posted
            ' at once. This path skips feature monitoring and the snapshot.
            If Result = 0 Then
                SyncLock m_Monitors
                    m_Monitors.Value("Dev" & sDevice) = hDevice
                    m_Monitors.Value("Mon" & CStr(hDevice)) = sDevice
                End SyncLock
                PostEquipmentInformation("Monitor success: " & sDevice & "  (trunk)")
                xResult.Value("State") = "ONLINE"
            Else
                PostEquipmentInformation("Monitor fail: " & sDevice & "  (trunk) - " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, Result))
                xResult.Value("State") = "OFFLINE"
            End If
            PostDeviceEvent("Update", sDevice, xResult)
            Exit Sub
        End If

        ' mtTranslateAll returns a count and fixed-width records of 36 characters, the first 32 of
        ' which hold a number. mtLineInformation returns the line type that selects the branch
        ' below and the member count used for groups.
        Result = Mitai.mtTranslateAll(m_hPBX, sDevice, lnType, xData)

        lType = 0
        Result = Mitai.mtLineInformation(m_hPBX, sDevice, lType, lCount, xDevices)
        xDevices = ZTrim(xDevices)

        Select Case lType
            Case 9212
Case9212:
                ' The handle is mapped even when the monitor call fails, so Unmonitor still finds
                ' the entry.
                Result = Mitai.mtMonitor(m_hPBX, hDevice, sDevice)
                If Result = 0 Then
                    PostEquipmentInformation("Monitor success: " & sDevice & "  (voice set)")
                Else
                    PostEquipmentInformation("Monitor fail: " & sDevice & "  (voice set) - " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, Result))
                End If
                SyncLock m_Monitors
                    m_Monitors.Value("Dev" & sDevice) = hDevice
                    m_Monitors.Value("Mon" & CStr(hDevice)) = sDevice
                End SyncLock

                ' Each other number the device translates to gets an intersect monitor. For
                ' records 1234 and 2001 on device 1234, the first record is skipped as the device
                ' itself and the second is mapped as Dev1234:2001, with any * or # in the entry
                ' replaced by an underscore.
                If lnType > 1 Then
                    For i = 1 To lnType
                        sDevice2 = ZTrim(Left(xData, 32))
                        xData = Mid(xData, 37)
                        If sDevice = sDevice2 Then GoTo Again1
                        Result = Mitai.mtMonitorIntersect(m_hPBX, hDevice2, sDevice, sDevice2)
                        If Result = 0 Then
                            PostEquipmentInformation("Monitor success: " & sDevice & "-" & sDevice2 & "  (intersect)")
                        Else
                            PostEquipmentInformation("Monitor fail: " & sDevice & "-" & sDevice2 & "  (intersect) - " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, Result))
                        End If
                        sDevice2 = Replace(Replace(sDevice2, "*", "_"), "#", "_")
                        SyncLock m_Monitors
                            m_Monitors.Value("Dev" & sDevice & ":" & sDevice2) = hDevice2
                            m_Monitors.Value("Mon" & CStr(hDevice2)) = sDevice & ":" & sDevice2
                        End SyncLock
Again1:
                    Next
                End If

            Case 9208
                ' Type 9208 follows the 9212 path when NewMCG is set and the group path otherwise;
                ' the labels let both jumps land inside the Select.
                If Not IsTrue(m_Config.Value("NewMCG")) Then GoTo Case9210
                GoTo Case9212

            Case 9210, 9211 'MCG, hunt group
Case9210:
                Result = Mitai.mtMonitor(m_hPBX, hDevice, sDevice)
                xA = IIf(lType = 9208, "(multicall group)", IIf(lType = 9211, "(keyline)", "(hunt group)"))
                If True Or Not lType = 9211 Then
                    ' When the group monitor succeeds or returns 1283, it is stopped and replaced
                    ' by one monitor per member index. With lCount 3, the keys are Dev<device>:0
                    ' to :2 and the reverse entries read <device>:A to :C.
                    If Result = 0& Or Result = 1283& Then
                        Result = Mitai.mtStopMonitor(hDevice)
                        For i = 0 To lCount - 1
                            Result = Mitai.mtMonitorMember(m_hPBX, hDevice2, sDevice, i)
                            If Result = 0 Then
                                PostEquipmentInformation("Monitor success: " & sDevice & ":" & ChrW(65 + i) & " " & xA)
                            Else
                                PostEquipmentInformation("Monitor fail: " & sDevice & ":" & ChrW(65 + i) & " " & xA & " - " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, Result))
                            End If
                            SyncLock m_Monitors
                                m_Monitors.Value("Dev" & sDevice & ":" & i) = hDevice2
                                m_Monitors.Value("Mon" & CStr(hDevice2)) = sDevice & ":" & ChrW(65 + i)
                            End SyncLock
                        Next
                        ' Result is forced to 0 so that FinishMonitor enables feature monitoring
                        ' even if some member monitors failed.
                        Result = 0
                        GoTo FinishMonitor
                    End If
                End If

            Case Else
                Result = Mitai.mtMonitor(m_hPBX, hDevice, sDevice)
                If lType = 0 Or Result = 1221& Then
                    xA = "(No device)"
                Else
                    xA = "(type " & lType & ")"
                End If
                If Result = 0 Then
                    PostEquipmentInformation("Monitor success: " & sDevice & "  " & xA)
                Else
                    PostEquipmentInformation("Monitor fail: " & sDevice & "  " & xA & " - " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, Result))
                    ' Only this branch posts OFFLINE on failure, and the mapping below is still
                    ' stored.
                    PostDeviceEvent("Update", sDevice, New UCClient.dbPacket("Packet", "State=OFFLINE"))
                End If
                SyncLock m_Monitors
                    m_Monitors.Value("Dev" & sDevice) = hDevice
                    m_Monitors.Value("Mon" & CStr(hDevice)) = sDevice
                End SyncLock
        End Select


' Feature monitoring uses hDevice and runs only when Result is 0. The snapshot is taken in every
' case, synchronously on the monitor worker.
FinishMonitor:
        If Result = 0 Then
            Result = Mitai.mtMonitorDeviceFeatures(m_hPBX, hDevice)
        End If

        SnapshotAgent(sDevice)

ExitProc:
        Exit Sub
ErrorLabel:
        DealError(Err.Description & " @ MonitorDevice")
        Resume Next
    End Sub


    ''' <summary>
    ''' Takes the device as Object so that it can also be queued on the thread pool. It queries the
    ''' agent, DND, message and forwarding state, posts matching events and keeps m_Agents in step.
    ''' </summary>
    Public Sub SnapshotAgent(ByVal state As Object)
        On Error GoTo ErrorLabel
        Dim sDevice As String = state, sAgent As String = Space(36), xResult As UCClient.dbPacket
        Dim Result As Integer, lState As Integer, lService As Integer, lDnd As Integer, lMessage As Integer
        Dim sForwardingState As String = Space(36)

        SyncLock mrSnap
            Result = Mitai.mtQueryDeviceFeature(m_hPBX, sDevice, sAgent, lState, lDnd, lMessage, sForwardingState)
        End SyncLock

        sAgent = ZTrim(sAgent)
        ' A logged-in agent gets an AgentLogin on the device and an Update on the agent id; ONHOOK
        ' is added only when the agent id differs from the device name.
        If Len(sAgent) > 0 Then
            xResult = New UCClient.dbPacket : xResult.Value("Agent") = sAgent
            PostDeviceEvent("AgentLogin", sDevice, xResult)
            xResult = New UCClient.dbPacket
            If sDevice <> sAgent Then xResult.Value("State") = "ONHOOK"
            xResult.Value("AgentState") = IIf(lState <> 0, "BUSY", "AVAILABLE")
            PostDeviceEvent("Update", sAgent, xResult)
        ElseIf Len(m_Agents.Value("d" & sDevice)) > 0 Then
            sAgent = m_Agents.Value("d" & sDevice)
            xResult = New UCClient.dbPacket : xResult.Value("Agent") = sAgent
            PostDeviceEvent("AgentLogin", sDevice, xResult)
            xResult = New UCClient.dbPacket
            xResult.Value("State") = "OFFLINE" : xResult.Value("AgentState") = "LOGGEDOUT"
            PostDeviceEvent("Update", sAgent, xResult)
            m_Agents.Value("a" & sAgent) = ""
            sAgent = ""
        End If
        ' Both directions are rewritten on each snapshot; with no agent, the a entry is written
        ' under the bare prefix.
        m_Agents.Value("d" & sDevice) = sAgent
        m_Agents.Value("a" & sAgent) = sDevice

        xResult = New UCClient.dbPacket
        xResult.Value("DndState") = IIf(lDnd, "ON", "OFF")
        xResult.Value("MessageState") = IIf(lMessage, "ON", "OFF")
        ' A first character with code 1 marks forwarding as on, and the destination is the text
        ' from the fifth character onward; otherwise ForwardState is OFF.
        If AscW(Left(sForwardingState, 1)) = 1 Then
            xResult.Value("ForwardState") = ZTrim(Mid(sForwardingState, 5))
        Else
            xResult.Value("ForwardState") = "OFF"
        End If
        PostDeviceEvent("Update", sDevice, xResult)
        Exit Sub
ErrorLabel:
        DealError(Err.Description & " @ SnapshotAgent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Snapshots on request are not supported; device state is reported by SnapshotAgent when
    ''' monitoring starts and on peer online or offline events.
    ''' </summary>
    Public Function Snapshot(ByVal sDevice As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Snapshot
        On Error GoTo ErrorLabel
        Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
ErrorLabel:
        DealError(Err.Description & " @ Snapshot")
        Resume Next
    End Function

    Public Function Unmonitor(ByVal sDevice As String, ByVal sUserId As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Unmonitor
        On Error GoTo ErrorLabel
        Dim hDevice As Integer, Result As Integer
        Dim xData As String = Space(600), lnType As Integer, i As Integer

        ' The main handle is removed from both directions of the map before its monitors are
        ' stopped, so ProcessEvent no longer resolves its handle to this device.
        SyncLock m_Monitors
            hDevice = m_Monitors.Value("Dev" & sDevice, 0)
            m_Monitors.Value("Dev" & sDevice) = ""
            m_Monitors.Value("Mon" & hDevice) = ""
        End SyncLock
        If hDevice Then
            Result = Mitai.mtStopMonitorDeviceFeatures(hDevice)
            Result = Mitai.mtStopMonitor(hDevice)
        End If
        ' Intersect monitors ("device:entry") and group member monitors ("device:index") are
        ' stopped as well.
        Result = Mitai.mtTranslateAll(m_hPBX, sDevice, lnType, xData)
        ' The records are walked exactly as MonitorDevice walks them, with the same 36-character
        ' stride and the same * and # replacement, so the rebuilt keys match the stored ones.
        For i = 1 To lnType
            StopSubMonitor(sDevice & ":" & Replace(Replace(ZTrim(Left(xData, 32)), "*", "_"), "#", "_"))
            xData = Mid(xData, 37)
        Next
        i = 0
        ' Member indexes are stopped from 0 upward, ending at the first index with no stored
        ' handle.
        While Len(m_Monitors.Value("Dev" & sDevice & ":" & i, "")) > 0
            StopSubMonitor(sDevice & ":" & i)
            i += 1
        End While
        Return New dbResult("SUCCESS")
ErrorLabel:
        DealError(Err.Description & " @ Unmonitor")
        Resume Next
    End Function

    ''' <summary>
    ''' Clears both map entries for a sub-monitor key and stops its handle; a missing key yields 0,
    ''' and then nothing is stopped.
    ''' </summary>
    Private Sub StopSubMonitor(ByVal sKey As String)
        Dim hMon As Integer
        SyncLock m_Monitors
            hMon = m_Monitors.Value("Dev" & sKey, 0)
            m_Monitors.Value("Dev" & sKey) = ""
            m_Monitors.Value("Mon" & hMon) = ""
        End SyncLock
        If hMon Then Mitai.mtStopMonitor(hMon)
    End Sub

    ''' <summary>
    ''' Sends agent login, logout and state changes to the PBX feature calls and reports SUCCESS, or
    ''' FAILURE with the library's error text.
    ''' </summary>
    Public Function AgentCommand(ByVal Packet As dbPacket) As dbResult Implements UCClient.Interfaces.IEquipment.AgentCommand
        On Error GoTo ErrorLabel
        Dim Result As Integer, sDevice As String = Packet.Value("Device"), sAgent As String = Packet.Value("Agent")
        Dim sACD As String = Packet.Value("AcdGroup"), xPacket As New UCClient.dbPacket

        ' If Device names a logged-in agent, the a map turns it into that agent's device; any
        ' other value is used unchanged.
        sDevice = m_Agents.Value("a" & sDevice, sDevice)

        Select Case UCase(Packet.Value("Command"))
            Case "AGENTLOGIN"
                Result = Mitai.mtAlterDeviceFeatureString(m_hPBX, sDevice, Mitai.SX_FEAT_ACD_LOGIN, 1, sAgent)
            Case "AGENTSTATE"
                Select Case UCase(Packet.Value("AgentState"))
                    Case "AVAILABLE"
                        Result = Mitai.mtAlterDeviceFeature(m_hPBX, sDevice, Mitai.SX_FEAT_ACD_MAKE_BUSY, 0)    'makebusy(2003); reason code (2114)
                    Case "BUSY"
                        Result = Mitai.mtAlterDeviceFeature(m_hPBX, sDevice, Mitai.SX_FEAT_ACD_MAKE_BUSY, 1)
                    Case "BREAK"
                        Result = Mitai.mtAlterDeviceFeature(m_hPBX, sDevice, Mitai.SX_FEAT_ACD_MAKE_BUSY, 1)
                        Result = Mitai.mtAlterDeviceFeatureInteger(m_hPBX, sDevice, Mitai.SX_FEAT_ACD_MKBSY_CODE, 1, CInt(Val(Packet.Value("Reason"))))
                    ' WRAPUP makes no call, and an unrecognised AgentState also leaves Result at
                    ' 0, so both report SUCCESS.
                    Case "WRAPUP"
                        Exit Select
                End Select
            Case "AGENTLOGOUT"
                Result = Mitai.mtAlterDeviceFeatureString(m_hPBX, sDevice, Mitai.SX_FEAT_ACD_LOGIN, 0, "")
            Case Else
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        End Select

        If Result = 0 Then
            AgentCommand = New UCClient.dbResult("SUCCESS")
        Else
            AgentCommand = New UCClient.dbResult("FAILURE", "UNDERLYING", Mitai.mtGetText(Mitai.SX_ERROR_CODE, Result))
        End If
        Return AgentCommand
ErrorLabel:
        DealError(Err.Description & " @ AgentCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' Runs a call control command on a connection and returns PENDING when the library accepts it;
    ''' the resulting state changes arrive later as connection events.
    ''' </summary>
    Public Function ConnectionCommand(ByVal Packet As dbPacket) As dbResult Implements UCClient.Interfaces.IEquipment.ConnectionCommand
        On Error GoTo ErrorLabel
        Dim Result As Integer, sDevice As String = DigitsOnly(Packet.Value("Destination")), oData As Integer
        Dim lConn As Integer, lMon As Integer, lConsConn As Integer, lConsMon As Integer
        Dim sDTMF As String, sAcct As String

        ' Connection ids have the form monitor-connection, so 17-42 gives lMon 17 and lConn 42.
        ' Appending a dash means InStr always finds one, so a bare 42 gives lMon 42 and lConn 0.
        ' An id such as 17-H1234 gives lConn 0 because Val stops at the H.
        lConn = Val(Mid(Packet.Value("Connection", ""), InStr(Packet.Value("Connection", "") & "-", "-") + 1))
        lMon = Val(Left(Packet.Value("Connection", ""), InStr(Packet.Value("Connection", "") & "-", "-") - 1))
        lConsConn = Val(Mid(Packet.Value("Consultation", ""), InStr(Packet.Value("Consultation", "") & "-", "-") + 1))
        lConsMon = Val(Left(Packet.Value("Consultation", ""), InStr(Packet.Value("Consultation", "") & "-", "-") - 1))
        Select Case UCase(Packet.Value("Command"))
            Case "RESET"
                ' RESET sends CLEARED with the id *, which PostConnectionEvent turns into clearing
                ' every connection of the device.
                PostConnectionEvent(Packet.Value("Device"), "*", "CLEARED")
            Case "ANSWER"
                Result = Mitai.mtAnswerCall(lMon, lConn, oData)
            Case "CONFERENCECOMPLETE"
                Result = Mitai.mtConferenceCall(lMon, lConn, oData)
            Case "DEFLECT"
                Result = Mitai.mtRedirectCall(lMon, lConn, sDevice, oData)
            Case "HANGUP"
                Result = Mitai.mtClearCall(lMon, lConn, oData)
            Case "HOLD"
                Result = Mitai.mtHoldCall(lMon, lConn, oData)
            Case "MAKECALL"
                Result = Mitai.mtMakeCall(m_hPBX, Packet.Value("Device"), sDevice)
                ' Result 1104 from mtMakeCall also posts DISCONNECTED as the equipment state.
                If Result = 1104& Then PostEquipmentState("DISCONNECTED")
            Case "PICKUP"
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
            Case "TRANSFERCANCEL"
                ' Without a consultation id, cancel and complete both use the main connection.
                If lConsConn = 0 Then lConsConn = lConn
                Result = Mitai.mtCancelConsCall(lMon, lConsConn, oData)
            Case "SETUPTRANSFER"
                Result = Mitai.mtConsultationCall(lMon, lConn, sDevice, oData)
            Case "UNHOLD"
                Result = Mitai.mtRetrieveCall(lMon, lConn, oData)
            ' SENDMESSAGE makes no call, as does any command not listed, and so returns PENDING
            ' because Result stays 0.
            Case "SENDMESSAGE"
            Case "SENDDTMF"
                Result = Mitai.mtOutpulseDigits(lMon, lConn, Packet.Value("DTMF"), oData)
            Case "SETACCOUNTCODE"
                Result = Mitai.mtSetAccountCode(lMon, lConn, Packet.Value("Code"), oData)
            Case "TRANSFERBLIND"
                ' Stored before the call, as its CONSCALLINVOKED event may come before it returns.
                SyncLock m_Transfers
                    m_Transfers.Value("X" & lMon) = lConn
                End SyncLock
                Result = Mitai.mtConsultationCall(lMon, lConn, sDevice, oData)
                ' A rejected consultation removes the pending entry, so a later CONSCALLINVOKED on
                ' this monitor does not complete a transfer.
                If Result <> 0 Then
                    SyncLock m_Transfers
                        m_Transfers.Value("X" & lMon) = ""
                    End SyncLock
                End If
            Case "TRANSFERCOMPLETE"
                If lConsConn = 0 Then lConsConn = lConn
                Result = Mitai.mtTransferCall(lMon, lConsConn, oData)
        End Select

        If Result = 0 Then
            ConnectionCommand = New dbResult("PENDING")
        Else
            ConnectionCommand = New dbResult("FAILURE", "UNDERLYING", Mitai.mtGetText(Mitai.SX_ERROR_CODE, Result))
        End If
        Return ConnectionCommand
ErrorLabel:
        DealError(Err.Description & " @ ConnectionCommand")
        Resume Next
    End Function


    ''' <summary>
    ''' Entry point for PBX events. It resolves the monitor id to a device name through m_Monitors
    ''' and handles feature and agent events here. Every other type goes to ProcessCallEvent with
    ''' the name unsplit.
    ''' </summary>
    Public Sub ProcessEvent(ByRef mte As Mitai.mtEvent)
        On Error GoTo ErrorLabel
        Dim xPacket As New UCClient.dbPacket, xAction As String, sDevice As String, sDeviceLine As String, sMonDevice As String

        SyncLock m_Monitors
            sMonDevice = m_Monitors.Value("Mon" & CStr(mte.MonitorId))
        End SyncLock

        ' A stored name such as 1234:2001 splits into device 1234 and SubDevice 2001. A member
        ' name such as 1234:A gives Val 0, so no SubDevice is added.
        If InStr(sMonDevice, ":") > 0 Then
            sDeviceLine = Mid(sMonDevice, InStr(sMonDevice, ":") + 1)
            If Val(sDeviceLine) > 0 Then xPacket.Value("SubDevice") = sDeviceLine
            sDevice = Left(sMonDevice, InStr(sMonDevice, ":") - 1)
        Else
            sDevice = sMonDevice
        End If
        xPacket.Value("Device") = sDevice
        If mte.DataLost > 0 Then xPacket.Value("Private\DataLost") = mte.DataLost
        xPacket.Value("IncidentNo") = mte.IncidentNo

        Select Case mte.Type
            Case 3021 '"MonitorExtraInfo, "
                xPacket.Value("Event") = "Private"
                xPacket.Value("Private\Event") = "Response"
                xPacket.Value("Private\Status") = Mitai.GetInteger(mte, 0, 4)
                xPacket.Value("Private\fd") = Mitai.GetInteger(mte, 4, 4)
                xPacket.Value("Private\DndState") = Mitai.GetInteger(mte, 12, 4)
                xPacket.Value("Private\MakeBusyState") = Mitai.GetInteger(mte, 16, 4)
                xPacket.Value("Private\AutoState") = Mitai.GetInteger(mte, 20, 4)
                xPacket.Value("Private\TrunkMakeBusyState") = Mitai.GetInteger(mte, 24, 4)
                xPacket.Value("Private\MessageState") = Mitai.GetInteger(mte, 28, 4)
                xPacket.Value("Private\Members") = Mitai.GetInteger(mte, 52, 4)
                xPacket.Value("Private\NumberLoggedIn") = Mitai.GetInteger(mte, 56, 4)
                xPacket.Value("Private\NumberBusy") = Mitai.GetInteger(mte, 60, 4)
                xPacket.Value("Private\NumberDnd") = Mitai.GetInteger(mte, 64, 4)
                xPacket.Value("Private\NumberIdle") = Mitai.GetInteger(mte, 68, 4)
                xPacket.Value("Private\CallWaiting") = Mitai.GetInteger(mte, 72, 4)
                xPacket.Value("Private\MonitorableLines") = Mitai.GetInteger(mte, 76, 4)
                xPacket.Value("Private\LineMembers") = Mitai.GetInteger(mte, 84, 4)
                xPacket.Value("Private\LineDeviceType") = Mitai.GetInteger(mte, 88, 4)
            Case 3027 '"TelephoneEventInfo, "
                'Agent state -> available, busy, wrapup, etc.
                Select Case Mitai.GetInteger(mte, 88, 4)
                    ' Agent state changes are reported against the agent logged on at the device,
                    ' found through the d map; with no agent recorded, the event is dropped.
                    Case 1010
                        '>Busy on hook
                        xPacket.Value("AgentState") = "BUSY"
                        xPacket.Value("Reason") = Mitai.GetInteger(mte, 92, 4) & ""
                        sDevice = m_Agents.Value("d" & sDevice)
                        If Len(sDevice) = 0 Then Exit Sub
                    Case 1004
                        '>Available or busy
                        xPacket.Value("AgentState") = IIf((mte.Data(0) And 1) > 0, "BUSY", "AVAILABLE")
                        sDevice = m_Agents.Value("d" & sDevice)
                        If Len(sDevice) = 0 Then Exit Sub
                    Case 1001, 1005
                        'DND
                        xPacket.Value("DndState") = IIf(mte.Data(0) And 1, "ON", "OFF")
                    Case 1002, 1006
                        'Message
                        xPacket.Value("MessageState") = IIf(mte.Data(0) And 1, "ON", "OFF")
                    Case 1003, 1007, 1008, 1009
                        Exit Sub
                    Case Else
                        Exit Sub
                End Select
                PostDeviceEvent("Update", sDevice, xPacket)
            Case 3028 '"ServiceChange, "
                Dim sExt As String, xAgent As New UCClient.dbPacket
                xPacket.Value("Status") = Mitai.GetInteger(mte, 0, 4)
                ' The extension number at offset 92 is used, falling back to the agent recorded
                ' for the device when it is empty. Both agent maps are updated on sign-in and
                ' sign-out.
                sExt = Mitai.GetNumber(mte, 92)
                If Len(sExt) = 0 Then sExt = m_Agents.Value("d" & sDevice)
                Select Case Mitai.GetInteger(mte, 0, 4)
                    Case 12 '"SignoutCompleted, "
                        xAgent.Value("Agent") = sExt
                        PostDeviceEvent("AgentLogout", sDevice, xAgent)
                        m_Agents.Value("d" & sDevice) = ""
                        m_Agents.Value("a" & sExt) = ""
                    Case 13 '"SignInCompleted, "
                        xAgent.Value("Agent") = sExt
                        PostDeviceEvent("AgentLogin", sDevice, xAgent)
                        m_Agents.Value("d" & sDevice) = sExt
                        m_Agents.Value("a" & sExt) = sDevice
                End Select
                xPacket.Value("Private\Feature") = CStr(Mitai.GetInteger(mte, 84, 4)) & ""
                PostDeviceEvent("Update", sExt, xPacket)
            Case 3019 '"UserIdFeatureEvent, "
                xPacket.Value("Event") = "Private"
                xPacket.Value("Private\Event") = "UserIdFeature"
                xPacket.Value("Status") = Mitai.GetInteger(mte, 0, 4)
                xPacket.Value("Device") = Mitai.GetNumber(mte, 4)
                xPacket.Value("Feature") = CStr(Mitai.GetInteger(mte, 84, 4)) & ""
            Case 3029 '"FeatureEvent"
                ' Only feature 1200 is handled, and the 30 bytes at offset 92 hold the forward
                ' destination. An on state with an empty destination is still reported as OFF.
                If Mitai.GetInteger(mte, 88, 2) <> 1200 Then Exit Sub
                Dim sForward As String = ZTrim(System.Text.Encoding.UTF8.GetString(mte.Data, 92, 30))
                If (mte.Data(0) And 1) > 0 Then
                    If Len(sForward) = 0 Then sForward = "OFF"
                    xPacket.Value("ForwardState") = sForward
                Else
                    xPacket.Value("ForwardState") = "OFF"
                End If
                PostDeviceEvent("Update", sDevice, xPacket)
            Case Else
                ' The full name, with any :suffix, is passed on so that ProcessCallEvent can split
                ' it itself.
                ProcessCallEvent(sMonDevice, mte)
        End Select

        Exit Sub

ErrorLabel:
        DealError(Err.Description & " @ ProcessEvent: " & mte.Type)
        Resume Next
    End Sub

    ''' <summary>
    ''' Maps a call event to a connection state in sEvent and a connection id in sConnId, collects
    ''' party details in xPacket and posts one connection event at the end. An id combines the
    ''' monitor id with either the PBX connection number or a pseudo id. The pseudo ids are H plus
    ''' device and line for a held call, Q for a queued call, A for a temporary swap, and * for all
    ''' of a device's connections. Several branches post their own events and exit early.
    ''' </summary>
    Public Sub ProcessCallEvent(ByVal sDevice As String, ByRef mte As Mitai.mtEvent)
        On Error GoTo ErrorLabel
        Dim xPacket As New UCClient.dbPacket, sConnId As String, sGettingCall As String
        Dim sEvent As String, sRemotePre As String, sOtherPre As String, sLocalPre As String, sPreConnection As String, sRelative As String
        Dim Result As Integer, lXferConn As Integer, oData As Integer, sLineNumber As String, xState As Integer
        sGettingCall = ""
        If mte.DataLost > 0 Then xPacket.Value("Private\DataLost") = mte.DataLost
        xPacket.Value("IncidentNo") = mte.IncidentNo
        If InStr(sDevice, ":") > 0 Then
            sLineNumber = Mid(sDevice, InStr(sDevice, ":") + 1)
            If Val(sLineNumber) > 0 Then xPacket.Value("SubDevice") = sLineNumber
            sDevice = Left(sDevice, InStr(sDevice, ":") - 1)
        Else
            sLineNumber = ""
        End If

        Select Case mte.Type
            Case 3016 '"LineNewState, "
                ' The device-level types bypass the connection logic and post a device Update for
                ' the number in the third party block. Online and offline events also queue an
                ' agent snapshot.
                Dim xDevice As dbPacket = GetDevice("", mte, Mitai.offDevice3_1388)
                sDevice = xDevice.Value("Tel")
                xPacket.Value("Name") = xDevice.Value("Name")
                sEvent = Mitai.GetCallText(mte, "DeviceState", Mitai.offDevState4)
                xPacket.Value("State") = sEvent
                PostDeviceEvent("Update", sDevice, xPacket)
                Exit Sub
            Case 3015 '"PeerOnline, "
                Dim xDevice As dbPacket = GetDevice("", mte, Mitai.offDevice3_1388)
                xPacket.Value("Name") = xDevice.Value("Name")
                xPacket.Value("State") = "ONHOOK"
                PostDeviceEvent("Update", xDevice.Value("Tel"), xPacket)
                ThreadPool.QueueUserWorkItem(AddressOf SnapshotAgent, xDevice.Value("Tel"))
                Exit Sub
            Case 3017 '"PeerOffline, "
                Dim xDevice As dbPacket = GetDevice("", mte, Mitai.offDevice3_1388)
                xPacket.Value("Name") = xDevice.Value("Name")
                xPacket.Value("State") = "OFFLINE"
                PostDeviceEvent("Update", xDevice.Value("Tel"), xPacket)
                ThreadPool.QueueUserWorkItem(AddressOf SnapshotAgent, xDevice.Value("Tel"))
                Exit Sub
            Case Else
                'Establish device, connection id
                sConnId = Mitai.GetInteger(mte, 0, 4) & ""
                sEvent = "UPDATE" : sPreConnection = ""
                ' The word State is stripped from the state text so that, for example, the ACD
                ' drop case below can compare QuickState with ESTABLISHED.
                xPacket.Value("QuickState") = Replace(Mitai.mtGetText(Mitai.SX_STATE, Mitai.GetInteger(mte, Mitai.offDevState4, 4)), "State", "")
                sRelative = Mitai.GetCallText(mte, "Relative", Mitai.offRelative8)
                xPacket.Value("Cause") = Mitai.GetCallText(mte, "Cause", Mitai.offCause8)
                xPacket.Value("Relative") = sRelative
                xPacket.Value("Private\Event") = Mitai.mtGetText(Mitai.SX_EVENT, mte.Type)
                xPacket.Value("Private\WorkTimerActive") = Mitai.GetInteger(mte, Mitai.offWorkTimerActive24, 4)
                Select Case mte.Type
                    Case 3022 '"Original, "
                        sEvent = "UPDATE"
                    Case 3001 '"CallCleared, "
                        sEvent = "CLEARED"
                    Case 3034 '"HardInfo, "
                        sEvent = "UPDATE"
                        xPacket.Value("CalledTel") = ZTrim(System.Text.Encoding.UTF8.GetString(mte.Data, Mitai.offDigits_1788, 30))
                    Case 3008 '"CallProgress, "
                        Select Case UCase(xPacket.Value("Cause"))
                            ' Any pending blind transfer for this monitor is taken and removed. If
                            ' its connection matches this event's connection, the transfer is
                            ' completed after 400 ms and nothing is posted. Otherwise this
                            ' connection is renamed to the held pseudo id in state HeldXfer
                            ' through PreviousConnection.
                            Case "CONSCALLINVOKED" '>a transfer event missed --> transferring from conference or multiple transfer
                                SyncLock m_Transfers
                                    lXferConn = Val(m_Transfers.Value("X" & mte.MonitorId, ""))
                                    m_Transfers.Value("X" & mte.MonitorId) = ""
                                End SyncLock

                                If Val(lXferConn) = Val(sConnId) Then
                                    Thread.Sleep(400)
                                    Result = Mitai.mtTransferCall(mte.MonitorId, lXferConn, oData)
                                    Exit Sub
                                Else
                                    PostConnectionEvent(sDevice, mte.MonitorId & "-H" & sDevice & sLineNumber, "HeldXfer", New UCClient.dbValues("PreviousConnection=" & CStr(mte.MonitorId) & "-" & sConnId))
                                End If
                            Case "OTHERDEVICECLEARED" '> a remote party (eg, transfer target) hangs up.
                                PostConnectionEvent(sDevice, mte.MonitorId & "-" & sConnId, "Cleared")
                        End Select

                        sEvent = "DIALTONE"
                        xPacket.Value("CallerTel") = sDevice
                        ' When the monitored device is a trunk such as L7, any other connection
                        ' still on that trunk is cleared and the event becomes RINGING, with Trunk
                        ' set to L7 and __TCall to 7.
                        If Left(sDevice, 1) = "L" AndAlso Val(Mid(sDevice, 2)) > 0 Then
                            '> caller is a trunk
                            SyncLock mrConn
                                For i As Integer = 1 To UBound(Connections)
                                    If Not Connections(i) Is Nothing AndAlso Len(Connections(i).Id) Then
                                        If Connections(i).Id = mte.MonitorId & "-" & sConnId Then Continue For '> skip the current connection
                                        If Connections(i).Value("Device") = sDevice Then
                                            '> an existing connection is using the trunk. clear it
                                            PostConnectionEvent(sDevice, Connections(i).Id, "Cleared")
                                        End If
                                    End If
                                Next
                            End SyncLock
                            sEvent = "RINGING"
                            xPacket.Value("Trunk") = sDevice
                            xPacket.Value("__TCall") = Mid(sDevice, 2)
                        End If
                        xPacket.Value("Call") = sGettingCall & System.Text.Encoding.UTF8.GetString(mte.Data, Mitai.offCallId2068, 20)
                    Case 3012 '"RedirectExit, "
                        ' A clear on the local side also removes the held pseudo connection, with
                        ' its Remove event delayed by 500 ms.
                        If sRelative = "L" Then PostConnectionEvent(sDevice, mte.MonitorId & "-H" & sDevice & sLineNumber, "CLEARED", New UCClient.dbPacket("Vars", "Delay=500"))
                        sEvent = "CLEARED"
                    ' These types set an Event name and exit, so no connection event is posted for
                    ' them.
                    Case 3025
                        xPacket.Value("Event") = "RemotePartyUpdate"
                        Exit Sub
                    Case 3018
                        xPacket.Value("Event") = "WorkTimerExpired"
                        Exit Sub
                    Case 3002, 3011, 3013, 3020, 3024
                        sRemotePre = "Remote"
                        sOtherPre = "Other"
                        sLocalPre = "Local"
                        Select Case mte.Type
                            Case 3002 '"ConsultCallConferenced, "
                                sEvent = "CONFERENCED"
                            Case 3020 '"ConsultCallHeld, "
                                sEvent = "HELD"
                            Case 3011 '"HoldCallUnheld, "
                                sEvent = "CONNECTED"
                                If sRelative <> "L" Then
                                    Exit Sub
                                End If
                                Select Case UCase(xPacket.Value("Cause"))
                                    ' Alternating between calls swaps the two connections' ids in
                                    ' three renames. The active call moves to the A id as held,
                                    ' the held call moves from the H id to the real id as
                                    ' connected, and the A call then moves to the H id.
                                    ' PostConnectionEvent makes each rename through
                                    ' PreviousConnection.
                                    Case "ALTERNATECALLINVOKED"
                                        PostConnectionEvent(sDevice, mte.MonitorId & "-A" & sDevice & sLineNumber, "Held", New UCClient.dbPacket("", "PreviousConnection=" & CStr(mte.MonitorId) & "-" & sConnId))
                                        PostConnectionEvent(sDevice, mte.MonitorId & "-" & sConnId, "Connected", New UCClient.dbPacket("", "PreviousConnection=" & CStr(mte.MonitorId) & "-H" & sDevice & sLineNumber))
                                        PostConnectionEvent(sDevice, mte.MonitorId & "-H" & sDevice & sLineNumber, "Held", New UCClient.dbPacket("", "PreviousConnection=" & CStr(mte.MonitorId) & "-A" & sDevice & sLineNumber))
                                        Exit Sub
                                    Case Else
                                        ' Otherwise the retrieved call takes over the current id:
                                        ' the connection under that id is cleared, and the H
                                        ' connection is renamed to it through PreviousConnection.
                                        PostConnectionEvent(sDevice, mte.MonitorId & "-" & sConnId, "Cleared")
                                        sPreConnection = mte.MonitorId & "-H" & sDevice & sLineNumber
                                End Select
                            Case 3013 '      3013 - Queued Connection Finished; Normal, Busy, No-answer, etc.
                                Select Case UCase(xPacket.Value("Cause"))
                                    Case "QUEUEDPARTYDROPPED"
                                        ' A dropped party clears the pseudo connection it was
                                        ' tracked under, and OTHERDEVICEDROPPED uses * to clear
                                        ' every connection of the device.
                                        sConnId = "Q" & sDevice & sLineNumber
                                        sEvent = "CLEARED"
                                        sGettingCall = "Q"
                                    Case "CONSHELDPARTYDROPPED", "HARDHELDPARTYDROPPED"
                                        sConnId = "H" & sDevice & sLineNumber
                                        sEvent = "CLEARED"
                                    Case "OTHERDEVICEDROPPED"
                                        sConnId = "*"
                                        sEvent = "CLEARED"
                                    Case "ACDSILENTMONITORMEMBERDROPPED"
                                        ' A dropped silent monitor leaves the call CONNECTED only
                                        ' while the local state is still established; otherwise
                                        ' nothing is posted.
                                        If UCase(xPacket.Value("QuickState")) = "ESTABLISHED" Then
                                            sEvent = "CONNECTED"
                                        Else
                                            Exit Sub
                                        End If
                                    Case Else
                                        sEvent = "CLEARED"
                                End Select
                            Case 3024
                                xPacket.Value("Event") = "Private"
                                xPacket.Value("Private\Event") = "ConferenceFeature"
                        End Select
                        ' Each party block is merged under its prefix, giving fields such as
                        ' RemoteTel, OtherName and LocalTel; Parties is the integer at offset 22.
                        xPacket.Merge(GetDevice(sRemotePre, mte, Mitai.offDevice1_28), False)
                        xPacket.Merge(GetDevice(sOtherPre, mte, Mitai.offDevice2_708), False)
                        xPacket.Merge(GetDevice(sLocalPre, mte, Mitai.offDevice3_1388), False)
                        xPacket.Value("Parties") = Mitai.GetInteger(mte, 22, 4)
                        xPacket.Value("Call") = sGettingCall & System.Text.Encoding.UTF8.GetString(mte.Data, Mitai.offCallId2068, 20)
                    Case 3003, 3004, 3005, 3006, 3007, 3009, 3010, 3014, 3016
                        sRemotePre = "Remote"
                        sOtherPre = "Other"
                        sLocalPre = "Local"
                        Select Case mte.Type
                            Case 3003
                                ' Val of a non-numeric name, such as trunk L5, is 0, so these
                                ' events are treated as incoming calls on such names and as
                                ' outgoing ringback on an extension.
                                If Val(sDevice) = 0 Then
                                    'call arriving -> same as incoming call
                                    sEvent = "RINGING"
                                    sRemotePre = "Called"
                                    sLocalPre = "Caller"
                                Else
                                    sEvent = "RINGBACK"
                                    sRemotePre = "Called"
                                    sLocalPre = "Caller"
                                    ' A ringback on a connection that is already CONNECTED first
                                    ' clears that connection, with its Remove event delayed by 500
                                    ' ms, and the RINGBACK posted at the end then creates it again
                                    ' under the same id.
                                    Dim oConn As Connection = GetConnection(sDevice, mte.MonitorId & "-" & sConnId)
                                    If Not oConn Is Nothing Then
                                        Select Case UCase(oConn.Value("State"))
                                            Case "CONNECTED"
                                                PostConnectionEvent(sDevice, mte.MonitorId & "-" & sConnId, "CLEARED", New UCClient.dbPacket("Vars", "Delay=500"))
                                        End Select
                                    End If
                                End If
                            Case 3004
                                sEvent = "CLEARED"
                            Case 3005
                                sEvent = "CONNECTED"
                                Select Case UCase(xPacket.Value("Cause"))
                                    Case "SUPERVISEDTRANSFER"
                                        ' In a supervised transfer, the caller and called roles
                                        ' depend on whether the monitored device is a trunk.
                                        If Left(sDevice, 1) = "L" Then
                                            sRemotePre = "Called"
                                            sLocalPre = "Caller"
                                        Else
                                            sRemotePre = "Caller"
                                            sLocalPre = "Called"
                                        End If
                                    Case "ANSWERINVOKED", "PICKUPINVOKED"
                                        sRemotePre = "Caller"
                                        sLocalPre = "Called"
                                End Select
                            Case 3006
                                sEvent = "DISCONNECTED"
                                If Val(sDevice) = 0 Then
                                    sEvent = "CLEARED"
                                End If
                            Case 3007
                                sEvent = "HELD"
                                If sRelative <> "L" Then
                                    Exit Sub
                                End If
                                sConnId = "H" & sDevice & sLineNumber
                                ' #CONNECTED makes PostConnectionEvent rename whichever of the
                                ' device's connections is currently CONNECTED to the H id.
                                sPreConnection = "#CONNECTED"
                            Case 3009
                                sEvent = "RINGING"
                                sOtherPre = "Caller"
                                sLocalPre = "Called"
                                sConnId = "Q" & sDevice & sLineNumber
                                ' Queued calls are kept under the Q pseudo id, and their Call
                                ' value is prefixed with Q.
                                sGettingCall = "Q"
                            Case 3010
                                sEvent = "RINGING"
                                sRemotePre = "Caller"
                                sLocalPre = "Called"
                                If Val(sDevice) = 0 Then sEvent = "RINGBACK"
                                ' When byte 60 is zero, the event becomes DIALBACK and the caller
                                ' and called roles are reversed.
                                If mte.Data(60) = 0 Then
                                    'Outgoing, first dial back device
                                    sEvent = "DIALBACK"
                                    sRemotePre = "Called"
                                    sLocalPre = "Caller"
                                End If
                                Select Case UCase(xPacket.Value("Cause"))
                                    Case "RECALLHELDPARTY"
                                        sPreConnection = mte.MonitorId & "-H" & sDevice & sLineNumber
                                    Case "ACDCALLRECEIVED"
                                        sOtherPre = "AcdGroup"
                                    Case "ONSCALLORIGINATED"
                                        sEvent = "DIALTONE"
                                        sRemotePre = "Called"
                                        sLocalPre = "Caller"
                                    Case "TRANSFERREDCALL"
                                        ' For a transferred call with no caller number, the caller
                                        ' details come from an outgoing connection on the same
                                        ' trunk. That connection's id must end in a dash and the
                                        ' connection number read at offConn216, so number 88
                                        ' matches id 17-88.
                                        Dim xParty As dbPacket, sTempConn As String = Mitai.GetInteger(mte, Mitai.offConn216, 4) & ""
                                        xParty = GetDevice("Caller", mte, Mitai.offDevice1_28)
                                        If Not xParty Is Nothing And Len(xParty.Value("CallerTel")) = 0 Then
                                            SyncLock mrConn
                                                For i0 As Integer = 1 To UBound(Connections)
                                                    If Not Connections(i0) Is Nothing AndAlso Len(Connections(i0).Id) Then
                                                        If Right(Connections(i0).Id, Len(sTempConn) + 1) <> "-" & sTempConn Then Continue For
                                                        If Connections(i0).Value("Direction") = "O" And Connections(i0).Value("Device") = xParty.Value("Trunk") Then
                                                            xPacket.Value("CallerTel") = Connections(i0).Value("CalledTelLiteral")
                                                            xPacket.Value("CallerName") = Connections(i0).Value("CalledName")
                                                            xPacket.Value("CalledTelLiteral") = GetDevice(sLocalPre, mte, Mitai.offDevice3_1388).Value("CalledTel")
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                            End SyncLock
                                        End If
                                End Select
                            Case 3014
                                sEvent = "CLEARED"
                                sConnId = "*"
                        End Select
                        ' On trunks, or when LegacyCalled is set, the remote block is merged
                        ' first; otherwise the three blocks are merged in the opposite order,
                        ' starting with the local block.
                        If m_LegacyCalled Or Left(sDevice, 1) = "L" Then
                            xPacket.Merge(GetDevice(sRemotePre, mte, Mitai.offDevice1_28), False)
                            xPacket.Merge(GetDevice(sOtherPre, mte, Mitai.offDevice2_708), False)
                            xPacket.Merge(GetDevice(sLocalPre, mte, Mitai.offDevice3_1388), False)
                        Else
                            xPacket.Merge(GetDevice(sLocalPre, mte, Mitai.offDevice3_1388), False)
                            xPacket.Merge(GetDevice(sOtherPre, mte, Mitai.offDevice2_708), False)
                            xPacket.Merge(GetDevice(sRemotePre, mte, Mitai.offDevice1_28), False)
                        End If
                        xPacket.Value("Call") = sGettingCall & System.Text.Encoding.UTF8.GetString(mte.Data, Mitai.offCallId2068, 20)
                    Case 3026
                        xPacket.Value("Event") = "ResilientDevice"
                        Exit Sub
                    Case 3023, 3030, 3031 ' "RouteEvent, ", "AcdEvent, ", "AcdEvent, "
                        sRemotePre = "Remote"
                        sOtherPre = "Other"
                        sLocalPre = "Local"
                        Select Case mte.Type
                            Case 3030 '"AcdEvent, "
                                xPacket.Value("Private\Event") = "ACD2Path"
                            Case 3031 '"AcdEvent, "
                                xPacket.Value("Private\Event") = "ACD2Group"
                            Case 3023 '"RouteEvent, "
                                xPacket.Value("Private\Event") = "RoutingDevice"
                        End Select
                        xPacket.Merge(GetDevice(sRemotePre, mte, Mitai.offDevice1_28), False)
                        xPacket.Merge(GetDevice(sOtherPre, mte, Mitai.offDevice2_708), False)
                        xPacket.Merge(GetDevice(sLocalPre, mte, Mitai.offDevice3_1388), False)

                        xPacket.Value("Private\QueuePosition") = Mitai.GetInteger(mte, Mitai.offQueuePos796, 2)
                        xPacket.Value("Private\OverflowAddress") = Mitai.GetNumber(mte, Mitai.offOverflow798)

                        xPacket.Value("Call") = sGettingCall & System.Text.Encoding.UTF8.GetString(mte.Data, Mitai.offCallId2068, 20)
                        Exit Sub
                    Case Else
                        sDevice = sDevice
                End Select
                xPacket.Value("PreviousConnection") = sPreConnection
        End Select

        ' Nothing is posted without a device and a connection id. Every id except * is prefixed
        ' with the monitor id, so connection 42 on monitor 17 becomes 17-42.
        If Len(sDevice) = 0 Or Len(sConnId) = 0 Then Exit Sub
        If sConnId <> "*" Then sConnId = mte.MonitorId & "-" & sConnId

        PostConnectionEvent(sDevice, sConnId, sEvent, xPacket)

ExitProc:
        Exit Sub
ErrorLabel:
        DealError(Err.Description & " @ ProcessCallEvent: " & mte.Type)
        Resume Next
    End Sub

    ''' <summary>
    ''' Reads one party block at iOffset and returns its number and name as &lt;sType&gt;Tel and
    ''' &lt;sType&gt;Name. The number is the 30 bytes at the start of the block, the device type is
    ''' two bytes at +32, and the name is 40 bytes at +88.
    ''' </summary>
    Public Function GetDevice(ByVal sType As String, ByRef mte As Mitai.mtEvent, ByVal iOffset As Integer) As dbPacket
        Dim lDevType As Integer, sAcct As String, sAccessCode As Byte, sCallerTel As String, sName As String, xPacket As New dbPacket
        Dim sAcdGroup As String
        ' The device type is the low byte plus 256 times the high byte, so bytes 12 and 36 give 12
        ' + 36 × 256 = 9228.
        lDevType = mte.Data(iOffset + 32) + (mte.Data(iOffset + 33) * 256)
        sCallerTel = System.Text.Encoding.UTF8.GetString(mte.Data, iOffset, 30)
        sName = System.Text.Encoding.UTF8.GetString(mte.Data, iOffset + 88, 40)
        sAcdGroup = GetHex(mte.Data, iOffset + 134, 10)
        Select Case lDevType
            Case 9200 '"Undefined, "
            Case 9202 '"VoiceGroup, "
            Case 9203 '"DeskConsole, "
            Case 9204 '"Attendant, "
                sCallerTel = sCallerTel
        End Select
        ' For a Called party the trunk access prefix is removed, so with TrunkAccess 9 the number
        ' 95551234 becomes 5551234.
        If UCase(sType) = "CALLED" AndAlso Len(sCallerTel) > 0 AndAlso Left(sCallerTel, Len(m_TrunkAccess)) = m_TrunkAccess Then
            sCallerTel = Mid(sCallerTel, Len(m_TrunkAccess) + 1)
        End If

        xPacket.Value(sType & "Tel") = ZTrim(sCallerTel)
        xPacket.Value(sType & "Name") = ZTrim(sName)
        ' A Caller block also carries a second number at +144, which is stored as CalledTel and
        ' CalledTelLiteral after the same prefix removal.
        If UCase(sType) = "CALLER" Then
            sCallerTel = ZTrim(System.Text.Encoding.UTF8.GetString(mte.Data, iOffset + 144, 30))
            If Len(sCallerTel) > 0 Then
                If Left(sCallerTel, Len(m_TrunkAccess)) = m_TrunkAccess Then sCallerTel = Mid(sCallerTel, Len(m_TrunkAccess) + 1)
                xPacket.Value("CalledTelLiteral") = sCallerTel
                xPacket.Value("CalledTel") = sCallerTel
            End If
        End If
        lDevType = Mitai.GetInteger(mte, iOffset + 560, 4)
        If lDevType > 0 And 0 Then
            xPacket.Value("Trunk") = "L" & lDevType
            xPacket.Value("__TCall") = lDevType & ""
        End If

        Return xPacket
    End Function


    ''' <summary>
    ''' Copies a hex dump of the event data, up to its last nonzero byte, to the clipboard, prefixed
    ''' with the device name.
    ''' </summary>
    Public Sub DebugEvent(ByVal sDevice As String, ByVal mte As Mitai.mtEvent)
        Dim i As Integer, iMin As Integer = 0, iMax As Integer
        For i = iMin To mte.Data.Length - 1
            If mte.Data(i) <> 0 Then iMax = i
        Next
        My.Computer.Clipboard.SetText(">>" & sDevice & ": " & vbCrLf & GetHex(mte.Data, 0, iMax))
    End Sub

    ''' <summary>
    ''' A connection starts the watchdog window at 10 seconds, and a failed or lost connection sets
    ''' -1, which ends GetDirectory_Prompt.
    ''' </summary>
    Private Sub m_Session_AsyncEvent(ByVal sEventCategory As String, ByVal sEvent As String, ByVal xPacket As UCClient.dbPacket) Handles m_Session.AsyncEvent
        On Error GoTo ErrorLabel
        Select Case UCase(sEvent)
            Case "CONNECTED"
                PostEquipmentInformation("Directory connected")
                m_DirectoryPrompt = 10
            Case "CONNECTIONFAILED", "DISCONNECTED"
                m_DirectoryPrompt = -1
        End Select
        Exit Sub
ErrorLabel:
        DealError(Err.Description & " @ m_Session_AsyncEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' The lpr1 output session gets the same watchdog handling as the main session.
    ''' </summary>
    Private Sub m_SessionOut_AsyncEvent(ByVal sEventCategory As String, ByVal sEvent As String, ByVal xPacket As UCClient.dbPacket) Handles m_SessionOut.AsyncEvent
        On Error GoTo ErrorLabel
        Select Case UCase(sEvent)
            Case "CONNECTED"
                PostEquipmentInformation("Lpr1 connected")
                m_DirectoryPrompt = 10
            Case "CONNECTIONFAILED", "DISCONNECTED"
                m_DirectoryPrompt = -1
        End Select
        Exit Sub
ErrorLabel:
        DealError(Err.Description & " @ m_SessionOut_AsyncEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Handles text from both sessions and advances the directory fetch, using m_Session.Tag as its
    ''' step: 1 after login, then 2 to 5 while the agent, single-line, multiline set and trunk
    ''' reports run. A report ends when the gathered buffer contains FORMPRINT REQUEST COMPLETED.
    ''' The buffer is then parsed, a Ctrl-C is sent and the next report is requested.
    ''' </summary>
    Public Sub m_Session_AsyncText(ByVal sText As String) Handles m_Session.AsyncText, m_SessionOut.AsyncText
        On Error GoTo ErrorLabel

        ' The lock keeps text from the two sessions from interleaving in m_Buffer while a step is
        ' decided; the one-second pauses below hold it.
        SyncLock EventSynch
            ' Any text arriving while the main session is connected resets the watchdog to 20
            ' seconds.
            If m_Session.Connected Then m_DirectoryPrompt = 20
            m_Buffer &= sText

            If InStr(sText, "login:") > 0 And Len(m_Session.Tag & "") = 0 Then
                Dim sUser As String = m_Config.Value("User", ""), sPassword As String = m_Config.Value("Password", "")
                ' Without a configured user, built-in default credentials are sent instead.
                If Len(sUser) = 0 Then
                    sUser = "installer"
                    sPassword = IIf(Len(sPassword) = 0, "sx2000", sPassword)
                End If
                m_Session.Send(sUser & vbNewLine & sPassword & vbNewLine)
                m_Session.Tag = "1"
                Exit Sub
            End If

            ' A menu that lists the maintenance option is left with Escape 6 before the agent
            ' report is requested; a command prompt or logout menu takes the report request
            ' directly.
            If InStr(sText, "6 Maintenance") > 0 And m_Session.Tag & "" = "1" Then
                PostEquipmentInformation("Fetching directory: Agents")
                m_Session.Send(Chr(27) & "6")
                m_Session.Send(Chr(3) & vbLf & "formprint agent id" & m_DirTerm)
                m_Session.Tag = "2" : m_Buffer = ""
                Exit Sub
            ElseIf (InStr(sText, "*** Enter command") > 0 Or InStr(sText, "1 Logout") > 0) And m_Session.Tag & "" = "1" Then
                PostEquipmentInformation("Fetching directory: Agents.")
                m_Session.Send("formprint agent id" & m_DirTerm)
                m_Session.Tag = "2" : m_Buffer = ""
                Exit Sub
            End If

            If InStr(m_Buffer, "FORMPRINT REQUEST COMPLETED") > 0 And m_Session.Tag & "" = "2" Then
                ProcessDirectory("Agent", m_Buffer)
                PostEquipmentInformation("Fetching directory: Extensions 1")
                m_Session.Send(Chr(3))
                Thread.Sleep(1000)
                m_Buffer = ""
                m_Session.Send("formprint single" & m_DirTerm)
                m_Session.Tag = "3"
                Exit Sub
            End If

            If InStr(m_Buffer, "FORMPRINT REQUEST COMPLETED") > 0 And m_Session.Tag & "" = "3" Then
                ProcessDirectory("Single", m_Buffer)
                PostEquipmentInformation("Fetching directory: Extensions 2")
                m_Session.Send(Chr(3))
                Thread.Sleep(1000)
                m_Buffer = ""
                m_Session.Send("formprint multiline set assignment" & m_DirTerm)
                m_Session.Tag = "4"
                Exit Sub
            End If

            If InStr(m_Buffer, "FORMPRINT REQUEST COMPLETED") > 0 And m_Session.Tag & "" = "4" Then
                ProcessDirectory("Extension", m_Buffer)
                PostEquipmentInformation("Fetching directory: Trunks")
                m_Session.Send(Chr(3))
                Thread.Sleep(1000)
                m_Buffer = ""
                m_Session.Send("formprint trunk assignment" & m_DirTerm)
                m_Session.Tag = "5"
                Exit Sub
            End If

            ' This last check has no Tag test, so the completion after step 5 ends the fetch. The
            ' trunks are parsed, the session logs out and closes, and -1 stops the watchdog.
            If InStr(m_Buffer, "FORMPRINT REQUEST COMPLETED") > 0 Then
                m_Session.Tag = "6"
                ProcessDirectory("Trunk", m_Buffer)
                m_Session.Send(Chr(3))
                Thread.Sleep(1000)
                m_Session.Send("logout" & vbLf)
                Thread.Sleep(1000)
                m_Session.Close()
                If Not m_SessionOut Is Nothing Then m_SessionOut.Close()
                m_DirectoryPrompt = -1
                m_Buffer = ""
            End If
        End SyncLock


        Exit Sub
ErrorLabel:
        DealError(Err.Description & "  @  m_Session_AsyncText")
        Resume Next
    End Sub

    ''' <summary>
    ''' Parses one fixed-column report into a Directory packet, posts the item list as information
    ''' and posts the packet as a Directory event. Single-line results go into the Extensions group,
    ''' like the multiline set results.
    ''' </summary>
    Public Sub ProcessDirectory(ByVal sType As String, ByVal sText As String)
        On Error GoTo ErrorLabel
        Dim xDirectory As New dbPacket("Directory"), sName As String, sList As New System.Text.StringBuilder()
        Dim xGroup As dbPacket = xDirectory.SubPacket(IIf(sType = "Single", "Extension", sType) & "s", True), xItem As dbPacket = Nothing

        While InStr(sText, vbCrLf)
            ' Each pass drops the text up to the next CR LF plus one more character. The column
            ' numbers below therefore count from the second character of each line, and the text
            ' before the first CR LF is never parsed.
            sText = Mid(sText, InStr(sText, vbCrLf) + 3)
            Select Case UCase(sType)
                Case "SINGLE"
                    sName = Trim(Mid(sText, 46, 7))
                    If Len(sName) > 0 Then
                        ' DigitsOnly keeps digits, * and #, so a name passes only if it has no
                        ' other characters. Single-line entries also need a | at column 45 and are
                        ' marked Analog.
                        If sName = DigitsOnly(sName) And Mid(sText, 45, 1) = "|" Then
                            sList.Append(", " & sName)
                            xItem = New dbPacket("Extension", "ShortName=" & sName)
                            xItem.Value("Analog") = "1"
                            xGroup.Append(xItem)
                        End If
                    End If
                Case "EXTENSION"
                    sName = Trim(Mid(sText, 28, 7))
                    If Len(sName) > 0 Then
                        If sName = DigitsOnly(sName) Then
                            ' Multiline sets are taken when the six characters at column 16 are "|
                            ' IP L", or "| DNI " with a nonzero number.
                            If Mid(sText, 16, 6) = "| IP L" Then
                                sList.Append(", " & sName)
                                xItem = New dbPacket("Extension", "ShortName=" & sName)
                                xGroup.Append(xItem)
                            ElseIf Val(sName) > 0 And Mid(sText, 16, 6) = "| DNI " Then
                                sList.Append(", " & sName)
                                xItem = New dbPacket("Extension", "ShortName=" & sName)
                                xGroup.Append(xItem)
                            End If
                        End If
                    End If
                Case "AGENT"
                    sName = Trim(Mid(sText, 3, 9))
                    If Len(sName) > 0 Then
                        ' Agent ids are the 9 characters at column 3 with a | at column 24, and
                        ' the name is the 30 characters from column 26.
                        If sName = DigitsOnly(sName) And Mid(sText, 24, 1) = "|" Then
                            sList.Append(", " & sName)
                            xItem = New dbPacket(sType, "ShortName=" & sName)
                            xItem.Value("Name") = Trim(Mid(sText, 26, 30))
                            xGroup.Append(xItem)
                        End If
                    End If
                Case "TRUNK"
                    sName = Trim(Mid(sText, 36, 5))
                    If Len(sName) > 0 Then
                        If sName = DigitsOnly(sName) Then
                            ' Trunks whose type field starts with one of three names are listed as
                            ' L plus the number, for example L12, the same trunk form that
                            ' MonitorDevice accepts.
                            Select Case Mid(sText, 16, 6)
                                Case "|Unive", "|Basic", "|Hybri"
                                    sList.Append(", L" & sName)
                                    xItem = New dbPacket(sType, "ShortName=L" & sName)
                                    xItem.Value("Name") = Trim(Mid(sText, 17, 18))
                                    xGroup.Append(xItem)
                            End Select
                        End If
                    End If
            End Select

        End While

        ' Mid from position 2 drops the leading comma, so ", 201, 202" is shown as " 201, 202".
        PostEquipmentInformation(Proper(sType, False) & "s found: " & Mid(sList.ToString(), 2))
        PostEquipmentEvent("Directory", xDirectory)
        Exit Sub

ErrorLabel:
        DealError(Err.Description & "  @  ProcessDirectory")
        Resume Next
    End Sub
    ''' <summary>
    ''' Sends a text message as an Information event. It also goes to the diagnostics output when
    ''' debugging is on, and to the All debug log.
    ''' </summary>
    Public Sub PostEquipmentInformation(ByVal sText As String)
        On Error GoTo ErrorLabel
        Dim xPacket As New UCClient.dbPacket
        xPacket.Value("Values\Text") = sText

        If m_Debug > 0 Then DiagnosticsOutput(sText, "", "", "")
        DebugOutput("All", "Info: " & sText)
        PostEquipmentEvent("Information", xPacket)
        Exit Sub
ErrorLabel:
        DealError(Err.Description & " @ PostEquipmentInformation")
        Resume Next
    End Sub

    ''' <summary>
    ''' Works like PostEquipmentInformation but sends an Error event flagged with Translate and logs
    ''' to the Error file.
    ''' </summary>
    Public Sub PostEquipmentError(ByVal sText As String)
        On Error GoTo ErrorLabel
        Dim xPacket As New UCClient.dbPacket
        xPacket.Value("Values\Text") = sText
        xPacket.Value("Translate") = "1"

        DebugOutput("Error", sText)
        PostEquipmentEvent("Error", xPacket)
        Exit Sub

ErrorLabel:
        DealError(Err.Description & " @ PostEquipmentError")
        Resume Next
    End Sub

    ''' <summary>
    ''' Reports an equipment state such as CONNECTED or RESTARTING in an Update event.
    ''' </summary>
    Public Sub PostEquipmentState(ByVal sState As String)
        On Error GoTo ErrorLabel
        Dim xPacket As New UCClient.dbPacket
        xPacket.Value("Values\State") = sState

        DebugOutput("All", "State: " & sState)
        PostEquipmentEvent("Update", xPacket)
        Exit Sub
ErrorLabel:
        DealError(Err.Description & " @ PostEquipmentState")
        Resume Next
    End Sub

    ''' <summary>
    ''' Clones the caller's packet, so the caller may keep using it, then stamps the event number,
    ''' event name and EQUIPMENT entity and raises it on a pool thread. Pool items can run in any
    ''' order, so EventNo is the only record of posting order.
    ''' </summary>
    Public Sub PostEquipmentEvent(ByVal sEvent As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
        On Error GoTo ErrorLabel
        If Vars Is Nothing Then
            Vars = New UCClient.dbPacket
        Else
            Vars = Vars.Clone("")
        End If

        Vars.Value("EventNo") = NextEventNo()
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "EQUIPMENT"

        DebugOutput("Event", sEvent & ": " & Vars.OuterXml)
        ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Exit Sub
ErrorLabel:
        DealError(Err.Description & " @ PostEquipmentEvent")
        Resume Next
    End Sub
    ''' <summary>
    ''' Unlike PostEquipmentEvent, this stamps the caller's packet in place rather than cloning it;
    ''' an empty device drops the event.
    ''' </summary>
    Public Sub PostDeviceEvent(ByVal sEvent As String, ByVal sDevice As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
        On Error GoTo ErrorLabel
        If Vars Is Nothing Then Vars = New UCClient.dbPacket
        If Len(sDevice) = 0 Then Exit Sub

        Vars.Value("EventNo") = NextEventNo()
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "DEVICE"
        Vars.Value("Device") = sDevice

        DebugOutput(sDevice, sEvent & ": " & Vars.OuterXml)
        ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Exit Sub
ErrorLabel:
        DealError(Err.Description & " @ PostDeviceEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Updates the Connections table and raises a CONNECTION event. It finds the slot for ConnId,
    ''' or the one named by PreviousConnection and renames it to ConnId. It creates a slot when none
    ''' matches, merges the values in, and frees the slot again on CLEARED. Much of the held and
    ''' transfer bookkeeping in ProcessCallEvent depends on this renaming.
    ''' </summary>
    Public Sub PostConnectionEvent(ByVal sDevice As String, ByVal ConnId As String, ByVal sState As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
        On Error GoTo ErrorLabel
        Dim NotFound As Integer, xConnection As Connection, sPreviousConnection As String, i As Integer
        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Exit Sub

        If Vars Is Nothing OrElse Not Vars.Valid Then
            Vars = New UCClient.dbPacket
        Else
            Vars = Vars.Clone("")
        End If
        ' CLEARED is sent as Remove. A state starting with _ becomes a Private event, with the
        ' rest of the text as Private\State. Any other state is sent as Update, carrying the state
        ' unless it is UPDATE.
        If UCase(sState) = "CLEARED" Then
            Vars.Value("Event") = "Remove"
        ElseIf Left(sState, 1) = "_" Then
            Vars.Value("Event") = "Private"
            Vars.Value("Private\State") = Mid(sState, 2)
        Else
            Vars.Value("Event") = "Update"
            If UCase(sState) <> "UPDATE" Then Vars.Value("State") = sState
        End If

        Vars.Value("Device") = sDevice
        sPreviousConnection = Vars.Value("PreviousConnection")

        If Len(ConnId) > 0 Then
            SyncLock mrConn
            NotFound = 0
            For i = 1 To UBound(Connections)
                If Connections(i).Id = ConnId Then Exit For
                ' With PreviousConnection set, the first slot holding that id, or for #STATE the
                ' first slot of this device in that state, takes the new id, and the search ends
                ' there.
                If Len(sPreviousConnection) > 0 Then
                    'Replace an old connection with a new temporary id
                    If Connections(i).Id = sPreviousConnection Then
                        '> same connection under old id ("A")
                    ElseIf Left(sPreviousConnection, 1) = "#" Then
                        '> a connection in a state ("#CONNECTED")
                        If Connections(i).Value("Device") = sDevice _
                        AndAlso Connections(i).Value("State") = Mid(sPreviousConnection, 2) Then
                            '> same connection in state
                        Else
                            GoTo Disqualification
                        End If
                    Else
                        GoTo Disqualification
                    End If
                    Connections(i).Value("Id") = ConnId
                    Exit For
                End If
Disqualification:
                'Clear an old/dead connection
                If UCase(sState) = "CLEARED" Then
                    ' Clearing with the id * clears every slot of the device, or of all devices
                    ' when the device is *, through recursive calls; SyncLock is re-entrant on the
                    ' same thread, so these calls do not block.
                    If ConnId = "*" And Len(Connections(i).Id) > 0 Then
                        If sDevice = "*" Or Connections(i).Value("Device") = sDevice Then
                            PostConnectionEvent(Connections(i).Value("Device"), Connections(i).Id, "CLEARED")
                            NotFound = -1
                        End If
                    End If
                End If

                ' The first free slot is remembered for reuse in case no match is found.
                If NotFound = 0 AndAlso Len(Connections(i).Id) = 0 Then
                    'find an empty connection spot
                    NotFound = i
                End If
            Next

            ' After a wildcard clear, nothing more is done. When no slot matched, _NoCreate or a
            ' plain UPDATE without PreviousConnection drops the event, and an UPDATE with one is
            ' recorded as CREATED.
            If NotFound = -1 Then
                Exit Sub
            ElseIf i > UBound(Connections) Then
                '> no connection
                If IsTrue(Vars.Value("_NoCreate")) Then
                    Exit Sub
                ElseIf UCase(sState) = "UPDATE" Then
                    If Len(sPreviousConnection) = 0 Then
                        Exit Sub
                    Else
                        sState = "CREATED"
                    End If
                End If

                ' A free slot is reused if one was found. Otherwise the array grows by one, since
                ' i is UBound + 1 after the loop, so an upper bound of 3 becomes 4.
                If NotFound > 0 Then
                    'reuse a empty connection spot
                    i = NotFound
                Else
                    'create a new connection spot
                    ReDim Preserve Connections(i)
                    Connections(i) = New Connection
                End If

                Connections(i).Value("DynamicId") = Vars.Value("DynamicId")
                Connections(i).Value("Id") = ConnId
                Connections(i).Value("Start") = Now
                Connections(i).Value("Device") = sDevice
                Connections(i).Created = Now()
            End If
            End SyncLock
        End If

        ' A HIDDEN connection swallows every event except CLEARED.
        If sState <> "CLEARED" AndAlso Connections(i).Value("State") = "HIDDEN" Then
            Exit Sub
        End If

        ' Dialled digits accumulate on the connection unless it is already CONNECTED or Force is
        ' set, and SendDialedDigit reports them later; no event is raised at this point.
        If UCase(sState) = "DIALEDDIGIT" Then
            If IsTrue(Vars.Value("Force")) Or UCase(Connections(i).Value("State")) <> "CONNECTED" Then
                Connections(i).Value("DialedDigits") &= Vars.Value("Digit")
                Connections(i).Value("_DigitXfer") = "1"
            End If
            'Send XML dialed digit from a different thread, which will send the completed string once 
            '3 seconds have elapsed since the last digit.
            ThreadPool.QueueUserWorkItem(AddressOf SendDialedDigit, Connections(i))
            Exit Sub
        ElseIf UCase(sState) = "ACTIVE" Then
            sState = "UPDATE"
            Vars.Value("State") = sState
            For Each xConnection In Connections
                If xConnection Is Nothing Then Continue For
                If xConnection.Value("Device") = sDevice And xConnection.Value("State") = "CONNECTED" And xConnection.Id <> ConnId Then
                    'Held transfer candidate. If a setup transfer call is made to a new device, such as another trunk,
                    'then this version of PBX causes the CONNECTED state of the current party to be reported as "ACTIVE".
                    'The informaiton needs to be conveyed to the client as HELDXFER so that a blind transfer to an outside
                    'trunk yields HOLD firstly at the client side.
                    PostConnectionEvent(sDevice, xConnection.Id, "HELDXFER")
                ElseIf xConnection.Value("Device") = sDevice And (xConnection.Value("State") = "HELD" Or xConnection.Value("State") = "HELDXFER") And xConnection.Id = ConnId Then
                    Vars.Value("State") = "CONNECTED"
                End If
            Next
        ElseIf UCase(sState) = "CONNECTED" Then
            ' Digits collected before the call connected become its CalledTel and are then
            ' cleared, so they are sent only once.
            Dim sDigits As String = Connections(i).Value("DialedDigits")
            If Len(sDigits) > 0 Then
                Vars.Value("CalledTel") = sDigits
                Connections(i).Value("DialedDigits") = ""
            End If
        End If

        ' Id is blanked in the outgoing values, which carry the connection id in Connection
        ' instead, and the slot's DynamicId is kept.
        Vars.Value("Id") = ""
        Vars.Value("Device") = sDevice
        Vars.Value("DynamicId") = Connections(i).Value("DynamicId")
        Connections(i).Merge(Vars, False)
        ' An explicit state is stored on the slot; for UPDATE or an empty state, the stored state
        ' is copied into the event.
        If Len(sState) > 0 And UCase(sState) <> "UPDATE" Then
            Connections(i).Value("State") = sState
        Else
            Vars.Value("State") = Connections(i).Value("State")
        End If

        ' The slot is freed after the merge, so this final Remove event still carries the data.
        If UCase(sState) = "CLEARED" Then
            Connections(i) = New Connection()
        ElseIf UCase(sState) = "HIDDEN" Then
            Vars.Value("Event") = "Remove"
        End If


        Vars.Value("EventNo") = NextEventNo()
        Vars.Value("Entity") = "CONNECTION"
        Vars.Value("Connection") = ConnId

        ' At debug level 5 or more, each event is appended to a per-connection log file, with / :
        ' * < > replaced in the file name.
        If m_Debug > 4 And ConnId <> "*" Then My.Computer.FileSystem.WriteAllText(m_DebugDir & "Conn" & Replace(Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_"), "*", "_"), "<", "_"), ">", "_") & ".txt", Now.ToLongTimeString & "." & Now.Millisecond & ": " & Vars.OuterXml & vbNewLine, True)
        ' DontSend keeps the state change but raises nothing.
        If IsTrue(Vars.Value("DontSend")) Then Exit Sub

        ' A delayed event waits on a pool thread. Otherwise, unless m_EventPool is set, the event
        ' is raised on the calling thread before this method returns.
        If Val(Vars.Value("Delay")) > 0 Then
            ThreadPool.QueueUserWorkItem(AddressOf RaiseDelayEvent, Vars)
        ElseIf m_EventPool Then
            ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Else
            RaisePoolEvent(Vars)
        End If

        Exit Sub
ErrorLabel:
        DealError(Err.Description & " @ PostConnectionEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Finds a live connection of the device by exact id, or, for an id such as #HELD, the first of
    ''' its connections in that state; returns Nothing when none matches.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal ConnId As String) As Connection
        On Error GoTo ErrorLabel
        If Len(sDevice) = 0 OrElse Len(ConnId) = 0 Then Exit Function
        For i As Integer = 1 To UBound(Connections)
            If Not Connections(i) Is Nothing AndAlso Len(Connections(i).Id) Then
                If Connections(i).Value("Device") <> sDevice Then Continue For
                If Left(ConnId, 1) = "#" AndAlso Left(sDevice, 1) <> "#" Then
                    'the alternative connection of a held call
                    If Connections(i).Value("State") = Mid(ConnId, 2) Then Return Connections(i)
                ElseIf Connections(i).Id = ConnId Then
                    Return Connections(i)
                End If
            End If
        Next
        Exit Function

ErrorLabel:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function

    ''' <summary>
    ''' Matches on Val of the id, which stops at the dash, so id 17-42 matches handle 17.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal hDevice As UInteger) As Connection
        On Error GoTo ErrorLabel
        If Len(sDevice) = 0 OrElse hDevice = 0 Then Exit Function
        For i As Integer = 1 To UBound(Connections)
            If Not Connections(i) Is Nothing AndAlso Len(Connections(i).Id) Then
                If Connections(i).Value("Device") <> sDevice Then Continue For
                If Val(Connections(i).Id & "") = hDevice Then Return Connections(i)
            End If
        Next
        Exit Function

ErrorLabel:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function

    ''' <summary>
    ''' Raises EquipmentEvent on whatever thread calls it; the Object parameter lets it be queued on
    ''' the thread pool.
    ''' </summary>
    Public Sub RaisePoolEvent(ByVal state As Object)
        On Error GoTo ErrorLabel
        Dim Vars As UCClient.dbPacket = state

        RaiseEvent EquipmentEvent(Vars)
        Exit Sub

ErrorLabel:
        DealError(Err.Description & "  @  RaisePoolEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns 1 to 100000 in turn: the first call gives 1, and after 100000 the count starts again
    ''' at 1.
    ''' </summary>
    Private Function NextEventNo() As Integer
        SyncLock mrEventNo
            EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
            Return EventNo
        End SyncLock
    End Function

    ''' <summary>
    ''' Sleeps for the packet's Delay in milliseconds, such as 500, then raises the event on this
    ''' pool thread.
    ''' </summary>
    Public Sub RaiseDelayEvent(ByVal state As Object)
        On Error GoTo ErrorLabel
        Dim Vars As UCClient.dbPacket = state

        Threading.Thread.Sleep(Vars.Value("Delay"))
        RaiseEvent EquipmentEvent(Vars)
        Exit Sub

ErrorLabel:
        DealError(Err.Description & "  @  RaiseDelayEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Waits Delay milliseconds and then runs the packet as a ConnectionCommand, so the packet must
    ''' also carry Command and the other values that method reads.
    ''' </summary>
    Public Sub RaiseDelayCommand(ByVal state As Object)
        On Error GoTo ErrorLabel
        Dim xPacket As UCClient.dbPacket = state

        Threading.Thread.Sleep(xPacket.Value("Delay"))
        ConnectionCommand(xPacket)
        Exit Sub

ErrorLabel:
        DealError(Err.Description & "  @  RaiseDelayCommand")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sends the dialled digits once no new digit has arrived for three seconds. Each digit queues
    ''' its own call, and a call whose snapshot no longer matches the stored digits exits. So after
    ''' 5, 55 and 555 within three seconds, only the last call reports CalledTel 555.
    ''' </summary>
    Public Sub SendDialedDigit(ByVal state As Object)
        On Error GoTo ErrorLabel
        Dim xConnection As Connection = state, sDigits As String = xConnection.Value("DialedDigits")
        If Len(sDigits) = 0 Then Exit Sub

        Dim mr As New System.Threading.ManualResetEvent(False)
        ' The event is never set, so this is a plain three-second wait.
        mr.WaitOne(3000, False)

        If UCase(xConnection.Value("Values\State")) = "CONNECTED" Then Exit Sub
        If Len(sDigits) <> Len(xConnection.Value("DialedDigits")) Then Exit Sub
        PostConnectionEvent(xConnection.Value("Device"), xConnection.Id, xConnection.Value("State"), New UCClient.dbValues("CalledTel=" & sDigits))
        Exit Sub
ErrorLabel:
        DealError(Err.Description & "  @  SendDialedDigit")
        Resume Next
    End Sub

    ''' <summary>
    ''' Keeps digits, * and #. With AllowSpace, it also keeps . ( ) + when the next non-space
    ''' character is a digit, and collapses spaces to one, never leading. So (555) 123-4567 gives
    ''' 5551234567, or (555) 1234567 with AllowSpace.
    ''' </summary>
    Protected Function DigitsOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo ErrorLabel
        Dim sNumber As String = ""

        Dim sText As String
        Dim i As Integer

        ' Process each characters in the string.
        While Len(Txt)
            ' If character is a digit, ASTERISK or POUND SIGN then add it.

            If InStr("0123456789*#", Left(Txt, 1)) Then
                sNumber &= Left(Txt, 1)
            End If
            ' The appended x stops an empty remainder from counting as a digit, because InStr
            ' finds an empty string at position 1.
            If AllowSpace And InStr(".()+", Left(Txt, 1)) And InStr("0123456789", Left(Trim(Mid(Txt, 2, 10)) & "x", 1)) > 0 Then
                sNumber &= Left(Txt, 1)
            End If
            If AllowSpace And Left(Txt, 1) = " " And Not Right(" " & sNumber, 1) = " " Then
                sNumber &= " "
            End If

            ' Decrease length of string
            Txt = Mid(Txt, 2)

        End While

        Return sNumber
ErrorLabel:
        DealError(Err.Description & "  @  basGlobal.DigitsOnly")
        Resume Next
    End Function

    ''' <summary>
    ''' Keeps letters of either case and, with AllowSpace, single spaces between them, so a1 b gives
    ''' ab, or a b with AllowSpace.
    ''' </summary>
    Protected Function AlphaOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo ErrorLabel
        Dim sChar As String
        Dim sText As String

        Dim d As Short
        Dim i As Short
        Dim sAlpha As String = ""

        ' Process each characters in the string.
        While Len(Txt) > 0
            If InStr("abcdefghijklmnopqrstuvwxyz", Left(Txt, 1), CompareMethod.Text) Then
                sAlpha &= Left(Txt, 1)
            End If
            If AllowSpace And Left(Txt, 1) = " " And Not Right(" " & sAlpha, 1) = " " Then
                sAlpha &= " "
            End If

            Txt = Mid(Txt, 2)
        End While


        Return sAlpha
ErrorLabel:
        DealError(Err.Description & "  @  basGlobal.AlphaOnly")
        Resume Next
    End Function

    ''' <summary>
    ''' Serializes monitor requests through MonitorTodo. A normal call returns False and sets
    ''' MonitorWait when idle, or queues the request and returns True when busy. #Next pops the next
    ''' entry into the ByRef arguments and returns False, or clears MonitorWait and returns True
    ''' when the queue is empty. From 201,DT;202,; it yields device 201 and class DT.
    ''' </summary>
    Public Function MonitorWaitCheck(ByRef sDevice As String, ByRef sClassType As String) As Boolean
        On Error GoTo ErrorLabel
        If sDevice = "#Next" Then
            sDevice = Left(MonitorTodo, InStr(MonitorTodo & ";", ";") - 1)
            MonitorTodo = Mid(MonitorTodo, InStr(MonitorTodo & ";", ";") + 1)
            sClassType = Mid(sDevice, InStr(sDevice & ",", ",") + 1)
            sDevice = Left(sDevice, InStr(sDevice & ",", ",") - 1)
            If Len(sDevice) = 0 Then
                MonitorWait = False
                Return True
            End If
        ElseIf MonitorWait Then
            MonitorTodo = MonitorTodo & sDevice & "," & sClassType & ";"
            Return True
        End If
        MonitorWait = True
        Return False

ErrorLabel:
        DealError(Err.Description & " @ Equipment.MonitorWaitCheck")
        Resume Next
    End Function

    ''' <summary>
    ''' Uses the same scheme as MonitorWaitCheck for snapshot requests, with entries that hold only
    ''' the device name.
    ''' </summary>
    Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean
        On Error GoTo ErrorLabel
        If sDevice = "#Next" Then
            sDevice = Left(SnapshotTodo, InStr(SnapshotTodo & ";", ";") - 1)
            SnapshotTodo = Mid(SnapshotTodo, InStr(SnapshotTodo & ";", ";") + 1)
            If Len(sDevice) = 0 Then
                SnapshotWait = False
                Return True
            End If
        ElseIf SnapshotWait Then
            SnapshotTodo = SnapshotTodo & sDevice & ";"
            Return True
        End If
        SnapshotWait = True
        Return False

ErrorLabel:
        DealError(Err.Description & " @ Equipment.SnapshotWaitCheck")
        Resume Next
    End Function
    ''' <summary>
    ''' Writes only at debug level 3 or more, to one file per device name in m_DebugDir. A file over
    ''' 10,000,000 bytes is deleted before the line is appended, and write errors are ignored.
    ''' </summary>
    Public Sub DebugOutput(ByVal sDevice As String, ByVal sText As String)
        On Error GoTo ErrorLabel
        If m_Debug < 3 Then Exit Sub

        On Error Resume Next
        Dim sName As String = m_DebugDir & "Dev" & Replace(Replace(Replace(sDevice, "/", "_"), "*", "-"), ":", ".") & ".txt"
        sName = Replace(sName, "@", "_")
        If IO.File.Exists(sName) AndAlso FileLen(sName) > 10000000 Then Kill(sName)
        My.Computer.FileSystem.WriteAllText(sName, Now.ToString & "  " & sText & vbNewLine, True)
        Exit Sub


ErrorLabel:
        DealError(Err.Description & " @ Equipment.DebugOutput")
        Resume Next
    End Sub

    ''' <summary>
    ''' Setting the level also points m_DebugDir at the Log folder under the application directory
    ''' and creates that folder if it is missing.
    ''' </summary>
    Public Property DebugMode() As Integer Implements UCClient.Interfaces.IEquipment.DebugMode
        Get
            Return m_Debug
        End Get
        Set(ByVal value As Integer)
            m_Debug = value
            m_DebugDir = My.Application.Info.DirectoryPath & "\Log\"
            On Error Resume Next
            If Not My.Computer.FileSystem.DirectoryExists(m_DebugDir) Then MkDir(m_DebugDir)
        End Set
    End Property

End Class
