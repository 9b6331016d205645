' Drives a telephone system through the Mitai call-control API and turns its events into
' equipment, device and connection packets for the host. Connect queues Connect_Worker, which
' opens the first handle and starts KeepAlive_Worker. That loop calls MonitorTimer to reopen lost
' handles, to open a second handle when a second address is set, and to attach one listed device
' per pass through MonitorDevice. Mitai calls back into EventProc1 and EventProc2, which route
' through ProcessEvent and ProcessCallEvent to PostConnectionEvent, the keeper of the shared
' Connections table. The handles, device dictionary, monitor maps and agent map are shared between
' host calls, the worker threads and the callbacks, and a separate worker builds the directory
' from CSV exports of the system's web pages.
Imports System.IO
Imports System.Threading.Thread
Imports System.Diagnostics.Debug
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports UCClient
Imports System.Threading
Imports System.Text
Public Class Equipment
    Implements Interfaces.IEquipment


    ''' <summary>
    ''' Address opened for the first handle. Connect_Worker may swap it with m_Ip2 when only the
    ''' second configured address answers, and MonitorTimer reopens the first handle against
    ''' whatever this holds.
    ''' </summary>
    Private m_Ip As String = ""


    ''' <summary>
    ''' Address for the second handle. It is blank when not configured or when equal to m_Ip, and
    ''' MonitorTimer only opens a second handle while it is non-empty.
    ''' </summary>
    Private m_Ip2 As String = ""
    Private ReadOnly m_Port As Integer
    ''' <summary>
    ''' Devices to keep monitored, each closed by commas, e.g. ",1001,L5,". Because the list starts
    ''' with a comma, Monitor and Unmonitor can find a name as ",name," without matching part of a
    ''' longer one.
    ''' </summary>
    Private m_MonitorList As String = ","

    ''' <summary>
    ''' Per-device record kept in m_Devices under its short name. Monitor1 and Monitor2 hold the
    ''' monitor handle on each system handle, and 0 means not monitored there, which is what
    ''' MonitorTimer and KeepAlive_Worker test. FirstTime limits monitor success and failure
    ''' messages to the first attempt. State keeps the last known device state, and PBX (1 or 2)
    ''' picks the handle that commands go through.
    ''' </summary>
    Public Class MitelDevice
        Public Monitor1 As Int32
        Public Monitor2 As Int32
        Public ShortName As String = ""
        Public ClassType As String = ""
        Public FirstTime As Boolean = True
        Public State As String = ""
        Public PBX As Integer = 1
    End Class
    ''' <summary>
    ''' Monitored devices by short name. Monitor fills it, Connect and Unmonitor empty it, and the
    ''' monitor loop, the commands and the call events read it.
    ''' </summary>
    Private ReadOnly m_Devices As New Generic.Dictionary(Of String, MitelDevice)
    ''' <summary>
    ''' Maps "mon" plus a monitor handle on the first system handle to what it watches: "1001" for a
    ''' plain monitor, "1001:2001" for an intersect, "1001:A" for a group member. ProcessEvent reads
    ''' it to name the device an event is for, and m_Monitors2 does the same for the second handle.
    ''' </summary>
    Private m_Monitors1 As New dbPacket
    Private m_Monitors2 As New dbPacket
    Private m_Quit As Boolean = False
    Private m_Connecting As Boolean = False
    Private Initialized As Boolean = False

    Private ReadOnly EventSynch As New ManualResetEvent(False)

    Friend m_Exts As New dbPacket("Extensions")
    Private m_Transfers As New dbPacket("Transfers")

    Private m_DirTerm As String = " /port lpr1" & vbCrLf
    Private m_Lpr3 As Boolean = False
    Private m_LegacyCalled As Boolean
    Private ReadOnly m_TransferData As New dbPacket
    ''' <summary>
    ''' Agent map in both directions: "d" plus a device gives the agent logged in there, and "a"
    ''' plus an agent id gives the device. AgentCommand uses the second direction so an agent id can
    ''' stand in for a device.
    ''' </summary>
    Private ReadOnly m_Agents As New dbPacket
    ''' <summary>
    ''' Dialling prefix that GetDevice strips from Called, Remote and caller-dialled numbers.
    ''' Connect_Worker loads it, with "9" as the default.
    ''' </summary>
    Private m_TrunkAccess As String = ""
    ''' <summary>
    ''' Mitai handles, where 0 means closed. Connect_Worker opens m_hPBX1 and MonitorTimer reopens
    ''' it, while only MonitorTimer opens m_hPBX2. m_MonACD1 and m_MonTrunk1 are the system-wide ACD
    ''' and trunk feature monitors on the first handle.
    ''' </summary>
    Private m_hPBX1, m_MonACD1, m_MonTrunk1 As Int32
    Private m_hPBX2 As Int32
    Private m_MonACD2 As Int32
    Private m_MonTrunk2 As Int32
    ''' <summary>
    ''' The callback delegates are held in read-only fields, so the instances registered with Mitai
    ''' stay referenced for the life of this object. gAddrEventProc1 and gAddrEventProc2 tag events
    ''' with side 1 or 2 before ProcessEvent sees them.
    ''' </summary>
    Private ReadOnly gAddrCommsErrorProc As New Mitai.CommsErrorProc_Delegate(AddressOf CommsErrorProc)
    Private ReadOnly gAddrEventProc1 As New Mitai.EventProc_Delegate(AddressOf EventProc1)
    Private ReadOnly gAddrEventProc2 As New Mitai.EventProc_Delegate(AddressOf EventProc2)

    ''' <summary>
    ''' Set by CommsErrorProc when Mitai reports an error on the matching handle. KeepAlive_Worker
    ''' then tears that side down, and a successful open in Connect_Worker or MonitorTimer clears
    ''' the flag.
    ''' </summary>
    Private bFail1 As Boolean
    Private bFail2 As Boolean
    ''' <summary>
    ''' Cookies sent with every directory web request. DoGet and DoPost copy it into each request,
    ''' and GetDirectory_Worker adds the session cookies it extracts from the page text.
    ''' </summary>
    Private ReadOnly CookieJar As New CookieCollection
    Private bAsyncMon As Boolean
    Private ReadOnly fifoMons As New Queue
    ''' <summary>
    ''' Lock taken around mtQueryDeviceFeature, so snapshots queued from several threads run their
    ''' queries one at a time.
    ''' </summary>
    Private ReadOnly mrSnap As New Object
    ''' <summary>
    ''' Connection table shared by the event paths. Slot 0 is not used, because every loop starts at
    ''' 1, and a cleared slot is replaced by an empty Connection so it can be reused.
    ''' </summary>
    Public Connections() As Connection = New Connection(0) {}
    ''' <summary>
    ''' Sequence number stamped on every posted event; it wraps from 100000 back to 1.
    ''' </summary>
    Private EventNo As Integer = 0
    Protected m_Id As String = ""
    ''' <summary>
    ''' Debug level. Above 0 it echoes information text to diagnostics, at 3 or more it writes
    ''' per-device log files, and above 4 it also writes per-connection files.
    ''' </summary>
    Public m_Debug As Integer = 0
    Public m_DebugDir As String = ""
    Friend m_Config As New dbPacket
    Private MonitorWait As Boolean = False
    Private MonitorTodo As String = ""
    Private SnapshotWait As Boolean = False
    Private SnapshotTodo As String = ""
    Private m_Disconnect As Boolean = False
    Public Event EquipmentEvent(pb As dbPacket) Implements Interfaces.IEquipment.EquipmentEvent
    ''' <summary>
    ''' Chooses how PostConnectionEvent delivers events that have no delay. True queues them to the
    ''' thread pool; False, the initial value, raises them on the calling thread.
    ''' </summary>
    Private m_EventPool As Boolean = False
    ''' <summary>
    ''' Shows the configuration form modally and returns whatever ConfigTemp holds after the form
    ''' closes. In this method and in every other method here that uses On Error GoTo HandleError, a
    ''' failure goes to DealError and Resume Next continues at the statement after the one that
    ''' failed. A method can therefore run on after an error or return Nothing.
    ''' </summary>
    Public Function Configure(Config As dbPacket) As dbResult Implements Interfaces.IEquipment.Configure
        On Error GoTo HandleError
        Dim ConfigForm As New frmConfig()
        ConfigTemp = Config
        ConfigForm.ShowDialog()
        ConfigForm.Dispose()

        Configure = New dbResult("SUCCESS", ConfigTemp)

        Exit Function
HandleError:
        DealError(Err.Description & " @ Configure")
        Resume Next
    End Function

    ''' <summary>
    ''' Starts a connection attempt on a pool thread and returns PENDING at once. The outcome
    ''' arrives later as CONNECTED, DISCONNECTED or RESTARTING equipment updates, and the call is
    ''' refused while Connect_Worker is still running.
    ''' </summary>
    Public Function Connect() As dbResult Implements Interfaces.IEquipment.Connect
        On Error GoTo HandleError
        If m_Connecting Then
            Return New dbResult("FAILURE", "WRONGSTATE")
        Else

            ' Device records are dropped here but m_MonitorList is kept, so MonitorTimer finds no
            ' device for the listed names until Monitor is called for them again.
            m_Devices.Clear()
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Connect_Worker)

            Return New dbResult("PENDING")
        End If

        Exit Function
HandleError:
        DealError(Err.Description & " @ Connect")
        Resume Next
    End Function


    ''' <summary>
    ''' Opens the first handle, registers and activates callbacks, starts the ACD and trunk feature
    ''' monitors, then starts KeepAlive_Worker. Any failure jumps to ConnectFailed, which closes the
    ''' handle and posts DISCONNECTED and then RESTARTING. m_Connecting is set for the whole run and
    ''' cleared on both exits; Connect and Disconnect check it.
    ''' </summary>
    Public Sub Connect_Worker(state As Object)
        On Error GoTo HandleError
        ' mtInit runs once, until a failed connect or Disconnect resets Initialized.
        If m_Connecting Then Exit Sub
        Dim gResult As Integer
        Dim hResult As New dbPacket
        Dim iResult As Integer
        m_Connecting = True
        m_Ip = CStr(m_Config.Value("Ip", ""))
        m_Ip2 = CStr(m_Config.Value("Ip2", ""))
        ' A second address equal to the first counts as absent, so MonitorTimer does not open the
        ' same system twice.
        If m_Ip = m_Ip2 Or Len(m_Ip2) = 0 Then
            m_Ip2 = ""
        End If

        m_TrunkAccess = CStr(m_Config.Value("TrunkAccess", "9"))

        m_LegacyCalled = IsTrue(CStr(m_Config.Value("LegacyCalled")))
        PostEquipmentInformation("Mitai version:" & Mitai.mtVersion())

        PostEquipmentInformation("Connecting to " & m_Ip)
        If Not Initialized Then
            ' mtInit is given a Mitai folder under the local application data directory, and the
            ' folder is created first so it exists.
            System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Mitai")
            gResult = Mitai.mtInit(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Mitai")
            Initialized = True
            PostEquipmentInformation("Initialization:" & Mitai.mtGetText(Mitai.SX_ERROR_CODE, gResult))
        End If

        gResult = Mitai.mtOpenPBX(m_hPBX1, m_Ip, gAddrCommsErrorProc)
        PostEquipmentInformation("Open 1: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, gResult))
        ' A nonzero result is a failure. The second address is then tried into the same first
        ' handle. If it answers, the two addresses swap, so later reopens go to the address that
        ' answered and the other one becomes the second handle's target.
        If gResult Then
            PostEquipmentInformation("Connecting to " & m_Ip)
            gResult = Mitai.mtOpenPBX(m_hPBX1, m_Ip2, gAddrCommsErrorProc)
            PostEquipmentInformation("Open 2: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, gResult))
            If gResult = 0 Then
                m_Ip = CStr(m_Config.Value("Ip2", ""))
                m_Ip2 = CStr(m_Config.Value("Ip", ""))
            Else
                GoTo ConnectFailed
            End If

        End If
        bFail1 = False

        gResult = Mitai.mtSetCallback(m_hPBX1, gAddrEventProc1)
        PostEquipmentInformation("Callbacks 1: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, gResult))
        gResult = Mitai.mtActivateCallbacks(m_hPBX1)
        PostEquipmentInformation("Activate 1: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, gResult))
        ' Feature monitors are started only after callbacks are active. Their handles are kept
        ' only when the call succeeds, so a 0 still marks a monitor that did not start.
        If gResult = 0 Then

            gResult = Mitai.mtFeatureMonitor(m_hPBX1, iResult, Mitai.SX_ALL_ACD_DEVICES)
            PostEquipmentInformation("Monitor ACD 1: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, gResult))
            If gResult = 0 Then
                m_MonACD1 = iResult
            End If
            gResult = Mitai.mtFeatureMonitor(m_hPBX1, iResult, Mitai.SX_ALL_TRUNKS)
            PostEquipmentInformation("Monitor Trunks 1: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, gResult))
            If gResult = 0 Then
                m_MonTrunk1 = iResult
            End If
            ' gResult was last set by the trunk monitor call, so only that result decides success
            ' here. A failed ACD monitor on its own still counts as connected.
            If gResult = 0 Then


                PostEquipmentInformation("Connection completed without error")
                PostEquipmentState("CONNECTED")
                m_Quit = False
                ' m_Quit is cleared before the keep-alive loop starts, because Disconnect and the
                ' loop itself set it to end that loop.
                ThreadPool.QueueUserWorkItem(AddressOf KeepAlive_Worker)
                GoTo ExitConnect
            End If
        End If
ConnectFailed:
        PostEquipmentInformation("Connection complete with errors")
        PostEquipmentState("DISCONNECTED")
        If m_hPBX1 Then

            gResult = Mitai.mtClosePBX(m_hPBX1)
        End If
        m_hPBX1 = 0
        PostEquipmentState("RESTARTING")
        Initialized = False

ExitConnect:
        m_Connecting = False

        Exit Sub
HandleError:
        DealError(Err.Description & " @ Connect_Worker")
        Resume Next
    End Sub

    ''' <summary>
    ''' Background loop for a live connection. Each pass calls MonitorTimer. A True result means a
    ''' device still lacks a monitor, so the loop returns after 50 ms; otherwise it waits a second
    ''' and handles comms failures. A side flagged by CommsErrorProc has its feature and device
    ''' monitors stopped, its monitor map replaced and its handle closed. When both handles are 0
    ''' the loop ends and, after five seconds, posts DISCONNECTED and then RESTARTING.
    ''' </summary>
    Public Sub KeepAlive_Worker(state As Object)
        On Error GoTo HandleError

        Dim iResult As Integer
        Dim d As MitelDevice
        While Not m_Quit
            If MonitorTimer() Then
                Sleep(50)
            Else

                Sleep(1000)
                If bFail1 Then
                    If m_MonACD1 Then
                        iResult = Mitai.mtStopMonitor(m_MonACD1)
                    End If
                    If m_MonTrunk1 Then
                        iResult = Mitai.mtStopMonitor(m_MonTrunk1)
                    End If
                    ' Replacing the map drops every handle-to-device entry for this side. The
                    ' device handles are zeroed below, so MonitorTimer attaches them again after a
                    ' reopen.
                    m_Monitors1 = New dbPacket

                    ' m_Devices is locked while its values are walked and each Monitor1 is stopped
                    ' and set to 0.
                    SyncLock m_Devices
                        For Each d In m_Devices.Values
                            If d.Monitor1 Then iResult = Mitai.mtStopMonitor(d.Monitor1)
                            d.Monitor1 = 0
                        Next
                    End SyncLock
                    ' Three-second pause between stopping the monitors and closing the handle, the
                    ' same pause Disconnect uses.
                    Sleep(3000)

                    If m_hPBX1 Then iResult = Mitai.mtClosePBX(m_hPBX1)
                    m_hPBX1 = 0
                End If
                If bFail2 Then
                    If m_MonACD2 Then
                        iResult = Mitai.mtStopMonitor(m_MonACD2)
                    End If
                    If m_MonTrunk2 Then
                        iResult = Mitai.mtStopMonitor(m_MonTrunk2)
                    End If
                    m_Monitors2 = New dbPacket

                    SyncLock m_Devices
                        For Each d In m_Devices.Values
                            If d.Monitor2 Then iResult = Mitai.mtStopMonitor(d.Monitor2)
                            d.Monitor2 = 0
                        Next
                    End SyncLock
                    Sleep(3000)

                    If m_hPBX2 Then iResult = Mitai.mtClosePBX(m_hPBX2)

                    m_hPBX2 = 0
                End If
                ' With no second address m_hPBX2 stays 0, so losing the first handle alone ends
                ' the loop.
                If m_hPBX1 = 0 And m_hPBX2 = 0 Then
                    m_Quit = True
                    Exit While
                End If

            End If
        End While
        Sleep(5000)
        PostEquipmentInformation("Disconnecting")

        PostEquipmentState("DISCONNECTED")
        PostEquipmentInformation("Attemping to restart")
        PostEquipmentState("RESTARTING")


        Exit Sub
HandleError:
        DealError(Err.Description & " @ KeepAlive_Worker")
        Resume Next
    End Sub

    ''' <summary>
    ''' Called once per keep-alive pass. It first tries to reopen a closed handle, at most once per
    ''' 30 seconds with one timer for both sides. dLast starts as Nothing, so the first try is
    ''' immediate, and trying side 1 resets the timer, so side 2 waits for a later pass. It then
    ''' steps a round-robin index through m_MonitorList and attaches monitors for that device on
    ''' each open handle that lacks one. It returns True when that device lacked a monitor on either
    ''' side at entry.
    ''' </summary>
    Public Function MonitorTimer() As Boolean
        On Error GoTo HandleError
        ' Failing keeps the last open result, shared by both sides, so the same open error is not
        ' posted again on every retry.
        Static Failing As Integer = -1
        Static dLast As Date = Nothing
        Dim iResult As Integer
        Dim d As MitelDevice
        Dim iMon As Integer
        If m_hPBX1 = 0 And DateDiff(DateInterval.Second, dLast, Now) > 30 Then
            dLast = Now
            iResult = Mitai.mtOpenPBX(m_hPBX1, m_Ip, gAddrCommsErrorProc)
            If Failing <> iResult Then
                PostEquipmentInformation("Open 1: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
            End If
            Failing = iResult
            ' A failed open returns False, so KeepAlive_Worker waits a second, finds the handle
            ' still 0 and may end.
            If iResult Then
                Return False
            End If
            bFail1 = False

            iResult = Mitai.mtSetCallback(m_hPBX1, gAddrEventProc1)
            PostEquipmentInformation("Callbacks 1: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
            iResult = Mitai.mtActivateCallbacks(m_hPBX1)
            PostEquipmentInformation("Activate 1: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
            ' When callbacks cannot be activated, the handle value is set back to 0 and True asks
            ' for a quick next pass. The 30-second gate still spaces out the next open.
            If iResult Then
                m_hPBX1 = 0
                Return True
            End If

            iResult = Mitai.mtFeatureMonitor(m_hPBX1, iMon, Mitai.SX_ALL_ACD_DEVICES)
            PostEquipmentInformation("Monitor ACD 1: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
            If iResult = 0 Then
                m_MonACD1 = iMon
            End If
            iResult = Mitai.mtFeatureMonitor(m_hPBX1, iMon, Mitai.SX_ALL_TRUNKS)
            PostEquipmentInformation("Monitor Trunks 1: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
            If iResult = 0 Then
                m_MonTrunk1 = iMon
            End If
        End If
        If m_hPBX2 = 0 AndAlso Len(m_Ip2) > 0 AndAlso DateDiff(DateInterval.Second, dLast, Now) > 30 Then
            dLast = Now
            iResult = Mitai.mtOpenPBX(m_hPBX2, m_Ip2, gAddrCommsErrorProc)
            If Failing <> iResult Then
                PostEquipmentInformation("Open 2: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
            End If
            Failing = iResult
            If iResult Then
                Return False
            End If
            bFail2 = False
            iResult = Mitai.mtSetCallback(m_hPBX2, gAddrEventProc2)
            PostEquipmentInformation("Callbacks 2: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
            iResult = Mitai.mtActivateCallbacks(m_hPBX2)
            PostEquipmentInformation("Activate 2: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
            If iResult Then

                m_hPBX2 = 0

                Return True
            End If

            iResult = Mitai.mtFeatureMonitor(m_hPBX2, iMon, Mitai.SX_ALL_ACD_DEVICES)
            PostEquipmentInformation("Monitor ACD 2: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
            If iResult = 0 Then
                m_MonACD2 = iMon
            End If
            iResult = Mitai.mtFeatureMonitor(m_hPBX2, iMon, Mitai.SX_ALL_TRUNKS)
            PostEquipmentInformation("Monitor Trunks 2: " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
            If iResult = 0 Then
                m_MonTrunk2 = iMon
            End If
        End If
        ' aMon holds the split list and iMonitor the position in it, and both keep their values
        ' across calls. Starting at 999 forces a split on the first call, and the list is split
        ' again each time the index passes the end, so devices added by Monitor join from the next
        ' round. ",1001,1002," splits into "", "1001", "1002", ""; the empty entries match no
        ' device and are passed over without work.
        Static aMon(0) As String
        Static iMonitor As Integer = 999
        iMonitor = iMonitor + 1
        If iMonitor >= aMon.Length Then
            aMon = m_MonitorList.Split(New Char() {","c})
            iMonitor = 0
        End If
        d = Nothing
        If m_Devices.TryGetValue(aMon(iMonitor), d) Then
            ' This is evaluated before any monitor is added, so True reflects the state at entry.
            ' When no second address is set Monitor2 stays 0, so any listed device that is found
            ' gives True.
            MonitorTimer = d.Monitor1 = 0 Or d.Monitor2 = 0
            If m_hPBX1 Then
                If d.Monitor1 = 0 Then
                    MonitorDevice(1, d)
                End If
            End If
            If m_hPBX2 Then
                If d.Monitor2 = 0 Then
                    MonitorDevice(2, d)
                End If
            End If
        End If

        Exit Function
HandleError:
        DealError(Err.Description & " @ MonitorTimer")
        Resume Next
    End Function

    ''' <summary>
    ''' Registered with every mtOpenPBX call. It only raises bFail1 or bFail2 for the reported
    ''' handle and logs the error; KeepAlive_Worker does the teardown on its own thread.
    ''' </summary>
    Public Sub CommsErrorProc(hPBX As Integer, iReason As Integer)

        If hPBX = m_hPBX1 Then bFail1 = True
        If hPBX = m_hPBX2 Then bFail2 = True
        Common.DiagnosticsOutput("Comms Error: " & hPBX & ", Data: " & iReason)
        PostEquipmentInformation("Comms Error: " & hPBX & ", Data: " & iReason)

    End Sub
    ''' <summary>
    ''' Callback registered on the first handle. It tags events with 1, so ProcessEvent uses
    ''' m_Monitors1 and reports PBX 1; EventProc2 does the same for the second handle.
    ''' </summary>
    Public Sub EventProc1(ByRef pEvent As Mitai.mtEvent, iNotUsed As Integer)
        On Error GoTo HandleError

        ProcessEvent(1, pEvent)

        Exit Sub
HandleError:
        DealError(Err.Description & " @ EventProc1")
        Resume Next
    End Sub

    Public Sub EventProc2(ByRef pEvent As Mitai.mtEvent, iNotUsed As Integer)
        On Error GoTo HandleError

        ProcessEvent(2, pEvent)

        Exit Sub
HandleError:
        DealError(Err.Description & " @ EventProc2")
        Resume Next
    End Sub


    ''' <summary>
    ''' Stops the four system-wide feature monitors, pauses three seconds, closes both handles, sets
    ''' m_Quit to end KeepAlive_Worker and shuts Mitai down. It is refused while a connection
    ''' attempt is running.
    ''' </summary>
    Public Function Disconnect() As dbResult Implements Interfaces.IEquipment.Disconnect
        On Error GoTo HandleError

        Dim e As New dbPacket
        Dim iResult As Integer

        If m_Connecting Then
            Return New dbResult("FAILURE", "WRONGSTATE")
        Else

            PostEquipmentInformation("Disconnecting")
            PostEquipmentState("DISCONNECTED")
            If m_MonACD1 Then iResult = Mitai.mtStopMonitor(m_MonACD1)
            If m_MonACD2 Then iResult = Mitai.mtStopMonitor(m_MonACD2)
            If m_MonTrunk1 Then iResult = Mitai.mtStopMonitor(m_MonTrunk1)
            If m_MonTrunk2 Then iResult = Mitai.mtStopMonitor(m_MonTrunk2)
            System.Threading.Thread.Sleep(3000)
            If m_hPBX1 Then iResult = Mitai.mtClosePBX(m_hPBX1)

            If m_hPBX2 Then iResult = Mitai.mtClosePBX(m_hPBX2)
            m_hPBX1 = 0
            m_hPBX2 = 0
            m_Quit = True
            iResult = Mitai.mtShutdown()
            Initialized = False
            ' The returned result reflects mtShutdown alone; results from stopping monitors or
            ' closing handles are not reported.
            If iResult = 0 Then
                Disconnect = New dbResult("SUCCESS")
            Else
                Disconnect = New dbResult("FAILURE", "UNDERLYING", Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
            End If
        End If

        Exit Function
HandleError:
        DealError(Err.Description & " @ Disconnect")
        Resume Next
    End Function

    ''' <summary>
    ''' Sets a device feature on the handle chosen by the device's PBX field. An unknown device
    ''' gives NOENTITY and an unknown feature gives COMMANDNOTSUPPORTED. Otherwise the last Mitai
    ''' result becomes SUCCESS, or an UNDERLYING failure with its text.
    ''' </summary>
    Public Function FeatureCommand(Packet As dbPacket) As dbResult Implements Interfaces.IEquipment.FeatureCommand
        On Error GoTo HandleError

        Dim I As Integer
        Dim sDevice As String
        Dim sState As String = ""
        Dim d As MitelDevice
        Dim iPbx As Int32
        sDevice = CStr(Packet.Value("Device"))
        sState = CStr(Packet.Value("State"))
        d = Nothing
        If Not (m_Devices.TryGetValue(sDevice, d)) Then
            Return New dbResult("FAILURE", "NOENTITY")
        End If
        ' PBX 2 selects the second handle; any other value selects the first.
        iPbx = IIf(d.PBX = 2, m_hPBX2, m_hPBX1)

        Select Case UCase(Packet.Value("Feature"))
            Case "DND"
                ' An empty State or OFF turns the feature off, and any other text turns it on. For
                ' FORWARD the State text is the forward destination.
                If Len(sState) = 0 Or UCase(sState) = "OFF" Then
                    I = Mitai.mtAlterDeviceFeature(iPbx, sDevice, Mitai.SX_FEAT_DND, 0)
                Else
                    I = Mitai.mtAlterDeviceFeature(iPbx, sDevice, Mitai.SX_FEAT_DND, 1)

                End If

            Case "FORWARD"
                If Len(sState) = 0 Or UCase(sState) = "OFF" Then
                    I = Mitai.mtAlterDeviceFeatureString(iPbx, sDevice, Mitai.SX_FEAT_CFALWAYS, 0, "")
                Else
                    I = Mitai.mtAlterDeviceFeatureString(iPbx, sDevice, Mitai.SX_FEAT_CFALWAYS, 1, sState)


                End If
            Case "MAKEBUSY"

                ' MAKEBUSY reads State as a number. "0", "OFF" or any text that does not start
                ' with digits gives Val 0 and clears make-busy. "5" sets make-busy and then reason
                ' code 5, and only the second call's result is reported.
                If Val(sState) = 0 Or UCase(sState) = "OFF" Then

                    I = Mitai.mtAlterDeviceFeatureString(iPbx, sDevice, Mitai.SX_FEAT_ACD_MAKE_BUSY, 0, "")

                Else

                    I = Mitai.mtAlterDeviceFeature(iPbx, sDevice, Mitai.SX_FEAT_ACD_MAKE_BUSY, 1)
                    I = Mitai.mtAlterDeviceFeatureInteger(iPbx, sDevice, Mitai.SX_FEAT_ACD_MKBSY_CODE, 1, CInt(Val(sState)))
                End If
            ' An account code applies to a call, so this builds a SETACCOUNTCODE command for the
            ' device's connection in CONNECTED state and returns ConnectionCommand's result.
            Case "ACCOUNTCODE"
                Dim pcmd As New dbPacket
                pcmd.Value("Command") = "SETACCOUNTCODE"
                pcmd.Value("Device") = sDevice
                pcmd.Value("Connection") = GetConnection(sDevice, "#CONNECTED").Id
                pcmd.Value("Code") = sState
                Return ConnectionCommand(pcmd)

            Case Else
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        End Select
        If I = 0 Then
            FeatureCommand = New dbResult("SUCCESS")
        Else
            FeatureCommand = New dbResult("FAILURE", "UNDERLYING", Mitai.mtGetText(Mitai.SX_ERROR_CODE, I))
        End If

        Exit Function
HandleError:
        DealError(Err.Description & " @ FeatureCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' Answers host queries for the exclusive-start flag, the configuration packet and a fixed
    ''' capability list. Any other name gives Nothing.
    ''' </summary>
    Public Function GetProperty(sProperty As String) As Object Implements Interfaces.IEquipment.GetProperty
        On Error GoTo HandleError


        Select Case UCase(sProperty)
            Case "EXCLUSIVESTART"
                Return True
            Case "CONFIGURATION"
                Return m_Config
            Case "CAPABILITIES"
                Return New dbPacket("Capabilities", "Agent=Yes" &
                                    ",AgentLogin=AgentId" &
                                    ",AgentLogout=" &
                                    ",BlindTransfer=Yes" &
                                    ",ClearHold=Yes" &
                                    ",Conference=Yes" &
                                    ",Deflect=Yes" &
                                    ",Pickup=Yes" &
                                    ",VoiceMail=No" &
                                    ",Volume=No" &
                                    ",ReverseTrunk=No" &
                                    ",NoSnapshotTrunks=0")

        End Select
        Return Nothing

        Exit Function
HandleError:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Function

    ''' <summary>
    ''' Accepts any property name and changes nothing.
    ''' </summary>
    Public Sub SetProperty(sProperty As String, oValue As Object) Implements Interfaces.IEquipment.SetProperty
        On Error GoTo HandleError

        Dim sProp As String = UCase(sProperty)
        Exit Sub
HandleError:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Sub

    ''' <summary>
    ''' Keeps the configuration and writes the Mitai driver and its runtime libraries from embedded
    ''' resources into the application folder, so they are present before Connect loads them.
    ''' </summary>
    Public Function Initialize(Config As dbPacket) As dbResult Implements Interfaces.IEquipment.Initialize
        On Error GoTo HandleError

        m_Config = Config
        UpdateFile(My.Resources.DataServices100, "DataServices100.dll")
        UpdateFile(My.Resources.GPACT100, "GPACT100.dll")
        UpdateFile(My.Resources.MitaiDriver100, "MitaiDriver100.dll")

        UpdateFile(My.Resources.msvcp100, "MSVCP100.dll")
        UpdateFile(My.Resources.msvcr100, "MSVCR100.dll")

        Initialize = New dbResult("SUCCESS")

        Exit Function
HandleError:
        DealError(Err.Description & " @ Initialize")
        Resume Next
    End Function

    ''' <summary>
    ''' Writes the bytes to the named file in the application folder. A file that already exists is
    ''' left as it is, so changed resource bytes do not replace a file already on disk.
    ''' </summary>
    Private Sub UpdateFile(Bytes() As Byte, sFilename As String)
        On Error GoTo HandleError
        Dim FileStream As FileStream
        sFilename = My.Application.Info.DirectoryPath & "\" & sFilename
        If Exist(sFilename) Then Exit Sub
        FileStream = New FileStream(sFilename, FileMode.OpenOrCreate)
        FileStream.Write(Bytes, 0, Bytes.Length)
        FileStream.Close()

        Exit Sub
HandleError:
        DealError(Err.Description & " @ UpdateFile")
        Resume Next
    End Sub


    ''' <summary>
    ''' Queues GetDirectory_Worker and returns PENDING. The result arrives as a Directory equipment
    ''' event, or as information text when the fetch fails.
    ''' </summary>
    Public Function GetDirectory() As dbResult Implements Interfaces.IEquipment.GetDirectory
        On Error GoTo HandleError

        ThreadPool.QueueUserWorkItem(AddressOf GetDirectory_Worker)

        Return New dbResult("PENDING")

        Exit Function
HandleError:
        DealError(Err.Description & " @ GetDirectory")
        Resume Next
    End Function


    ''' <summary>
    ''' Logs into the system's web administration pages with the configured User and Password,
    ''' exports CSV tables and turns them into a Directory packet with Extensions, Agents, Trunks
    ''' and Groups sub-packets. The login is a POST whose response script sets cookies. The
    ''' parentsessionid from that response and a sessionid taken from the next page are added to
    ''' CookieJar by hand, because DoGet and DoPost use a fresh cookie container for each request.
    ''' Each export is a POST that names a download path, followed by a GET of that CSV. Nothing is
    ''' fetched when the user or password is blank.
    ''' </summary>
    Public Sub GetDirectory_Worker(state As Object)
        On Error GoTo HandleError

        Dim dt As New dbPacket("Directory")
        Dim det As dbPacket = dt.SubPacket("Extensions", True)
        Dim dag As dbPacket = dt.SubPacket("Agents", True)
        Dim dlg As dbPacket = dt.SubPacket("Trunks", True)
        Dim dgr As dbPacket = dt.SubPacket("Groups", True)

        Dim sUser As String
        Dim sPassword As String
        Dim sUrl As String
        Dim vCookie() As String
        Dim bDebug, bSeperate As Boolean
        Dim sText As String
        Dim sResponse, sParentId, sCookie As String
        sUser = CStr(m_Config.Value("User"))
        sPassword = CStr(m_Config.Value("Password"))
        sUrl = CStr(m_Config.Value("IP"))

        If Len(sUser) = 0 Or Len(sPassword) = 0 Then
            Exit Sub
        End If
        PostEquipmentInformation("Fetching directory")

        sParentId = ""
        sCookie = ""
        Dim bStop As Boolean = True
        ' certificate verification will fail as the certificate
        ' was generated at runtime and has a CNAME not "localhost"
        ' therefore override the verification method
        ServicePointManager.ServerCertificateValidationCallback = AddressOf CheckCertificate

        ' second parameter should be initial credentials to be
        ' used when logging in to the web server
        vCookie = DoPost("https://" & sUrl & "/esm_validate.asp", $"hiddenUid={sUser}&hiddenPwd={sPassword}", CookieJar).Split(New Char() {";"c})

        ' The login response is split on ";" so each script statement can be checked on its own. A
        ' busy marker in the first piece ends the fetch.
        If vCookie(0).Contains("WEBSERVER_BUSY") Then
            PostEquipmentInformation("Directory Failed - WebServer Busy")
            Exit Sub
        End If
        ' Each document.cookie statement is stripped down to name=value. The fetch only goes on
        ' when one of them reads exactly isPasswordExpired=0, and parentsessionid is taken from
        ' the text after "=".
        For Each sText In vCookie

            If sText.Contains("document.cookie") Then
                sText = sText.Replace("document.cookie=""", "")
                sText = sText.Replace("""", "")
                If sText = "isPasswordExpired=0" Then bStop = False
                If sText.Contains("parentsessionid") Then
                    sParentId = sText.Split(New Char() {"="c})(1)
                End If
            End If
        Next
        If bStop Then
            PostEquipmentInformation("Directory Failed - Password expired")
            Exit Sub
        End If
        CookieJar.Add(New Cookie("parentsessionid", sParentId))

        sResponse = DoGet("https://" & sUrl & "/esm_startTools.asp?roleId=2&sessionMd=0", CookieJar)

        ' The session id sits in the page script as document.cookie = "sessionid=...". The text is
        ' cut to that statement, then to the value before the closing quote. A page without it
        ' makes IndexOf return -1 and Substring throw, which HandleError logs before carrying on.
        sResponse = sResponse.Substring(sResponse.IndexOf("document.cookie = ""sessionid="))
        sResponse = sResponse.Substring(sResponse.IndexOf("sessionid="))
        sText = sResponse.Substring(0, sResponse.IndexOf(""""))

        sCookie = sText.Split(New Char() {"="c})(1)

        CookieJar.Add(New Cookie("sessionid", sCookie))

        bDebug = IsTrue(CStr(m_Config.Value("Debug")))
        bSeperate = False
        Dim sInfo() As String = {
                                "Telephone Directory Assignment",
                                "Agent ID Assignment",
                                "Hunt Group Assignment",
                                "Voice Mail Port Assignment",
                                "Trunk Group Assignment"}

        ' The Debug option widens the list to many more tables. The extra tables are fetched and
        ' saved, but they have no Case below, so they add nothing to the packet.
        If bDebug Then
            sInfo = {"Telephone Directory Assignment",
                                "Agent ID Assignment",
                                "Hunt Group Assignment",
                                "Voice Mail Port Assignment",
                                "Trunk Group Assignment",
                                "Multiline IP Set Configuration",
                                "Single Line IP Set Configuration",
                                "Analog Set Assignment",
"System Speed Call Assignment",
"System Administrator Policies",
"User Authorization Profiles",
"User Configuration",
"Attendant Softkey Assignment",
"IP Console Configuration",
"Agent Skill Group Assignment",
"Wireless Phones IP Set Configuration",
"ACD Express Group Assignment",
"Path Assignment",
"Personal Ring Group Assignment",
"Change Attribute Assignment",
"Ring Group Assignment",
"Page Group Assignment",
"Department Assignment",
"Location Assignment"}
        End If
        For Each sInfoCategory As String In sInfo
            PostEquipmentInformation("Fetching: " & sInfoCategory)
            Dim sRequest As String = "ApplicationID=GenericForms&FunctionID=FI_Read&ActionID=Action_ID_Export_Exec&ActionArgs=range%3D0%7CpagesVal%3Dundefined%7Ctype%3D0&ActionKey=0"
            ' The trunk table is requested with a different argument form from the other tables,
            ' which carry a %7EGDM suffix after the table name.
            If sInfoCategory = "Trunk Group Assignment" Then
                sRequest &= $"%3D1&FunctionArgs={sInfoCategory.Replace(" ", "+")}"
            Else
                sRequest &= $"&FunctionArgs={sInfoCategory.Replace(" ", "+")}%7EGDM"

            End If


            sResponse = DoPost("https://" & sUrl & "/uwi/pe/uwi_DoPEAction.asp",
                                    sRequest, CookieJar)

            ' The response names the export file. The path fetched next runs from the first "/"
            ' after Action_ID_Export_Exec up to and including "csv"; the +3 keeps those three
            ' letters.
            sResponse = sResponse.Substring(sResponse.IndexOf("Action_ID_Export_Exec"))
            sResponse = sResponse.Substring(sResponse.IndexOf("/"), sResponse.IndexOf("csv") - sResponse.IndexOf("/") + 3)


            Dim sText2 As String = DoGet("https://" & sUrl & sResponse, CookieJar)
            ' Each table's raw text is saved under c:\temp\Mitel with LF turned into CRLF. In
            ' debug mode each parsed line is appended again to the same file.
            My.Computer.FileSystem.WriteAllText("c:\temp\Mitel\" & sInfoCategory & ".txt", Replace(sText2, vbLf, vbCrLf), False)
            Dim aText2() As String = sText2.Split(New Char() {vbLf})

            ' Entries 0 to 2 and the last two entries of the split are skipped as header and
            ' trailer. For an export that splits into 10 entries, indices 3 to 7 are read.
            For I As Integer = 3 To aText2.Length - 3
                Dim detx As New dbPacket("Device")
                If bDebug Then My.Computer.FileSystem.WriteAllText("c:\temp\Mitel\" & sInfoCategory & ".txt", aText2(I) & vbCrLf, True)
                Dim sLine As String = aText2(I)
                Select Case sInfoCategory
                    ' GetParam fields are 1-based. In the directory table, field 2 gives the
                    ' number and field 1 the name.
                    Case "Telephone Directory Assignment"
                        detx.Value("ShortName") = GetParam(sLine, 2)
                        detx.Value("Name") = GetParam(sLine, 1)
                        det.Append(detx)

                    Case "Voice Mail Port Assignment"
                        detx.Value("ShortName") = GetParam(sLine, 2)

                        detx.Value("Name") = "VM"
                        det.Append(detx)

                    Case "Agent ID Assignment"
                        detx.Value("ShortName") = GetParam(sLine, 1)
                        detx.Value("Name") = GetParam(sLine, 5)
                        dag.Append(detx)

                    Case "Hunt Group Assignment"
                        ' A blank line ends the hunt-group table, while the trunk table skips
                        ' blank lines and reads on.
                        If Len(sLine) = 0 Then Exit For
                        detx.Value("ShortName") = GetParam(sLine, 1)
                        detx.Value("Name") = GetParam(sLine, 4)
                        dgr.Append(detx)

                    Case "Trunk Group Assignment"
                        If Len(sLine) = 0 Then Continue For
                        ' Trunk rows only start after this exact header row; bSeperate stays False
                        ' before it, so earlier rows are ignored. In each later row, field 3
                        ' becomes a trunk named "L" plus that number, the form MonitorDevice
                        ' treats as a trunk.
                        If sLine = "Trunk Group Number,Member,Trunk Number," Then
                            bSeperate = True

                        ElseIf Not bSeperate Then


                        Else
                            detx.Value("ShortName") = "L" & GetParam(sLine, 3)
                            detx.Value("Name") = "Trunk " & GetParam(sLine, 3)
                            dlg.Append(detx)

                        End If
                End Select
            Next


        Next
        PostEquipmentEvent("Directory", dt)

        ' Logs out of the web session after the directory has been posted.
        DoGet("https://" & sUrl & "/esm_LogOutAppSelTool.asp", CookieJar)

        Exit Sub
HandleError:
        DealError(Err.Description & " @ GetDirectory_Worker")
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns the iParam-th (1-based) field of a CSV line and honours double quotes. The scan
    ''' counts commas outside quotes until iParam-1 have passed, then stops at the first character
    ''' of the wanted field. GetParam("a,b,c", 2) stops at index 3 and returns b. A field that
    ''' starts with a quote runs to the next quote, so "x,y",z with 1 gives x,y. Asking for a field
    ''' past the last one gives an empty string.
    ''' </summary>
    Public Function GetParam(sText As String, iParam As Integer) As String
        Dim bReal As Boolean
        Dim sData As String = ""
        Dim iChar As Integer
        iParam -= 1
        bReal = True
        For iChar = 1 To Len(sText)
            If iParam <= 0 Then Exit For
            If bReal And Mid(sText, iChar, 1) = "," Then
                iParam -= 1
            ElseIf Mid(sText, iChar, 1) = """" Then
                bReal = Not bReal
            End If
        Next
        sText = Mid(sText, iChar)
        If Left(sText, 1) = """" Then
            sText = Mid(sText, 2)

            ' Appending the delimiter guarantees that InStr finds one, so a last field with no
            ' closing quote or comma is returned whole.
            Return Left(sText, InStr(sText & """", """") - 1)
        Else
            Return Left(sText, InStr(sText & ",", ",") - 1)

        End If
    End Function

    ''' <summary>
    ''' Performs a GET with the jar's cookies and returns the whole response body as text. Cookies
    ''' the server sets land in this request's own container and are not copied back to the jar.
    ''' </summary>
    Public Function DoGet(url As String, cookieJar As CookieCollection) As String

        Dim request As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)

        request.Method = "GET"

        request.CookieContainer = New CookieContainer()
        request.CookieContainer.Add(New Uri(url), cookieJar)

        Return New StreamReader(request.GetResponse().GetResponseStream()).ReadToEnd()
    End Function

    ''' <summary>
    ''' Works like DoGet for a POST. The body is postData encoded as UTF-8, with its byte count as
    ''' Content-Length, and no content type is set here.
    ''' </summary>
    Public Function DoPost(url As String, postData As String, cookieJar As CookieCollection) As String

        Dim request As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)

        request.Method = "POST"

        request.CookieContainer = New CookieContainer()
        request.CookieContainer.Add(New Uri(url), cookieJar)
        Dim byteData() As Byte = Encoding.UTF8.GetBytes(postData)
        request.ContentLength = byteData.Length
        request.GetRequestStream.Write(byteData, 0, byteData.Length)

        Return New StreamReader(request.GetResponse().GetResponseStream()).ReadToEnd()
    End Function

    ''' <summary>
    ''' Certificate callback that GetDirectory_Worker installs on ServicePointManager, which applies
    ''' it to HTTPS requests made through HttpWebRequest in this application domain. A certificate
    ''' with no policy errors passes. Otherwise it passes only when the sender is an HttpWebRequest
    ''' whose host, or host:port authority, equals the configured IP ignoring case, and never when
    ''' IP is blank.
    ''' </summary>
    Public Function CheckCertificate(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal sslPolicyErrors As SslPolicyErrors) As Boolean
        If sslPolicyErrors = System.Net.Security.SslPolicyErrors.None Then Return True
        ' the phone system's own certificate is only accepted for its configured address
        Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
        If request Is Nothing Then Return False
        Dim sHost As String = CStr(m_Config.Value("IP"))
        Return Len(sHost) > 0 AndAlso (String.Equals(request.RequestUri.Host, sHost, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(request.RequestUri.Authority, sHost, StringComparison.OrdinalIgnoreCase))
    End Function
    ''' <summary>
    ''' Registers a device, puts it at the end of the monitor list and returns PENDING. The monitors
    ''' themselves are attached later by MonitorTimer on the keep-alive thread. A device that is
    ''' already known keeps its record and class type.
    ''' </summary>
    Public Function Monitor(sDevice As String, sClassType As String, sUserId As String) As dbResult Implements Interfaces.IEquipment.Monitor
        On Error GoTo HandleError
        Dim d As MitelDevice = Nothing

        If Not (m_Devices.TryGetValue(sDevice, d)) Then
            d = New MitelDevice
            d.ShortName = sDevice
            d.ClassType = sClassType
            m_Devices.Add(sDevice, d)
        End If
        ' Removing ",name," first avoids duplicates: with ",A,B,", monitoring A gives ",B,A,".
        m_MonitorList = Replace(m_MonitorList, "," & sDevice & ",", ",") & sDevice & ","

        Return New dbResult("PENDING")


        Exit Function
HandleError:
        DealError(Err.Description & " @ Monitor")
        Resume Next
    End Function

    ''' <summary>
    ''' Attaches monitors for one device on handle 1 or 2 and records each monitor handle in that
    ''' side's map, so events can be traced back to the device. DT devices are monitored as a trunk
    ''' ("L" plus a positive number) or as a peer, and report ONLINE or OFFLINE. Other devices are
    ''' classed by mtLineInformation: sets get a device monitor plus intersect monitors, groups get
    ''' one monitor per member, and anything else gets a plain monitor. Feature monitoring and an
    ''' agent snapshot follow, and result 1283 is treated like 0 throughout.
    ''' </summary>
    Public Sub MonitorDevice(iPbx As Integer, dev As MitelDevice)
        On Error GoTo HandleError

        Dim I, iMembers, iResult, hPbx, hMon, hMon2 As Int32
        Dim s, s2, sClass, sIntersect As String
        Dim e As New dbPacket
        Dim j As Integer
        Dim k As Integer
        Dim bFirst As Boolean
        ' Fixed-size space buffers that Mitai fills: s takes the translated number list and s2 the
        ' line information.
        s2 = Space(200)
        s = Space(1000)
        hPbx = IIf(iPbx = 2, m_hPBX2, m_hPBX1)
        If hPbx = 0 Then Exit Sub

        ' FirstTime is cleared on the first attempt, so retries from MonitorTimer do not repeat
        ' the success or failure messages.
        bFirst = dev.FirstTime
        dev.FirstTime = False
        If dev.ClassType = "DT" Then
            ' "L5" is trunk 5. "L" or "LX" gives Val 0 and is monitored as a peer under its name
            ' as it stands.
            If UCase(Left(dev.ShortName, 1)) = "L" AndAlso Val(Mid(dev.ShortName, 2)) > 0 Then
                iResult = Mitai.mtMonitorTrunk(hPbx, hMon, CInt(Val(Mid(dev.ShortName, 2))))
            Else
                iResult = Mitai.mtMonitorPeer(hPbx, hMon, dev.ShortName)
            End If
            If iResult = 0 Or iResult = 1283L Then
                If bFirst Then
                    PostEquipmentInformation("Monitor success: " & dev.ShortName & "  (trunk)")
                End If
                e.Value("State") = "ONLINE"
            Else
                If bFirst Then
                    PostEquipmentInformation("Monitor fail: " & dev.ShortName & "  (trunk) - " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
                End If
                e.Value("State") = "OFFLINE"
            End If
            PostDeviceEvent("Update", dev.ShortName, e)
            If iPbx = 2 Then
                dev.Monitor2 = hMon
                m_Monitors2.Value("mon" & hMon) = dev.ShortName
                Exit Sub
            End If
            dev.Monitor1 = hMon
            m_Monitors1.Value("mon" & hMon) = dev.ShortName
            Exit Sub
        End If


        ' mtTranslateAll returns k numbers in s, each in a 40-character slot whose first 32
        ' characters hold the number. mtLineInformation sets j to the line type and iMembers to
        ' the member count.
        iResult = Mitai.mtTranslateAll(hPbx, dev.ShortName, k, s)
        j = 0
        iResult = Mitai.mtLineInformation(hPbx, dev.ShortName, j, iMembers, s2)
        s2 = ZTrim(s2)

        Select Case j
            Case 9212
VoiceSet:
                iResult = Mitai.mtMonitor(hPbx, hMon, dev.ShortName)
                If iPbx = 2 Then
                    dev.Monitor2 = hMon
                    m_Monitors2.Value("mon" & hMon) = dev.ShortName
                Else
                    dev.Monitor1 = hMon
                    m_Monitors1.Value("mon" & hMon) = dev.ShortName
                End If
                If bFirst Then
                    If iResult = 0 Or iResult = 1283L Then
                        PostEquipmentInformation("Monitor success: " & dev.ShortName & "  (voice set)")
                    Else
                        PostEquipmentInformation("Monitor fail: " & dev.ShortName & "  (voice set) - " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
                    End If
                End If
                ' When there is more than one number, each number other than the set's own gets an
                ' intersect monitor, recorded as "set:number", e.g. "1001:2001". Any * or # in
                ' that number is recorded as _.
                If k > 1 Then
                    For I = 1 To k
                        sIntersect = ZTrim(Left(s, 32))
                        ' Moves on to the next 40-character slot.
                        s = Mid(s, 41)
                        If dev.ShortName = sIntersect Then Continue For
                        iResult = Mitai.mtMonitorIntersect(hPbx, hMon2, dev.ShortName, sIntersect)
                        If bFirst Then
                            If iResult = 0 Or iResult = 1283L Then
                                PostEquipmentInformation("Monitor success: " & dev.ShortName & "-" & sIntersect & "  (intersect)")
                            Else
                                PostEquipmentInformation("Monitor fail: " & dev.ShortName & "-" & sIntersect & "  (intersect) - " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
                            End If
                        End If
                        sIntersect = Replace(Replace(sIntersect, "*", "_"), "#", "_")
                        If iPbx = 2 Then
                            m_Monitors2.Value("mon" & hMon2) = dev.ShortName & ":" & sIntersect
                        Else
                            m_Monitors1.Value("mon" & hMon2) = dev.ShortName & ":" & sIntersect
                        End If
                    Next
                End If
            Case 9208
                ' NewMCG chooses whether this line type is monitored like a voice set or member by
                ' member like a group.
                If IsTrue(CStr(m_Config.Value("NewMCG"))) Then
                    GoTo VoiceSet
                End If
                GoTo GroupBox
            Case 9210, 9211
GroupBox:
                ' The line monitor is opened only to check that the group can be monitored, then
                ' stopped straight away. Members are monitored one by one and recorded as
                ' "group:A", "group:B" and so on, since ChrW(65) is A. The device's own Monitor1
                ' and Monitor2 are not set on this path.
                iResult = Mitai.mtMonitor(hPbx, hMon, dev.ShortName)
                sClass = IIf(j = 9208, "(multicall group)", IIf(j = 9211, "(keyline)", "(hunt group)"))
                If True Or j <> 9211 Then
                    If iResult = 0 Or iResult = 1283L Then

                        iResult = Mitai.mtStopMonitor(hMon)
                        For I = 0 To iMembers - 1
                            iResult = Mitai.mtMonitorMember(hPbx, hMon2, dev.ShortName, I)
                            If bFirst Then
                                If iResult = 0 Or iResult = 1283L Then
                                    PostEquipmentInformation("Monitor success: " & dev.ShortName & ":" & ChrW(65 + I) & " " & sClass)
                                Else
                                    PostEquipmentInformation("Monitor fail: " & dev.ShortName & ":" & ChrW(65 + I) & " " & sClass & " - " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
                                End If
                            End If
                            If iPbx = 2 Then
                                m_Monitors2.Value("mon" & hMon2) = dev.ShortName & ":" & ChrW(65 + I)
                            Else
                                m_Monitors1.Value("mon" & hMon2) = dev.ShortName & ":" & ChrW(65 + I)
                            End If
                        Next
                        ' iResult is set to 0 after the members, so the feature-monitoring and
                        ' snapshot steps below still run.
                        iResult = 0
                    End If
                End If
            ' Any other line type gets a plain monitor, including type 0 when the number is
            ' unknown. A 1221 result from mtMonitor is also labelled as no device, and an OFFLINE
            ' update is posted here whatever the result.
            Case Else
                iResult = Mitai.mtMonitor(hPbx, hMon, dev.ShortName)

                If j = 0 Then
                    sClass = "(No device)"
                ElseIf iResult = 1221L Then
                    sClass = "(No device)"
                Else
                    sClass = "(type " & j & ")"
                End If

                If bFirst Then
                    If iResult = 0 Or iResult = 1283L Then
                        PostEquipmentInformation("Monitor success: " & dev.ShortName & ":" & ChrW(64 + I) & " " & sClass)
                    Else
                        PostEquipmentInformation("Monitor fail: " & dev.ShortName & ":" & ChrW(64 + I) & " " & sClass & " - " & Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
                    End If
                End If
                PostDeviceEvent("Update", dev.ShortName, New dbPacket("Packet", "State=OFFLINE"))
                If iPbx = 2 Then
                    dev.Monitor2 = hMon
                    m_Monitors2.Value("mon" & hMon) = dev.ShortName
                Else
                    dev.Monitor1 = hMon
                    m_Monitors1.Value("mon" & hMon) = dev.ShortName
                End If

        End Select

        ' Feature monitoring starts only after a successful monitor, and the agent snapshot runs
        ' only when feature monitoring also succeeds.
        If iResult = 0 Or iResult = 1283 Then
            iResult = Mitai.mtMonitorDeviceFeatures(hPbx, hMon)
        End If
        If iResult = 0 Then SnapshotAgent(0, dev)

        Exit Sub
HandleError:
        DealError(Err.Description & " @ MonitorDevice")
        Resume Next
    End Sub

    ''' <summary>
    ''' Pool-thread wrapper that lets events queue a snapshot without waiting on it. Passing 0 makes
    ''' SnapshotAgent use the device's own PBX.
    ''' </summary>
    Public Sub SnapshotAgent_Async(state As Object)
        On Error GoTo HandleError
        Dim dev As MitelDevice
        dev = DirectCast(state, MitelDevice)

        SnapshotAgent(0, dev)
        Exit Sub
HandleError:
        DealError(Err.Description & " @ SnapshotAgent_Async")
        Resume Next
    End Sub
    ''' <summary>
    ''' Queries a device's agent, make-busy, DND, message and forward state and posts the results. A
    ''' logged-in agent gives AgentLogin on the device and an update for the agent. If no agent is
    ''' logged in but m_Agents remembers one for the device, AgentLogout and a LOGGEDOUT update are
    ''' posted for that agent. The map is then rewritten with the current agent, which may be empty;
    ''' iPbx 0 means use dev.PBX.
    ''' </summary>
    Public Sub SnapshotAgent(iPbx As Integer, dev As MitelDevice)
        On Error GoTo HandleError

        Dim hPbx As Integer
        Dim iResult, iBusy, iDnd, iMsg As Integer
        Dim sAgent As String = Space(36)
        Dim sFwd As String = Space(36)
        Dim dp As New dbPacket

        If dev Is Nothing Then Exit Sub
        If iPbx = 0 Then
            iPbx = dev.PBX
        End If
        hPbx = IIf(iPbx = 2, m_hPBX2, m_hPBX1)

        ' Waits a second before querying, and the query itself is serialised on mrSnap.
        Sleep(1000)
        SyncLock mrSnap

            iResult = Mitai.mtQueryDeviceFeature(hPbx, dev.ShortName, sAgent, iBusy, iDnd, iMsg, sFwd)
        End SyncLock
        sAgent = ZTrim(sAgent)
        If Len(sAgent) > 0 Then

            Dim dpx As New dbPacket
            dpx.Value("Agent") = sAgent
            PostDeviceEvent("AgentLogin", dev.ShortName, dpx)
            dpx = New dbPacket
            ' An agent id that differs from the device number also gets State ONHOOK. Make-busy on
            ' (iBusy nonzero) is reported as BUSY.
            If dev.ShortName <> sAgent Then dpx.Value("State") = "ONHOOK"
            dpx.Value("AgentState") = IIf(iBusy <> 0, "BUSY", "AVAILABLE")
            PostDeviceEvent("Update", sAgent, dpx)
        ElseIf Len(m_Agents.Value("d" & dev.ShortName)) > 0 Then
            sAgent = m_Agents.Value("d" & dev.ShortName)


            Dim dpx As New dbPacket
            dpx.Value("Agent") = sAgent
            PostDeviceEvent("AgentLogout", dev.ShortName, dpx)

            If True Or dev.ShortName <> sAgent Then
                dpx = New dbPacket
                dpx.Value("State") = "OFFLINE"
                dpx.Value("AgentState") = "LOGGEDOUT"
                PostDeviceEvent("Update", sAgent, dpx)
            End If


        End If
        ' Both map directions are written on every snapshot; with no agent, the device maps to an
        ' empty agent.
        m_Agents.Value("d" & dev.ShortName) = sAgent
        m_Agents.Value("a" & sAgent) = dev.ShortName
        ' Result 1245 clears AgentState on the device.
        If iResult = 1245L Then
            dp.Value("AgentState", True) = ""
        End If
        dp.Value("DndState") = IIf(iDnd <> 0, "ON", "OFF")
        dp.Value("MessageState") = IIf(iMsg <> 0, "ON", "OFF")

        ' The forward buffer's first character is code 1 when forwarding is on, and the
        ' destination starts at its fifth character. Anything else reports OFF.
        If AscW(Left(sFwd, 1)) = 1 Then
            dp.Value("ForwardState") = ZTrim(Mid(sFwd, 5))

        Else
            dp.Value("ForwardState") = "OFF"
        End If
        PostDeviceEvent("Update", dev.ShortName, dp)


        Exit Sub
HandleError:
        DealError(Err.Description & " @ SnapshotAgent")
        Resume Next
    End Sub


    ''' <summary>
    ''' Always answers COMMANDNOTSUPPORTED; device state reaches the host through SnapshotAgent
    ''' after monitoring instead.
    ''' </summary>
    Public Function Snapshot(sDevice As String) As dbResult Implements Interfaces.IEquipment.Snapshot
        On Error GoTo HandleError


        Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

        Exit Function
HandleError:
        DealError(Err.Description & " @ Snapshot")
        Resume Next
    End Function



    ''' <summary>
    ''' Takes the device out of the monitor list so MonitorTimer no longer visits it, stops feature
    ''' and call monitors on both sides and forgets the record. An unknown device still gives
    ''' SUCCESS, and the device's entries in m_Monitors1 and m_Monitors2 stay in place.
    ''' </summary>
    Public Function Unmonitor(sDevice As String, sUserId As String) As dbResult Implements Interfaces.IEquipment.Unmonitor
        On Error GoTo HandleError
        Dim iResult As Integer
        Dim d As MitelDevice = Nothing
        m_MonitorList = Replace(m_MonitorList, "," & sDevice & ",", ",")


        If m_Devices.TryGetValue(sDevice, d) Then
            If d.Monitor1 Then
                iResult = Mitai.mtStopMonitorDeviceFeatures(d.Monitor1)
                iResult = Mitai.mtStopMonitor(d.Monitor1)
            End If
            If d.Monitor2 Then
                iResult = Mitai.mtStopMonitorDeviceFeatures(d.Monitor2)
                iResult = Mitai.mtStopMonitor(d.Monitor2)
            End If
            m_Devices.Remove(sDevice)
        End If
        Return New dbResult("SUCCESS")

        Exit Function
HandleError:
        DealError(Err.Description & " @ Unmonitor")
        Resume Next
    End Function

    ''' <summary>
    ''' Runs agent login, logout and state changes through ACD features on the device's handle.
    ''' Device may name an agent id, which m_Agents maps to the device the agent is logged in at,
    ''' falling back to the value as given. AVAILABLE clears make-busy, BUSY sets it, and BREAK sets
    ''' it with the Reason number as its code. WRAPUP and unknown states change nothing and report
    ''' SUCCESS.
    ''' </summary>
    Public Function AgentCommand(Packet As dbPacket) As dbResult Implements Interfaces.IEquipment.AgentCommand
        On Error GoTo HandleError
        Dim iResult As Integer
        Dim iPBX As Integer
        Dim sUser As String
        Dim sDevice As String
        Dim sAcdGroup As String
        Dim e As New dbPacket
        Dim d As MitelDevice
        sDevice = CStr(Packet.Value("Device"))
        sUser = CStr(Packet.Value("Agent"))
        sAcdGroup = CStr(Packet.Value("AcdGroup"))
        sDevice = CStr(m_Agents.Value("a" & sDevice, sDevice))
        d = Nothing
        If Not (m_Devices.TryGetValue(sDevice, d)) Then
            Return New dbResult("FAILURE", "NOENTITY")
        End If
        iPBX = IIf(d.PBX = 2, m_hPBX2, m_hPBX1)
        Select Case UCase(Packet.Value("Command"))
            Case "AGENTLOGIN"


                iResult = Mitai.mtAlterDeviceFeatureString(iPBX, sDevice, Mitai.SX_FEAT_ACD_LOGIN, 1, sUser)


            Case "AGENTSTATE"

                Select Case UCase(Packet.Value("AgentState"))
                    Case "AVAILABLE"
                        iResult = Mitai.mtAlterDeviceFeature(iPBX, sDevice, Mitai.SX_FEAT_ACD_MAKE_BUSY, 0)

                    Case "BUSY"

                        iResult = Mitai.mtAlterDeviceFeature(iPBX, sDevice, Mitai.SX_FEAT_ACD_MAKE_BUSY, 1)
                    Case "BREAK"
                        iResult = Mitai.mtAlterDeviceFeature(iPBX, sDevice, Mitai.SX_FEAT_ACD_MAKE_BUSY, 1)
                        iResult = Mitai.mtAlterDeviceFeatureInteger(iPBX, sDevice, Mitai.SX_FEAT_ACD_MKBSY_CODE, 1, CInt(Val(Packet.Value("Reason"))))
                    Case "WRAPUP"

                End Select

            Case "AGENTLOGOUT"


                iResult = Mitai.mtAlterDeviceFeatureString(iPBX, sDevice, Mitai.SX_FEAT_ACD_LOGIN, 0, "")

            Case Else
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

        End Select
        If iResult = 0 Then
            AgentCommand = New dbResult("SUCCESS")
        Else
            AgentCommand = New dbResult("FAILURE", "UNDERLYING", Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
        End If

        Exit Function
HandleError:
        DealError(Err.Description & " @ AgentCommand")
        Resume Next
    End Function


    ''' <summary>
    ''' Carries out call commands on a connection id of the form "monitor-call" built by
    ''' ProcessCallEvent. "12-345" gives hConn 12 and hDevice 345; a Consultation id is split the
    ''' same way into hConsult2 and hConsult, and a part like "H1001" gives Val 0. Destination keeps
    ''' only digits, * and #. Success returns PENDING because the outcome arrives as call events,
    ''' and an unknown command leaves iResult at 0, so it also returns PENDING.
    ''' </summary>
    Public Function ConnectionCommand(Packet As dbPacket) As dbResult Implements Interfaces.IEquipment.ConnectionCommand
        On Error GoTo HandleError
        Dim iResult As Integer
        Dim iConnection, iDest As String
        Dim I As Integer
        Dim hDevice, hConn, hConsult, hConsult2 As Int32
        Dim d As MitelDevice
        Dim iPBX As Integer

        iDest = DigitsOnly(CStr(Packet.Value("Destination")))
        iConnection = CStr(Packet.Value("Connection", ""))
        hDevice = Val(Mid(iConnection, InStr(iConnection & "-", "-") + 1))
        hConn = Val(Left(iConnection, InStr(iConnection & "-", "-") - 1))
        iConnection = CStr(Packet.Value("Consultation", ""))
        hConsult = Val(Mid(iConnection, InStr(iConnection & "-", "-") + 1))
        hConsult2 = Val(Left(iConnection, InStr(iConnection & "-", "-") - 1))

        Select Case UCase(Packet.Value("Command"))
            ' RESET clears every connection row of the device through the "*" id without touching
            ' the calls themselves.
            Case "RESET"
                PostConnectionEvent(Packet.Value("Device"), "*", "CLEARED", Nothing)
            Case "ANSWER"

                iResult = Mitai.mtAnswerCall(hConn, hDevice, I)


            Case "CONFERENCECOMPLETE"


                iResult = Mitai.mtConferenceCall(hConn, hDevice, I)
            Case "DEFLECT"


                iResult = Mitai.mtRedirectCall(hConn, hDevice, iDest, I)
            Case "HANGUP"


                iResult = Mitai.mtClearCall(hConn, hDevice, I)
            Case "HOLD"


                iResult = Mitai.mtHoldCall(hConn, hDevice, I)
            Case "MAKECALL"

                d = Nothing
                If Not (m_Devices.TryGetValue(CStr(Packet.Value("Device")), d)) Then
                    Return New dbResult("FAILURE", "NOENTITY")
                End If
                iPBX = IIf(d.PBX = 2, m_hPBX2, m_hPBX1)
                iResult = Mitai.mtMakeCall(iPBX, CStr(Packet.Value("Device")), iDest)

                ' On result 1104 the device switches to the other handle (3-1=2, 3-2=1), so the
                ' next MAKECALL tries there, and an error is posted.
                If iResult = 1104L Then


                    d.PBX = 3 - d.PBX
                    PostEquipmentError("Could not make call: " & Packet.Value("Device"))

                End If

            Case "PICKUP"

                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")


            Case "TRANSFERCANCEL"
                ' Without a Consultation id, the connection's own call part is used.
                If hConsult = 0 Then hConsult = hDevice
                iResult = Mitai.mtCancelConsCall(hConn, hConsult, I)


            Case "SETUPTRANSFER"
                iResult = Mitai.mtConsultationCall(hConn, hDevice, iDest, I)
            Case "UNHOLD"
                iResult = Mitai.mtRetrieveCall(hConn, hDevice, I)
            Case "SENDMESSAGE"

            Case "SENDDTMF"
                iResult = Mitai.mtOutpulseDigits(hConn, hDevice, CStr(Packet.Value("DTMF")), I)
            Case "SETACCOUNTCODE"
                iResult = Mitai.mtSetAccountCode(hConn, hDevice, CStr(Packet.Value("Code")), I)
            Case "TRANSFERBLIND"
                SyncLock m_Transfers
                    ' Remembers, per monitor, the call a blind transfer started from. The
                    ' CONSCALLINVOKED handling in ProcessCallEvent reads this entry to
                    ' complete the transfer without a second command. It is stored before the
                    ' call, as that event may come before the call returns.
                    m_Transfers.Value("X" & hConn) = hDevice
                End SyncLock
                iResult = Mitai.mtConsultationCall(hConn, hDevice, iDest, I)
                ' A failed start clears the entry again, so a later consultation on this monitor
                ' is not completed as a transfer.
                If iResult <> 0 Then
                    SyncLock m_Transfers
                        m_Transfers.Value("X" & hConn) = ""
                    End SyncLock
                End If

            Case "TRANSFERCOMPLETE"

                If hConsult = 0 Then hConsult = hDevice

                iResult = Mitai.mtTransferCall(hConn, hConsult, I)
        End Select
        If iResult = 0 Then
            ConnectionCommand = New dbResult("PENDING")
        Else
            ConnectionCommand = New dbResult("FAILURE", "UNDERLYING", Mitai.mtGetText(Mitai.SX_ERROR_CODE, iResult))
        End If

        Exit Function
HandleError:
        DealError(Err.Description & " @ ConnectionCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' Entry point for every Mitai event. The monitor id is looked up in the side's map to get the
    ''' device name, which may carry a suffix after ":", and a numeric suffix becomes SubDevice.
    ''' Agent, agent id and forward feature events become device updates here. Types outside the
    ''' feature cases go to ProcessCallEvent with the full name, suffix included.
    ''' </summary>
    Public Sub ProcessEvent(iPbx As Integer, ByRef mte As Mitai.mtEvent)
        On Error GoTo HandleError
        Dim sDevice As String

        Dim sShortDevice, sTempDevice As String

        Dim dp As New dbPacket
        If iPbx = 2 Then
            sDevice = CStr(m_Monitors2.Value("Mon" & mte.MonitorId))
        Else
            sDevice = CStr(m_Monitors1.Value("Mon" & mte.MonitorId))


        End If
        ' "1001:2001" gives Device 1001 and SubDevice 2001. "1001:A" gives Device 1001 and no
        ' SubDevice, since Val("A") is 0.
        If InStr(sDevice, ":") > 0 Then
            sTempDevice = Mid(sDevice, InStr(sDevice, ":") + 1)
            If Val(sTempDevice) > 0 Then
                dp.Value("SubDevice") = sTempDevice
            End If
            sShortDevice = Left(sDevice, InStr(sDevice, ":") - 1)
        Else
            sShortDevice = sDevice
        End If
        dp.Value("Device") = sShortDevice
        dp.Value("PBX") = iPbx
        If mte.DataLost > 0 Then
            dp.Value("Private\DataLost") = mte.DataLost
        End If

        Select Case mte.Type

            Case 3021 'Response
                dp.Value("Event") = "Private"
                dp.Value("Private\Event") = "Response"
                dp.Value("Private\Status") = Mitai.GetInteger(mte, 0, 4)
                dp.Value("Private\fd") = Mitai.GetInteger(mte, 4, 4)
                dp.Value("Private\DndState") = Mitai.GetInteger(mte, 12, 4)
                dp.Value("Private\MakeBusyState") = Mitai.GetInteger(mte, 16, 4)
                dp.Value("Private\AutoState") = Mitai.GetInteger(mte, 20, 4)
                dp.Value("Private\TrunkMakeBusyState") = Mitai.GetInteger(mte, 24, 4)
                dp.Value("Private\MessageState") = Mitai.GetInteger(mte, 28, 4)
                dp.Value("Private\Members") = Mitai.GetInteger(mte, 52, 4)
                dp.Value("Private\NumberLoggedIn") = Mitai.GetInteger(mte, 56, 4)
                dp.Value("Private\NumberBusy") = Mitai.GetInteger(mte, 60, 4)
                dp.Value("Private\NumberDnd") = Mitai.GetInteger(mte, 64, 4)
                dp.Value("Private\NumberIdle") = Mitai.GetInteger(mte, 68, 4)
                dp.Value("Private\CallWaiting") = Mitai.GetInteger(mte, 72, 4)
                dp.Value("Private\MonitorableLines") = Mitai.GetInteger(mte, 76, 4)
                dp.Value("Private\LineMembers") = Mitai.GetInteger(mte, 84, 4)
                dp.Value("Private\LineDeviceType") = Mitai.GetInteger(mte, 88, 4)

            Case 3027 ' agent feature

                If Len(sShortDevice) > 0 Then


                    ' For agent work mode and agent state, sShortDevice is swapped for the agent
                    ' logged in at the device, so the update goes to the agent, and the event is
                    ' dropped when no agent is known. DND and message-waiting updates stay on the
                    ' device. The low bit of the first data byte gives on or off, or busy or
                    ' available.
                    Select Case Mitai.GetInteger(mte, 88, 4)
                        Case 1010 ' agent work mode
                            dp.Value("AgentState") = "BUSY"
                            dp.Value("Reason") = Mitai.GetInteger(mte, 92, 4) & ""
                            sShortDevice = m_Agents.Value("d" & sShortDevice)
                            If Len(sShortDevice) = 0 Then Exit Sub

                        Case 1004 ' agent state
                            dp.Value("AgentState") = IIf((mte.Data(0) And 1) > 0, "BUSY", "AVAILABLE")
                            sShortDevice = m_Agents.Value("d" & sShortDevice)
                            If Len(sShortDevice) = 0 Then Exit Sub

                        Case 1001, 1005 ' do not disturb
                            dp.Value("DndState") = IIf((mte.Data(0) And 1) <> 0, "ON", "OFF")
                        Case 1002, 1006 ' message waiting

                            dp.Value("MessageState") = IIf((mte.Data(0) And 1) <> 0, "ON", "OFF")
                        Case Else
                            Exit Sub
                    End Select
                    PostDeviceEvent("Update", sShortDevice, dp)
                End If


            ' Status 12 and 13 mark logout and login. The agent id comes from the event at offset
            ' 92 or, when blank, from m_Agents for the device. The update is addressed to that id
            ' even when it is blank, and PostDeviceEvent then drops it.
            Case 3028 ' agent id feature
                Dim e As New dbPacket
                dp.Value("Status") = Mitai.GetInteger(mte, 0, 4)
                Dim sAgent As String = Mitai.GetNumber(mte, 92)
                If Len(sAgent) = 0 Then sAgent = m_Agents.Value("d" & sShortDevice)
                Select Case Mitai.GetInteger(mte, 0, 4)
                    Case 12 ' agent feature failed
                        e.Value("Agent") = sAgent
                        PostDeviceEvent("AgentLogout", sShortDevice, e)
                        m_Agents.Value("d" & sShortDevice) = ""
                        m_Agents.Value("a" & sAgent) = ""
                    Case 13 ' agent feature active
                        e.Value("Agent") = sAgent
                        PostDeviceEvent("AgentLogin", sShortDevice, e)
                        m_Agents.Value("d" & sShortDevice) = sAgent
                        m_Agents.Value("a" & sAgent) = ""
                End Select
                dp.Value("Private\Feature") = Mitai.GetInteger(mte, 84, 4) & ""

                PostDeviceEvent("Update", sAgent, dp)


            Case 3019 ' user id feature

                dp.Value("Event") = "Private"
                dp.Value("Private\Event") = "UserIdFeature"
                dp.Value("Status") = Mitai.GetInteger(mte, 0, 4)
                dp.Value("Device") = Mitai.GetNumber(mte, 4)
                dp.Value("Feature") = Mitai.GetInteger(mte, 84, 4) & ""

            Case 3029 ' forward feature
                Select Case Mitai.GetInteger(mte, 88, 2)
                    Case 1200 ' latest forward
                        ' The forward destination is up to 30 bytes at offset 92. With the low bit
                        ' of the first byte set it is reported, or OFF when blank; without it
                        ' forwarding is OFF.
                        Dim sFwd As String = ZTrim(System.Text.Encoding.UTF8.GetString(mte.Data, 92, 30))

                        If (mte.Data(0) And 1) > 0 Then
                            If Len(sFwd) = 0 Then sFwd = "OFF"
                            dp.Value("ForwardState") = sFwd
                        Else

                            dp.Value("ForwardState") = "OFF"
                        End If
                        PostDeviceEvent("Update", sShortDevice, dp)
                    Case Else
                        Exit Select
                End Select
            Case Else
                ProcessCallEvent(iPbx, sDevice, mte)


        End Select

        Exit Sub
HandleError:
        DealError(Err.Description & " @ ProcessEvent " & iPbx & ": " & mte.Type)
        Resume Next
    End Sub


    ''' <summary>
    ''' Turns a call event into connection updates. Device state, in-service and out-of-service
    ''' events for known devices become device updates and stop there. Other types get an event name
    ''' and a connection id, which is MonitorId plus "-" plus the integer at offset 0, or an H, Q or
    ''' * form. The parties come from the three device blocks, and the result goes to
    ''' PostConnectionEvent. PreviousConnection tells PostConnectionEvent which existing row to
    ''' rename to the new id, so a call keeps one row as it moves between active, held and queued.
    ''' </summary>
    Public Sub ProcessCallEvent(iPBX As Integer, sDevice As String, ByRef mte As Mitai.mtEvent)
        On Error GoTo HandleError


        Dim SCN As String

        Dim sPrevConn As String
        Dim sSubDevice As String
        Dim dp As New dbPacket
        Dim hConn As Integer
        Dim d As MitelDevice
        Dim iResult As Integer

        SCN = ""
        If mte.DataLost > 0 Then
            dp.Value("Private\DataLost") = mte.DataLost
        End If
        If InStr(sDevice, ":") > 0 Then
            sSubDevice = Mid(sDevice, InStr(sDevice, ":") + 1)
            If Val(sSubDevice) > 0 Then
                dp.Value("SubDevice") = sSubDevice
            End If
            sDevice = Left(sDevice, InStr(sDevice, ":") - 1)
        Else
            sSubDevice = ""
        End If

        d = Nothing
        Dim dp2 As dbPacket
        Select Case mte.Type
            Case 3016
                ' This event names its device in the third block rather than by monitor, so it is
                ' matched by that number. A FAILED state keeps the last known state when there is
                ' one, and any other state also moves the device to this handle. Unknown numbers
                ' fall through to the call handling below.
                dp2 = GetDevice("", mte, Mitai.noffDevice3_1364)

                sDevice = CStr(dp2.Value("Tel"))


                If m_Devices.TryGetValue(sDevice, d) Then
                    dp.Value("Name") = dp2.Value("Name")
                    Dim sDevState As String = Mitai.GetCallText(mte, "DeviceState", Mitai.offDevState4)
                    If sDevState = "FAILED" Then
                        If Len(d.State) > 0 Then
                            sDevState = d.State
                        End If
                    Else
                        d.PBX = iPBX
                    End If
                    d.State = sDevState
                    dp.Value("State") = sDevState
                    PostDeviceEvent("Update", sDevice, dp)
                    Exit Sub
                End If

            Case 3015 ' device in service
                dp2 = GetDevice("", mte, Mitai.noffDevice3_1364)

                ' A device coming into service takes this handle as its PBX and is reported ONHOOK
                ' under the number in the event. It also gets a fresh agent snapshot on a pool
                ' thread, as does a device going out of service.
                If m_Devices.TryGetValue(sDevice, d) Then
                    dp.Value("Name") = dp2.Value("Name")

                    dp.Value("State") = "ONHOOK"
                    d.PBX = iPBX
                    d.State = "ONHOOK"
                    PostDeviceEvent("Update", CStr(dp2.Value("Tel")), dp)

                    ThreadPool.QueueUserWorkItem(AddressOf SnapshotAgent_Async, d)
                    Exit Sub
                End If
            Case 3017 ' device out of service

                dp2 = GetDevice("", mte, Mitai.noffDevice3_1364)


                If m_Devices.TryGetValue(sDevice, d) Then
                    dp.Value("Name") = dp2.Value("Name")

                    dp.Value("State") = "OFFLINE"
                    PostDeviceEvent("Update", CStr(dp2.Value("Tel")), dp)

                    ThreadPool.QueueUserWorkItem(AddressOf SnapshotAgent_Async, d)
                    Exit Sub
                End If
        End Select

        Dim sState As String
        Dim eEvent As String

        ' sState is the call value at offset 0 as text. It becomes the part after "-" in the
        ' connection id unless a case below replaces it.
        sState = Mitai.GetInteger(mte, 0, 4) & ""
        eEvent = "UPDATE"
        sPrevConn = ""
        ' QuickState is Mitai's text for the device state with the word State removed; the
        ' silent-monitor case below compares it to ESTABLISHED.
        dp.Value("QuickState") = Replace(Mitai.mtGetText(Mitai.SX_STATE, Mitai.GetInteger(mte, Mitai.offDevState4, 4)), "State", "")
        Dim sRel As String = Mitai.GetCallText(mte, "Relative", Mitai.offRelative8)
        Dim sCause As String = Mitai.GetCallText(mte, "Cause", Mitai.offCause8)

        dp.Value("Cause") = sCause
        dp.Value("Relative") = sRel

        dp.Value("Private\Event") = Mitai.mtGetText(Mitai.SX_EVENT, mte.Type)
        dp.Value("Private\WorkTimerActive") = Mitai.GetInteger(mte, Mitai.offWorkTimerActive24, 4)


        Select Case mte.Type

            Case 3022 ' party verified
                eEvent = "UPDATE"
                dp.Value("AccountCode") = ZTrim(System.Text.Encoding.UTF8.GetString(mte.Data, Mitai.offAccountCode_2121, 13))
                dp.Value("Private\Verified") = Mitai.GetInteger(mte, 42, 4)

            Case 3001
                eEvent = "CLEARED"

            Case 3034 ' dialed digit
                eEvent = "UPDATE"
                dp.Value("CalledTel") = ZTrim(System.Text.Encoding.UTF8.GetString(mte.Data, Mitai.offDigits_1788, 30))
            Case 3008
                Select Case UCase(dp.Value("Cause"))

                    ' A consultation started by TRANSFERBLIND on this monitor is completed here.
                    ' The stored call value is read and cleared, and if it matches this event's
                    ' call the transfer goes through after 400 ms and nothing is posted. Otherwise
                    ' the current row is moved to the held id "monitor-Hdevice" through
                    ' PreviousConnection.
                    Case "CONSCALLINVOKED"
                        SyncLock m_Transfers
                            hConn = CInt(Val(m_Transfers.Value("X" & mte.MonitorId, "")))
                            m_Transfers.Value("X" & mte.MonitorId) = ""

                        End SyncLock
                        If hConn = Val(sState) Then
                            Sleep(400)
                            Dim id As Integer
                            iResult = Mitai.mtTransferCall(CInt(mte.MonitorId), hConn, id)
                            Exit Sub
                        Else

                            PostConnectionEvent(sDevice, mte.MonitorId & "-H" & sDevice & sSubDevice, "HeldXfer", New dbValues("PreviousConnection=" & mte.MonitorId & "-" & sState))
                        End If
                    Case "OTHERDEVICECLEARED"
                        PostConnectionEvent(sDevice, mte.MonitorId & "-" & sState, "Cleared")
                End Select

                eEvent = "DIALTONE"
                dp.Value("CallerTel") = sDevice
                ' On a trunk ("L" plus a number), other rows on the same trunk are cleared while
                ' the current id is kept, and the event is reported as RINGING with the trunk
                ' number.
                If Left(sDevice, 1) = "L" AndAlso Val(Mid(sDevice, 2)) > 0 Then
                    SyncLock Connections.SyncRoot
                        For I As Integer = 1 To UBound(Connections)
                            If Not Connections(I) Is Nothing Then

                                If Len(Connections(I).Id) Then


                                    If Connections(I).Id = mte.MonitorId & "-" & sState Then
                                    ElseIf Connections(I).Value("Device") = sDevice Then
                                        PostConnectionEvent(sDevice, Connections(I).Id, "Cleared")
                                    End If
                                End If

                            End If
                        Next

                    End SyncLock

                    eEvent = "RINGING"
                    dp.Value("Trunk") = sDevice
                    dp.Value("__TCall") = Mid(sDevice, 2)

                End If


                ' Call is the 20-byte call identifier from the event, prefixed with Q for queued
                ' calls; the pickup case matches rows on this value.
                dp.Value("Call") = SCN & System.Text.Encoding.UTF8.GetString(mte.Data, Mitai.offCallId2032, 20)

            Case 3012

                ' A local-side event gives the device's held row one last update and clears it 1.2
                ' seconds later. The current row is cleared with an 800 ms delay through
                ' RaiseDelayEvent.
                If sRel = "L" Then
                    dp.Value("Call") = SCN & System.Text.Encoding.UTF8.GetString(mte.Data, Mitai.offCallId2032, 20)
                    PostConnectionEvent(sDevice, mte.MonitorId & "-H" & sDevice & sSubDevice, "UPDATE", dp)


                    PostConnectionEvent(sDevice, mte.MonitorId & "-H" & sDevice & sSubDevice, "CLEARED", New dbPacket("Vars", "Delay=1200"))

                End If

                dp.Value("Delay") = "800"

                eEvent = "CLEARED"


            Case 3025 ' party update
                dp.Value("Event") = "RemotePartyUpdate"
                Exit Sub

            Case 3018 ' work timer expired
                dp.Value("Event") = "WorkTimerExpired"
                Exit Sub

            Case 3002, 3011, 3013, 3020, 3024

                Dim sFirst As String
                Dim sSecond As String
                Dim sThird As String
                sFirst = "Remote"
                sSecond = "Other"
                sThird = "Local"
                Select Case mte.Type
                    Case 3002
                        eEvent = "CONFERENCED"
                        PostConnectionEvent(sDevice, mte.MonitorId & "-H" & sDevice & sSubDevice, "Cleared")
                    Case 3020
                        eEvent = "HELD"
                    Case 3011
                        eEvent = "CONNECTED"
                        ' Only the local side's CONNECTED is handled. On ALTERNATECALLINVOKED the
                        ' held and active rows swap ids through three renames via a temporary "-A"
                        ' id, and nothing more is posted. Otherwise the current id is cleared
                        ' first and the held id becomes PreviousConnection, so the retrieved held
                        ' row is renamed to the current id instead of a second row being made.
                        If sRel <> "L" Then Exit Sub
                        Select Case UCase(dp.Value("Cause"))
                            Case "ALTERNATECALLINVOKED"
                                PostConnectionEvent(sDevice, mte.MonitorId & "-A" & sDevice & sSubDevice, "Held", New dbPacket("", "PreviousConnection=" & mte.MonitorId & "-" & sState))

                                PostConnectionEvent(sDevice, mte.MonitorId & "-" & sState, "Connected", New dbPacket("", "PreviousConnection=" & mte.MonitorId & "-H" & sDevice & sSubDevice))

                                PostConnectionEvent(sDevice, mte.MonitorId & "-H" & sDevice & sSubDevice, "Held", New dbPacket("", "PreviousConnection=" & mte.MonitorId & "-A" & sDevice & sSubDevice))

                                Exit Sub
                            Case Else
                                PostConnectionEvent(sDevice, mte.MonitorId & "-" & sState, "Cleared")
                                sPrevConn = mte.MonitorId & "-H" & sDevice & sSubDevice
                        End Select
                    Case 3013
                        ' Dropped parties map to special ids. Queued ones map to "Q" plus the
                        ' device, with Q also prefixed to Call, and held ones to "H" plus the
                        ' device. OTHERDEVICEDROPPED maps to "*", which clears every row of the
                        ' device. A silent-monitor member dropping keeps the call CONNECTED while
                        ' it is established, and events from the other side (Relative O) are
                        ' ignored.
                        Select Case UCase(dp.Value("Cause"))
                            Case "QUEUEDPARTYDROPPED"
                                sState = "Q" & sDevice & sSubDevice
                                eEvent = "CLEARED"
                                SCN = "Q"
                                dp.Value("Relative") = ""
                            Case "CONSHELDPARTYDROPPED", "HARDHELDPARTYDROPPED"
                                sState = "H" & sDevice & sSubDevice
                                eEvent = "CLEARED"
                                dp.Value("Relative") = ""
                            Case "OTHERDEVICEDROPPED"
                                sState = "*"
                                eEvent = "CLEARED"
                            Case "ACDSILENTMONITORMEMBERDROPPED"
                                Select Case UCase(dp.Value("QuickState"))
                                    Case "ESTABLISHED"
                                        eEvent = "CONNECTED"
                                    Case Else
                                        Exit Sub
                                End Select

                            Case Else
                                eEvent = "CLEARED"
                        End Select
                        If dp.Value("Relative") = "O" Then Exit Sub

                    Case 3024


                        dp.Value("Event") = "Private"
                        dp.Value("Private\Event") = "ConferenceFeature"



                End Select


                ' The three device blocks are read at fixed offsets and labelled Remote, Other and
                ' Local, giving keys such as RemoteTel and LocalName.
                dp.Merge(GetDevice(sFirst, mte, Mitai.offDevice1_28))
                dp.Merge(GetDevice(sSecond, mte, Mitai.offDevice2_696))
                dp.Merge(GetDevice(sThird, mte, Mitai.noffDevice3_1364))
                dp.Value("Parties") = Mitai.GetInteger(mte, 22, 4)
                dp.Value("Call") = SCN & System.Text.Encoding.UTF8.GetString(mte.Data, Mitai.offCallId2032, 20)

            Case 3003, 3004, 3005, 3006, 3007, 3009, 3010, 3014, 3016


                Dim sFirst As String
                Dim sSecond As String
                Dim sThird As String
                sFirst = "Remote"
                sSecond = "Other"
                sThird = "Local"
                Select Case mte.Type
                    Case 3003
                        ' A device name that is not numeric, such as trunk "L5", gives Val 0, so
                        ' the event reads as incoming RINGING, while a numeric extension placing
                        ' the call gets RINGBACK. An existing CONNECTED row with the same id is
                        ' first cleared after 1 s.
                        If Val(sDevice) = 0 Then
                            eEvent = "RINGING"
                            sFirst = "Called"
                            sThird = "Caller"
                        Else
                            eEvent = "RINGBACK"
                            sFirst = "Called"
                            sThird = "Caller"
                            Dim c As Connection = GetConnection(sDevice, mte.MonitorId & "-" & sState)
                            If Not (c Is Nothing) Then

                                If UCase(c.Value("State")) = "CONNECTED" Then
                                    PostConnectionEvent(sDevice, mte.MonitorId & "-" & sState, "CLEARED", New dbPacket("Vars", "Delay=1000"))
                                End If
                            End If
                        End If
                    Case 3004
                        eEvent = "CLEARED"

                    Case 3005
                        eEvent = "CONNECTED"
                        ' The cause decides which block is the caller. After a supervised transfer
                        ' a trunk sees the first block as the called party, and any other device
                        ' sees it as the caller.
                        Select Case UCase(dp.Value("Cause"))
                            Case "SUPERVISEDTRANSFER"
                                If Left(sDevice, 1) = "L" Then
                                    sFirst = "Called"
                                    sThird = "Caller"
                                Else
                                    sFirst = "Caller"
                                    sThird = "Called"

                                End If
                            Case "ANSWERINVOKED"
                                sFirst = "Caller"
                                sThird = "Called"
                            ' A pickup answers a call that may be ringing at other devices. Every
                            ' RINGING row with the same Call value is collected as "device,id;"
                            ' while the table is locked, and each is cleared after the lock is
                            ' released.
                            Case "PICKUPINVOKED"
                                sFirst = "Caller"
                                sThird = "Called"
                                Dim sCallId As String
                                Dim sCset As String
                                sCallId = SCN & System.Text.Encoding.UTF8.GetString(mte.Data, Mitai.offCallId2032, 20)
                                sCset = ""
                                SyncLock Connections.SyncRoot
                                    For I As Integer = 1 To UBound(Connections)
                                        If Not Connections(I) Is Nothing Then
                                            If Len(Connections(I).Id) Then
                                                If Connections(I).Value("Call") <> sCallId Then
                                                Else


                                                    If Connections(I).Value("State") = "RINGING" Then
                                                        sCset &= Connections(I).Value("Device") & "," &
                                                         Connections(I).Id & ";"
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next

                                End SyncLock

                                While Len(sCset) > 0
                                    Dim sNext As String = Left(sCset, InStr(sCset & ";", ";") - 1)
                                    If Len(sNext) > 0 Then
                                        PostConnectionEvent(Left(sNext, InStr(sNext & ",", ",") - 1), Mid(sNext, InStr(sNext & ",", ",") + 1), "CLEARED")
                                    End If
                                    sCset = Mid(sCset, InStr(sCset & ";", ";") + 1)
                                End While
                        End Select
                    Case 3006
                        eEvent = "DISCONNECTED"
                        ' A disconnect seen by a non-numeric device counts as fully cleared.
                        If Val(sDevice) = 0 Then
                            eEvent = "CLEARED"
                        End If
                    Case 3007
                        eEvent = "HELD"

                        ' A local hold clears any dialtone row on the device. It then renames the
                        ' device's CONNECTED row, through PreviousConnection "#CONNECTED", to the
                        ' held id "monitor-Hdevice".
                        If sRel <> "L" Then Exit Sub
                        Dim c As Connection
                        c = GetConnection(sDevice, "#DIALTONE")
                        If Not (c Is Nothing) Then
                            PostConnectionEvent(sDevice, c.Id, "CLEARED")
                        End If

                        sState = "H" & sDevice & sSubDevice
                        sPrevConn = "#CONNECTED"

                    Case 3009

                        eEvent = "RINGING"
                        sSecond = "Caller"
                        sThird = "Called"

                        ' Queued calls use "Q" plus the device as the call part and get Q in front
                        ' of their Call value, so they stay apart from the device's own calls.
                        sState = "Q" & sDevice & sSubDevice
                        SCN = "Q"

                    Case 3010
                        eEvent = "RINGING"
                        sFirst = "Caller"
                        sThird = "Called"
                        If Val(sDevice) = 0 Then
                            eEvent = "RINGBACK"
                        End If
                        If False And mte.Data(60) = 0 Then

                            eEvent = "DIALBACK"
                            sFirst = "Called"
                            sThird = "Caller"
                        End If

                        ' RECALLHELDPARTY renames the held row back to the current id,
                        ' ACDCALLRECEIVED labels the second block AcdGroup, and ONSCALLORIGINATED
                        ' reports the event as the device dialling out.
                        Select Case UCase(dp.Value("Cause"))
                            Case "RECALLHELDPARTY"
                                sPrevConn = mte.MonitorId & "-H" & sDevice & sSubDevice
                            Case "ACDCALLRECEIVED"

                                sSecond = "AcdGroup"
                            Case "ONSCALLORIGINATED"
                                eEvent = "DIALTONE"
                                sFirst = "Called"
                                sThird = "Caller"
                            Case "TRANSFERREDCALL"
                                ' For a transferred call with no caller number, the caller is
                                ' taken from the outbound row on the same trunk whose id ends in
                                ' "-" plus the value at offConn216. That row's dialled number and
                                ' called name become CallerTel and CallerName.
                                Dim sTrans As String = Mitai.GetInteger(mte, Mitai.offConn216, 4) & ""
                                Dim dtCaller As dbPacket = GetDevice("Caller", mte, Mitai.offDevice1_28)
                                If Not dtCaller Is Nothing And Len(dtCaller.Value("CallerTel")) = 0 Then
                                    SyncLock Connections.SyncRoot
                                        For I As Integer = 1 To UBound(Connections)
                                            If Not Connections(I) Is Nothing Then
                                                If Len(Connections(I).Id) Then
                                                    If Right(Connections(I).Id, Len(sTrans) + 1) <> "-" & sTrans Then
                                                    ElseIf Connections(I).Value("Direction") = "O" And Connections(I).Value("Device") = dtCaller.Value("Trunk") Then


                                                        dp.Value("CallerTel") = Connections(I).Value("CalledTelLiteral")


                                                        dp.Value("CallerName") = Connections(I).Value("CalledName")


                                                        dp.Value("CalledTelLiteral") = GetDevice(sThird, mte, Mitai.noffDevice3_1364).Value("CalledTel")

                                                        Exit For
                                                    End If
                                                End If

                                            End If
                                        Next
                                    End SyncLock
                                End If
                        End Select
                    Case 3014
                        eEvent = "CLEARED"
                        sState = "*"

                End Select

                ' Legacy mode and trunks merge the first block first, and all others merge the
                ' local block first. The order only matters where two blocks write the same key,
                ' such as CalledTel, which both a Caller block and a Called block can write.
                If m_LegacyCalled Or Left(sDevice, 1) = "L" Then
                    dp.Merge(GetDevice(sFirst, mte, Mitai.offDevice1_28))
                    dp.Merge(GetDevice(sSecond, mte, Mitai.offDevice2_696))
                    dp.Merge(GetDevice(sThird, mte, Mitai.noffDevice3_1364))
                Else
                    dp.Merge(GetDevice(sThird, mte, Mitai.noffDevice3_1364))
                    dp.Merge(GetDevice(sSecond, mte, Mitai.offDevice2_696))
                    dp.Merge(GetDevice(sFirst, mte, Mitai.offDevice1_28))
                End If

                dp.Value("Call") = SCN & System.Text.Encoding.UTF8.GetString(mte.Data, Mitai.offCallId2032, 20)
                ' An Answered cause records the remote party as the device that answered.
                If dp.Value("Cause") = "Answered" Then
                    dp.Value("Reason") = "Answered"
                    dp.Value("ReasonDevice") = dp.Value("RemoteTel")
                End If


            Case 3026 ' resilient device
                dp.Value("Event") = "ResilientDevice"
                Exit Sub


            Case 3023, 3030, 3031

                Dim sFirst As String
                Dim sSecond As String
                Dim sThird As String
                sFirst = "Remote"
                sSecond = "Other"
                sThird = "Local"
                Select Case mte.Type
                    Case 3030
                        dp.Value("Private\Event") = "ACD2Path"

                    Case 3031
                        dp.Value("Private\Event") = "ACD2Group"

                    Case 3023

                        dp.Value("Private\Event") = "RoutingDevice"


                End Select
                dp.Merge(GetDevice(sFirst, mte, Mitai.offDevice1_28))
                dp.Merge(GetDevice(sSecond, mte, Mitai.offDevice2_696))
                dp.Merge(GetDevice(sThird, mte, Mitai.noffDevice3_1364))
                dp.Value("Private\QueuePosition") = Mitai.GetInteger(mte, Mitai.offQueuePos796, 2)

                dp.Value("Private\OverflowAddress") = Mitai.GetNumber(mte, Mitai.offOverflow798)


                dp.Value("Call") = SCN & System.Text.Encoding.UTF8.GetString(mte.Data, Mitai.offCallId2032, 20)
                Exit Sub


            Case Else
                sDevice = sDevice

        End Select
        ' An empty device or call value posts nothing. "*" is passed on without the monitor
        ' prefix, so PostConnectionEvent clears every row of the device.
        dp.Value("PreviousConnection") = sPrevConn
        If Len(sDevice) = 0 Or Len(sState) = 0 Then Exit Sub


        If sState <> "*" Then
            sState = mte.MonitorId & "-" & sState
        End If
        PostConnectionEvent(sDevice, sState, eEvent, dp)

        Exit Sub
HandleError:
        DealError(Err.Description & " @ ProcessCallEvent: " & mte.Type)
        Resume Next
    End Sub


    ''' <summary>
    ''' Reads one party block from the event data at iOffset and returns it as &lt;sType&gt;Tel and
    ''' &lt;sType&gt;Name. The number is the first 30 bytes and the name is 40 bytes at +88. The
    ''' type is a little-endian 16-bit value at +32 and +33, the low byte plus the high byte times
    ''' 256. Called and Remote numbers lose the trunk access prefix, so with prefix 9, "95551234"
    ''' becomes "5551234". A Caller block also yields the dialled number at +144, prefix stripped,
    ''' as CalledTel and CalledTelLiteral.
    ''' </summary>
    Public Function GetDevice(sType As String, ByRef mte As Mitai.mtEvent, iOffset As Integer) As dbPacket
        Dim iType As Integer
        Dim pd As New dbPacket
        Dim sTel, sName, sHand As String


        iType = mte.Data(iOffset + 32) + (mte.Data(iOffset + 33) * 256)

        sTel = System.Text.Encoding.UTF8.GetString(mte.Data, iOffset, 30)
        sName = System.Text.Encoding.UTF8.GetString(mte.Data, iOffset + 88, 40)
        sHand = GetHex(mte.Data, iOffset + 134, 10)
        Select Case iType
            Case 9202 ' attendant
            Case 9200
            Case 9203
            Case 9204
                sTel = sTel

        End Select
        If UCase(sType) = "CALLED" Or UCase(sType) = "REMOTE" Then
            If Len(sTel) > 0 Then
                If Left(sTel, Len(m_TrunkAccess)) = m_TrunkAccess Then
                    sTel = Mid(sTel, Len(m_TrunkAccess) + 1)
                End If
            End If
        End If
        pd.Value(sType & "Tel") = ZTrim(sTel)
        pd.Value(sType & "Name") = ZTrim(sName)
        If UCase(sType) = "CALLER" Then
            sTel = ZTrim(System.Text.Encoding.UTF8.GetString(mte.Data, iOffset + 144, 30))
            If Len(sTel) > 0 Then
                If Left(sTel, Len(m_TrunkAccess)) = m_TrunkAccess Then
                    sTel = Mid(sTel, Len(m_TrunkAccess) + 1)
                End If
                pd.Value("CalledTelLiteral") = sTel
                pd.Value("CalledTel") = sTel
            End If
        End If
        iType = Mitai.GetInteger(mte, iOffset + 560, 4)
        If iType > 0 And False Then
            pd.Value("Trunk") = "L" & iType
            pd.Value("__TCall") = iType & ""

        End If
        Return pd
    End Function

    ''' <summary>
    ''' Copies to the clipboard a hex dump of the event data up to the last nonzero byte, headed by
    ''' the device name.
    ''' </summary>
    Public Sub DebugEvent(sDevice As String, mte As Mitai.mtEvent)
        Dim I As Integer
        Dim M As Integer
        I = 0
        For M = 0 To mte.Data.Length - 1
            If mte.Data(M) Then I = M

        Next
        My.Computer.Clipboard.SetText(">>" & sDevice & ": " & vbCrLf & GetHex(mte.Data, 0, I))

    End Sub


    ''' <summary>
    ''' Posts text as an Information equipment event. It also writes the text to diagnostics when
    ''' the debug level is above 0, and to the All log.
    ''' </summary>
    Public Sub PostEquipmentInformation(sText As String)
        On Error GoTo HandleError
        Dim p As New dbPacket
        p.Value("Values\Text") = sText
        If m_Debug > 0 Then Common.DiagnosticsOutput(sText)
        DebugOutput("All", "Info: " & sText)
        PostEquipmentEvent("Information", p)


        Exit Sub
HandleError:
        DealError(Err.Description & " @ PostEquipmentInformation")
        Resume Next
    End Sub

    ''' <summary>
    ''' Posts an Error equipment event with Translate set, and logs it to the Error log.
    ''' </summary>
    Public Sub PostEquipmentError(sText As String)
        On Error GoTo HandleError

        Dim p As New dbPacket
        p.Value("Values\Text") = sText
        p.Value("Translate") = "1"
        DebugOutput("Error", sText)
        PostEquipmentEvent("Error", p)


        Exit Sub
HandleError:
        DealError(Err.Description & " @ PostEquipmentError")
        Resume Next
    End Sub

    ''' <summary>
    ''' Posts a connection state such as CONNECTED or RESTARTING as an Update equipment event under
    ''' Values\State.
    ''' </summary>
    Public Sub PostEquipmentState(sState As String)
        On Error GoTo HandleError

        Dim p As New dbPacket
        p.Value("Values\State") = sState
        DebugOutput("All", "State: " & sState)
        PostEquipmentEvent("Update", p)


        Exit Sub
HandleError:
        DealError(Err.Description & " @ PostEquipmentState")
        Resume Next
    End Sub

    ''' <summary>
    ''' Stamps a copy of Vars with EventNo, Event and Entity EQUIPMENT and raises it on a pool
    ''' thread. The caller's packet is left unchanged, and the caller does not wait for the host's
    ''' handler.
    ''' </summary>
    Public Sub PostEquipmentEvent(sEvent As String, Optional Vars As dbPacket = Nothing)
        On Error GoTo HandleError
        If Vars Is Nothing Then
            Vars = New dbPacket
        Else
            Vars = Vars.Clone()
        End If


        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "EQUIPMENT"
        DebugOutput("Event", sEvent & ": " & Vars.OuterXml)
        ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)

        Exit Sub
HandleError:
        DealError(Err.Description & " @ PostEquipmentEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Works like PostEquipmentEvent for a device, but it stamps the caller's packet itself rather
    ''' than a copy and drops events that have no device name.
    ''' </summary>
    Public Sub PostDeviceEvent(sEvent As String, sDevice As String, Optional Vars As dbPacket = Nothing)

        On Error GoTo HandleError

        If Vars Is Nothing Then
            Vars = New dbPacket
        End If


        If Len(sDevice) = 0 Then Exit Sub

        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "DEVICE"
        Vars.Value("Device") = sDevice
        DebugOutput(sDevice, sEvent & ": " & Vars.OuterXml)
        ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)


        Exit Sub
HandleError:
        DealError(Err.Description & " @ PostDeviceEvent")
        Resume Next
    End Sub


    ''' <summary>
    ''' Updates the shared Connections table for one connection and raises the matching CONNECTION
    ''' event. CLEARED becomes a Remove event and a state starting with "_" becomes a Private event.
    ''' Anything else becomes an Update, with State set unless the state is UPDATE. The row is found
    ''' by id, or through PreviousConnection, or else created. DIALEDDIGIT, ACTIVE and CONNECTED get
    ''' extra handling before Vars is merged into the row, and CLEARED empties the row for reuse.
    ''' </summary>
    Public Sub PostConnectionEvent(sDevice As String, ConnId As String, sState As String, Optional Vars As dbPacket = Nothing)

        On Error GoTo HandleError
        Dim iConn As Integer
        Dim I As Integer
        Dim sPrevConn, sConnList As String
        Dim s As Connection

        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then
            Exit Sub
        End If
        ' A missing or invalid packet is replaced with a new one; otherwise a copy is used, so the
        ' caller's packet is not stamped.
        If Vars Is Nothing OrElse Not Vars.Valid Then
            Vars = New dbPacket
        Else
            Vars = Vars.Clone
        End If
        If UCase(sState) = "CLEARED" Then
            Vars.Value("Event") = "Remove"
        ElseIf Left(sState, 1) = "_" Then
            Vars.Value("Event") = "Private"
            Vars.Value("Private\State") = Mid(sState, 2)
        Else

            Vars.Value("Event") = "Update"
            If UCase(sState) <> "UPDATE" Then
                Vars.Value("State") = sState
            End If
        End If
        Vars.Value("Device") = sDevice
        sPrevConn = CStr(Vars.Value("PreviousConnection"))

        If Len(ConnId) > 0 Then


            iConn = 0

            For I = 1 To UBound(Connections)

                If Connections(I).Id = ConnId Then
                    Exit For

                ElseIf Len(sPrevConn) > 0 Then


                    If Connections(I).Id = sPrevConn Then
                    ElseIf Left(sPrevConn, 1) = "#" Then
                        If Connections(I).Value("Device") = sDevice AndAlso Connections(I).Value("State") = Mid(sPrevConn, 2) Then
                        Else
                            GoTo NextI
                        End If
                    Else
                        GoTo NextI
                    End If
                    Connections(I).Value("Id") = ConnId
                    Exit For


                End If
NextI:
                ' Clearing with id "*" clears, by recursion, every row of the device, or of every
                ' device when the device is "*". iConn -1 then ends the call, since there is no
                ' single row to report.
                If UCase(sState) = "CLEARED" Then

                    If ConnId = "*" And Len(Connections(I).Id) > 0 Then

                        If sDevice = "*" Or Connections(I).Value("Device") = sDevice Then


                            PostConnectionEvent(Connections(I).Value("Device"), Connections(I).Id, "CLEARED")


                            iConn = -1

                        End If


                    End If
                End If
                If iConn = 0 Then


                    If Len(Connections(I).Id) = 0 Then
                        iConn = I


                    End If

                End If
            Next

            If iConn = -1 Then


                Exit Sub
            End If


            ' A missing row is created unless _NoCreate is set. A plain UPDATE only creates a row
            ' when it carries PreviousConnection, and the row is then recorded as CREATED. An
            ' empty row is reused before the array grows.
            If I > UBound(Connections) Then
                If IsTrue(CStr(Vars.Value("_NoCreate"))) Then
                    Exit Sub
                Else
                    If UCase(sState) = "UPDATE" Then
                        If Len(sPrevConn) = 0 Then Exit Sub
                        sState = "CREATED"
                    End If

                    If iConn > 0 Then
                        I = iConn
                    Else
                        ' ReDim Preserve grows the array to index I, which after the loop is the
                        ' old upper bound plus one.
                        ReDim Preserve Connections(I)
                        Connections(I) = New Connection
                    End If

                    Connections(I).Value("DynamicId") = Vars.Value("DynamicId")
                    Connections(I).Value("Id") = ConnId

                    Connections(I).Value("Start") = Now
                    Connections(I).Value("Device") = sDevice
                    Connections(I).Created = Now
                End If
            End If
        End If

        If sState <> "CLEARED" Then
            ' A HIDDEN row ignores every state except CLEARED.
            If Connections(I).Value("State") = "HIDDEN" Then
                Exit Sub

            End If

        End If
        ' Digits collect on the row until it is CONNECTED, or whenever Force is set, and a
        ' SendDialedDigit worker is queued; nothing is raised yet.
        If UCase(sState) = "DIALEDDIGIT" Then
            If IsTrue(CStr(Vars.Value("Force"))) Or UCase(Connections(I).Value("State")) <> "CONNECTED" Then

                Connections(I).Value("DialedDigits") = Connections(I).Value("DialedDigits") & Vars.Value("Digit")
                Connections(I).Value("_DigitXfer") = "1"
            End If

            ThreadPool.QueueUserWorkItem(AddressOf SendDialedDigit, Connections(I))

            Exit Sub
        ElseIf UCase(sState) = "ACTIVE" Then

            ' ACTIVE is turned into an update. Any other CONNECTED row of the device goes to
            ' HELDXFER, and this row becomes CONNECTED if it was HELD or HELDXFER.
            sState = "UPDATE"

            Vars.Value("State") = sState
            For Each s In Connections
                If (s Is Nothing) Then

                ElseIf s.Value("Device") = sDevice And s.Value("State") = "CONNECTED" And s.Id <> ConnId Then
                    PostConnectionEvent(sDevice, s.Id, "HELDXFER")

                ElseIf s.Value("Device") = sDevice And (s.Value("State") = "HELD" Or s.Value("State") = "HELDXFER") And s.Id = ConnId Then
                    Vars.Value("State") = "CONNECTED"

                End If
            Next


        ElseIf UCase(sState) = "CONNECTED" Then
            ' On CONNECTED, the digits dialled so far are reported as CalledTel and cleared from
            ' the row.
            sConnList = Connections(I).Value("DialedDigits")
            If Len(sConnList) > 0 Then
                Vars.Value("CalledTel") = sConnList
                Connections(I).Value("DialedDigits") = ""
            End If
        End If

        Vars.Value("Id") = ""
        Vars.Value("Device") = sDevice
        Vars.Value("DynamicId") = Connections(I).Value("DynamicId")

        ' Vars is merged into the row. For UPDATE the row keeps its state and the event carries
        ' it; any other state replaces the row's state.
        Connections(I).Merge(Vars)
        If Len(sState) > 0 And Not (UCase(sState) = "UPDATE") Then
            Connections(I).Value("State") = sState
        Else
            Vars.Value("State") = Connections(I).Value("State")
        End If


        If UCase(sState) = "CLEARED" Then
            Connections(I) = New Connection
        ElseIf UCase(sState) = "HIDDEN" Then
            Vars.Value("Event") = "Remove"
        End If
        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Entity") = "CONNECTION"
        Vars.Value("Connection") = ConnId
        If m_Debug > 4 And ConnId <> "*" Then
            My.Computer.FileSystem.WriteAllText(
                    m_DebugDir & "Conn" & Replace(
                    Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_"), "*", "_"), "<", "_"), ">", "_") & ".txt", Now.ToLongTimeString & "." & Now.Millisecond & ": " & Vars.OuterXml & vbCrLf, True)
        End If
        ' DontSend keeps the row change without raising anything. A Delay in milliseconds raises
        ' the event later on a pool thread.
        If IsTrue(CStr(Vars.Value("DontSend"))) Then


        Else
            If Val(Vars.Value("Delay")) > 0 Then
                ThreadPool.QueueUserWorkItem(AddressOf RaiseDelayEvent, Vars)
            Else

                If m_EventPool Then
                    ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
                Else

                    RaisePoolEvent(Vars)
                End If
            End If
        End If

        Exit Sub
HandleError:
        DealError(Err.Description & " @ PostConnectionEvent")
        Resume Next
    End Sub


    ''' <summary>
    ''' Finds the device's row with this id. With "#STATE", such as "#CONNECTED", it finds the
    ''' device's first row in that state instead. A blank device or id gives Nothing.
    ''' </summary>
    Public Function GetConnection(sDevice As String, ConnId As String) As Connection

        On Error GoTo HandleError
        If Len(sDevice) = 0 OrElse Len(ConnId) = 0 Then
            Return Nothing
        End If
        For I As Integer = 1 To UBound(Connections)

            If Not (Connections(I) Is Nothing) AndAlso Len(Connections(I).Id) Then

                If Connections(I).Value("Device") <> sDevice Then
                ElseIf Left(ConnId, 1) = "#" AndAlso Left(sDevice, 1) <> "#" Then

                    If Connections(I).Value("State") = Mid(ConnId, 2) Then
                        Return Connections(I)
                    End If
                ElseIf Connections(I).Id = ConnId Then
                    Return Connections(I)
                End If
            End If
        Next
        Return Nothing


        Exit Function
HandleError:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function


    ''' <summary>
    ''' Overload that matches a device's row by the number its id starts with. Val("12-345") is 12,
    ''' so this finds rows by monitor id.
    ''' </summary>
    Public Function GetConnection(sDevice As String, hDevice As UInt32) As Connection

        On Error GoTo HandleError
        If Len(sDevice) = 0 OrElse hDevice = 0 Then
            Return Nothing
        End If
        For I As Integer = 1 To UBound(Connections)

            If Not (Connections(I) Is Nothing) AndAlso Len(Connections(I).Id) Then

                If Connections(I).Value("Device") <> sDevice Then
                ElseIf Val(Connections(I).Id & "") = hDevice Then
                    Return Connections(I)
                End If
            End If
        Next
        Return Nothing


        Exit Function
HandleError:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function


    ''' <summary>
    ''' Raises the equipment event with the packet passed as state. It is used both as a pool work
    ''' item and called directly.
    ''' </summary>
    Public Sub RaisePoolEvent(state As Object)

        On Error GoTo HandleError

        Dim e As dbPacket = DirectCast(state, dbPacket)

        RaiseEvent EquipmentEvent(e)


        Exit Sub
HandleError:
        DealError(Err.Description & "  @  RaisePoolEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sleeps for the packet's Delay in milliseconds, then raises it. It runs on a pool thread, so
    ''' the poster does not wait.
    ''' </summary>
    Public Sub RaiseDelayEvent(state As Object)

        On Error GoTo HandleError
        Dim e As dbPacket = DirectCast(state, dbPacket)

        System.Threading.Thread.Sleep(e.Value("Delay"))
        RaiseEvent EquipmentEvent(e)


        Exit Sub
HandleError:
        DealError(Err.Description & "  @  RaiseDelayEvent")
        Resume Next
    End Sub


    ''' <summary>
    ''' Sleeps for the packet's Delay, then runs the packet as a ConnectionCommand and discards the
    ''' result.
    ''' </summary>
    Public Sub RaiseDelayCommand(state As Object)

        On Error GoTo HandleError
        Dim e As dbPacket = DirectCast(state, dbPacket)

        System.Threading.Thread.Sleep(e.Value("Delay"))
        ConnectionCommand(e)


        Exit Sub
HandleError:
        DealError(Err.Description & "  @  RaiseDelayCommand")
        Resume Next
    End Sub


    ''' <summary>
    ''' Reports dialled digits once dialling pauses. It records the digits, waits three seconds, and
    ''' posts them as CalledTel only if the row is not connected and no digit has been added since.
    ''' If "12" was captured and the row holds "123" after the wait, this worker stops and the one
    ''' queued for the third digit reports instead.
    ''' </summary>
    Public Sub SendDialedDigit(state As Object)

        On Error GoTo HandleError
        Dim sConnList As String
        Dim c As Connection
        Dim mr As ManualResetEvent

        c = DirectCast(state, Connection)


        sConnList = c.Value("DialedDigits")

        If Len(sConnList) = 0 Then Exit Sub

        mr = New ManualResetEvent(False)

        mr.WaitOne(3000, False)

        If UCase(c.Value("Values\State")) = "CONNECTED" Then Exit Sub


        If Len(sConnList) <> Len(c.Value("DialedDigits")) Then Exit Sub
        PostConnectionEvent(c.Value("Device"), c.Id, c.Value("State"), New dbValues("CalledTel=" & sConnList))


        Exit Sub
HandleError:
        DealError(Err.Description & "  @  SendDialedDigit")
        Resume Next
    End Sub

    ''' <summary>
    ''' Keeps digits, * and #. With AllowSpace it also keeps . ( ) + when the next non-blank
    ''' character is a digit, plus single spaces. "(555) 123-4567" gives "5551234567" without
    ''' AllowSpace and "(555) 1234567" with it.
    ''' </summary>
    Protected Function DigitsOnly(Txt As String, Optional AllowSpace As Boolean = False) As String

        On Error GoTo HandleError
        Dim sString As String = ""


        While Len(Txt)
            If InStr("0123456789*#", Left(Txt, 1)) Then
                sString += Left(Txt, 1)
            End If
            ' Appending x keeps Left from returning an empty string when nothing follows.
            If AllowSpace And InStr(".()+", Left(Txt, 1)) And (InStr("0123456789", Left(Trim(Mid(Txt, 2, 10)) & "x", 1)) > 0) Then
                sString += Left(Txt, 1)
            End If
            If AllowSpace And Left(Txt, 1) = " " And Right(" " & sString, 1) <> " " Then
                sString += " "
            End If
            Txt = Mid(Txt, 2)
        End While


        Return sString


        Exit Function
HandleError:
        DealError(Err.Description & "  @  basGlobal.DigitsOnly")
        Resume Next
    End Function


    ''' <summary>
    ''' Keeps letters of either case and, with AllowSpace, single spaces between them.
    ''' </summary>
    Protected Function AlphaOnly(Txt As String, Optional AllowSpace As Boolean = False) As String

        On Error GoTo HandleError
        Dim sString As String = ""

        While Len(Txt) > 0
            If InStr("abcdefghijklmnopqrstuvwxyz", Left(Txt, 1), CompareMethod.Text) Then
                sString += Left(Txt, 1)
            End If
            If AllowSpace And Left(Txt, 1) = " " And Right(" " & sString, 1) <> " " Then
                sString += " "
            End If
            Txt = Mid(Txt, 2)
        End While


        Return sString

        Exit Function
HandleError:
        DealError(Err.Description & "  @  basGlobal.AlphaOnly")
        Resume Next
    End Function

    ''' <summary>
    ''' Serialises monitor requests. The first caller gets False and goes ahead, which sets
    ''' MonitorWait, while callers arriving while it is set are queued as "device,class;" and get
    ''' True. "#Next" pops the next entry into the ByRef arguments and returns False so it can be
    ''' processed. Once the queue is empty, it clears MonitorWait and returns True.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> ' The host's calls and the event thread's "#Next" share the queue
    Public Function MonitorWaitCheck(ByRef sDevice As String, ByRef sClassType As String) As Boolean
        On Error GoTo HandleError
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
        Exit Function
HandleError:
        DealError(Err.Description & " @ Equipment.MonitorWaitCheck")
        Resume Next
    End Function


    ''' <summary>
    ''' The same queue as MonitorWaitCheck, for snapshot requests, holding device names only.
    ''' </summary>
    Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean

        On Error GoTo HandleError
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
        Exit Function
HandleError:
        DealError(Err.Description & " @ Equipment.SnapshotWaitCheck")
        Resume Next
    End Function


    ''' <summary>
    ''' Appends a timestamped line to a per-device log in the debug folder when the level is 3 or
    ''' more. Characters unsuitable for file names are replaced, so "1001/2" goes to Dev1001_2.txt.
    ''' A file over 10,000,000 bytes is deleted before writing, so it starts again.
    ''' </summary>
    Public Sub DebugOutput(sDevice As String, sText As String)
        On Error GoTo HandleError

        If m_Debug < 3 Then
            Exit Sub
        End If
        ' From here any error is skipped silently instead of reaching HandleError.
        On Error Resume Next

        Dim sFilename As String
        sFilename = m_DebugDir & "Dev" & Replace(Replace(Replace(sDevice, "/", "_"), "*", "-"), ":", ".") & ".txt"
        sFilename = Replace(sFilename, "@", "_")
        If File.Exists(sFilename) Then
            If FileLen(sFilename) > 10000000 Then
                Kill(sFilename)
            End If
        End If
        My.Computer.FileSystem.WriteAllText(sFilename, Now.ToString & "  " & sText & vbCrLf, True)


        Exit Sub
HandleError:
        DealError(Err.Description & " @ Equipment.DebugOutput")
        Resume Next
    End Sub


    ''' <summary>
    ''' Setting the level also fixes the log folder as Log under the application folder and creates
    ''' that folder if needed.
    ''' </summary>
    Public Property DebugMode As Integer Implements Interfaces.IEquipment.DebugMode
        Get
            Return m_Debug
        End Get
        Set(value As Integer)
            m_Debug = value
            m_DebugDir = My.Application.Info.DirectoryPath & "\Log\"

            On Error Resume Next
            If Not My.Computer.FileSystem.DirectoryExists(m_DebugDir) Then
                MkDir(m_DebugDir)
            End If
        End Set
    End Property

End Class
