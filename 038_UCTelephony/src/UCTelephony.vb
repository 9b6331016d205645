' Runs telephony equipment links for a central server, either as a Windows service or, with
' "-debug" or "-exe" on the command line, as a process that blocks until a named quit event is
' set. Main queues an Initialize command on qMaster. Initialize opens scSession, whose async event
' and monitor handlers tag each packet with a Source and enqueue it. qMaster_NextEvent then routes
' each packet to SessionEvent, HostEvent or MonitorEvent. The Equipments and Connections
' dictionaries are the shared state that these handlers and Timer30_Timer read and change.
' HostEvent turns server requests into equipment commands and passes dialed numbers through
' ExternalNo, which rewrites them using each equipment's access codes, through TAPI, or through a
' local database lookup for country code 86.
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports UCClient
Imports system.threading

Module UCTelephony

#Region "Declarations"
    ''' <summary>
    ''' The server session, created in Initialize; its AsyncEvent and AsyncMonitor events are only
    ''' enqueued on qMaster, not handled where they arrive.
    ''' </summary>
    Public WithEvents scSession As Session
    ''' <summary>
    ''' Server events and local commands such as Initialize all pass through this queue, and its
    ''' NextEvent handler is where the work is dispatched.
    ''' </summary>
    Public WithEvents qMaster As New EventQueue(False)
    ''' <summary>
    ''' Keyed by equipment entity Id. Timer30_Timer, EquipmentUpdate and EquipmentRemove lock on
    ''' this object while copying, adding or removing, and a DISCONNECTED session event replaces it
    ''' with a new empty dictionary.
    ''' </summary>
    Public Equipments As New Dictionary(Of String, EquipmentHost)()
    ''' <summary>
    ''' Connection objects keyed by string; HostEvent scans the values, locking Connections_Lock in
    ''' the pickup path and the dictionary itself in the CONNECTION path.
    ''' </summary>
    Public Connections As New Dictionary(Of String, Connection)()
    Public Connections_Lock As New Object
    ''' <summary>
    ''' Connection to the Areas.lib location database. InitializeLocation opens it once,
    ''' ExternalNoChina queries it and Quit closes it.
    ''' </summary>
    Public gLocConn As OleDb.OleDbConnection = Nothing
    ''' <summary>
    ''' Loaded when the session reports READY.
    ''' </summary>
    Public Tenants As Entities
    ''' <summary>
    ''' Set only from the ACD resource request on READY; while it is False, HostEvent refuses agent
    ''' commands with NOPERMISSION.
    ''' </summary>
    Public gACD As Boolean = False
    Public CurrPath As String = ""
    ''' <summary>
    ''' Numbers longer than this many characters are treated as external by ExternalNo and by the
    ''' FORWARD feature; the default 5 is replaced in Initialize and again on READY.
    ''' </summary>
    Public MaxExtLength As Integer = 5
    Public MaxNameLength As Integer = 255
    Public AllowNameChanges As Boolean = True
    ''' <summary>
    ''' When True, ExternalNo returns numbers that start with "+" unchanged.
    ''' </summary>
    Public IgnorePlus As Boolean = False
    ''' <summary>
    ''' Time of the last daily directory refresh; because it starts at process start, the first
    ''' refresh is due only after 24 hours have counted.
    ''' </summary>
    Dim LastDirTime As Date = Now
    ''' <summary>
    ''' Fires Timer30_Timer every RetryTimer milliseconds after a first delay of at least two
    ''' minutes.
    ''' </summary>
    Private WithEvents Timer30 As Threading.Timer

    ''' <summary>
    ''' Named manual-reset event that Main blocks on in the -debug and -exe modes; Quit sets it.
    ''' </summary>
    Private mQuit As Threading.EventWaitHandle
    ''' <summary>
    ''' Byte size of the ten Integer fields before mem in LINETRANSLATEOUTPUT (10 × 4 = 40); TAPI
    ''' counts string offsets from the start of the structure, so this is subtracted to index into
    ''' mem.
    ''' </summary>
    Private Const LINETRANSLATEOUTPUT_FIXEDSIZE As Integer = 40

    ''' <summary>
    ''' TAPI address translation; the structure is passed by reference so the call can fill in its
    ''' size fields and the text in mem.
    ''' </summary>
    Public Declare Function lineTranslateAddress Lib "tapi32.dll" (ByVal hLineApp As Integer, ByVal dwDeviceID As Integer, ByVal dwAPIVersion As Integer, ByVal lpszAddressIn As String, ByVal dwCard As Integer, ByVal dwTranslateOptions As Integer, ByRef lpTranslateOutput As LINETRANSLATEOUTPUT) As Integer

    ''' <summary>
    ''' Fixed TAPI output fields followed by an inline 200-element buffer that receives the
    ''' translated strings.
    ''' </summary>
    Public Structure LINETRANSLATEOUTPUT
        Dim dwTotalSize As Integer
        Dim dwNeededSize As Integer
        Dim dwUsedSize As Integer
        Dim dwDialableStringSize As Integer
        Dim dwDialableStringOffset As Integer
        Dim dwDisplayableStringSize As Integer
        Dim dwDisplayableStringOffset As Integer
        Dim dwCurrentCountry As Integer
        Dim dwDestCountry As Integer
        Dim dwTranslateResults As Integer
        ''' <summary>
        ''' Marshalled as an inline array of exactly 200 elements, so the buffer travels inside the
        ''' structure rather than as a pointer.
        ''' </summary>
        <VBFixedString(200), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=200)> Public mem() As Char
    End Structure
#End Region

    ''' <summary>
    ''' Picks the run mode from the command line: "-debug" is matched case-insensitively, "-exe"
    ''' case-sensitively, and anything else starts the Windows service.
    ''' </summary>
    <MTAThread()> _
    Sub Main()
        ' Here and in the module's other handlers, an error is logged through DealError and
        ' execution resumes at the statement after the one that failed, so a failing step is
        ' skipped instead of ending the routine.
        On Error GoTo ErrorHandler
        ' Registered first, so any referenced assembly that normal binding cannot find is looked
        ' for next to the executable before code that needs it runs.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CurrentDomain_AssemblyResolve
        If InStr(Command, "-debug", CompareMethod.Text) > 0 Then
            ' The debug form runs on its own thread, so this thread goes on to queue Initialize
            ' and block.
            ShowDebug()
            qMaster.EnqueueCommand("Initialize", "")
            ' In debug mode the event name comes from GetGuid(False) rather than the fixed name
            ' used with -exe; ManualReset keeps the event signaled once Quit sets it, and WaitOne
            ' holds Main until then.
            mQuit = New Threading.EventWaitHandle(False, Threading.EventResetMode.ManualReset, GetGuid(False))
            mQuit.WaitOne()
        ElseIf InStr(Command, "-exe") > 0 Then
            qMaster.EnqueueCommand("Initialize", "")
            mQuit = New Threading.EventWaitHandle(False, Threading.EventResetMode.ManualReset, "UcFull-Quit-Signal")
            mQuit.WaitOne()
        Else
            ServiceBase.Run(New BaseService)
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  Main")
        Resume Next
    End Sub

    ''' <summary>
    ''' Takes the simple name before the first comma of the requested name, so "UCClient,
    ''' Version=..." gives "UCClient", and loads UCClient.dll from the application folder. A "," is
    ''' appended before the search so a name without a comma is taken whole. If the file is absent,
    ''' the function returns Nothing and the load fails as usual.
    ''' </summary>
    Public Function CurrentDomain_AssemblyResolve(ByVal sender As Object, ByVal args As System.ResolveEventArgs) As System.Reflection.Assembly
        On Error Resume Next
        Dim AssemblyToLoad As String
        AssemblyToLoad = Mid(args.Name, 1, InStr(args.Name & ",", ",", CompareMethod.Text) - 1)
        If Exist(My.Application.Info.DirectoryPath & "\" & AssemblyToLoad & ".dll") Then
            CurrentDomain_AssemblyResolve = System.Reflection.Assembly.LoadFile(My.Application.Info.DirectoryPath & "\" & AssemblyToLoad & ".dll")
        Else
        End If
    End Function


    Public Sub ShowDebug()
        Dim xT As Threading.Thread
        xT = New Threading.Thread(AddressOf ShowDebugThread)
        xT.Start()
    End Sub
    ''' <summary>
    ''' Shows the debug window modally; ShowDialog runs the form's message loop on this thread until
    ''' the window closes.
    ''' </summary>
    Public Sub ShowDebugThread()
        On Error GoTo ErrorHandler
        Dim xForm As New frmDebug
        xForm.ShowDialog()
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  ShowDebugThread")
        Resume Next
    End Sub

    ''' <summary>
    ''' Shuts down in a fixed order: it blanks the Id and Time values under the Exclusive registry
    ''' key, disconnects every equipment, closes the location database, pauses one second, releases
    ''' Main by setting mQuit, and then End terminates the process.
    ''' </summary>
    Public Sub Quit()

        On Error GoTo ErrorHandler
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\UC\Exclusive", "Id", "")
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\UC\Exclusive", "Time", "")
        Dim xEq As EquipmentHost

        For Each xEq In Equipments.Values
            xEq.Disconnect()
        Next

        If Not gLocConn Is Nothing Then
            gLocConn.Close()
        End If

        Threading.Thread.Sleep(1000)

        mQuit.Set()
        End

ErrorHandler:
        DealError(Err.Description & "  @  Quit")
        Resume Next
    End Sub


    ''' <summary>
    ''' Dispatches one packet by its Source, compared case-insensitively. Session and Monitor
    ''' packets go to their handlers. Host packets go to HostEvent, and the result is sent back with
    ''' the packet's HostRequestId. Packets with any other Source are local commands selected by
    ''' Command.
    ''' </summary>
    Private Sub qMaster_NextEvent(ByVal pEvent As dbPacket) Handles qMaster.NextEvent
        On Error GoTo ErrorHandler
        Dim xRes As dbResult
        Dim xTime As Date = Now
        Select Case UCase(pEvent.Value("Source"))
            Case "SESSION"
                SessionEvent(pEvent.Value("Category"), pEvent.Value("Command"), pEvent)
            Case "HOST"
                xRes = HostEvent(pEvent.Value("Category"), pEvent.Value("Command"), pEvent)
                Select Case UCase(pEvent.Value("Command"))
                    ' SET, CREATE and DELETE host requests get no reply; every other host command
                    ' is answered, even when HostEvent returned Nothing.
                    Case "SET", "CREATE", "DELETE"
                    Case Else
                        scSession.Send(xRes, pEvent.Value("HostRequestId"), pEvent.Value("Command"))
                End Select
            Case "MONITOR"
                MonitorEvent(pEvent.Value("MonitorId"), pEvent.Value("Command"), pEvent)
            Case Else
                Select Case UCase(pEvent.Value("Command"))
                    Case "INITIALIZE"
                        Initialize()
                    Case "PING"
                    Case "QUIT"
                        Quit()
                End Select
        End Select
        ' Elapsed time is clamped to at least 0.001 ms and truncated by Int, so an item taking 0.4
        ' ms logs as 0ms; the queue length is logged only while more than 25 items are waiting.
        If qMaster.Count > 25 Then
            DiagnosticsOutput("qMaster " & qMaster.Count & " = " & Int(Math.Max(Now.Subtract(xTime).TotalMilliseconds, 0.001)) & "ms", "", "", "")
        End If
        ' Items that took longer than 1500 ms are logged with the packet's full debug output.
        If Int(Math.Max(Now.Subtract(xTime).TotalMilliseconds, 0.001)) > 1500 Then
            DiagnosticsOutput("### LONG queue command: " & pEvent.DebugOutput(""), "", "", "")
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  qMaster_NextEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs from the queue as the Initialize command. It loads settings and branding, applies
    ''' command-line overrides, connects the session, reads the number-handling options and starts
    ''' the retry timer.
    ''' </summary>
    Public Sub Initialize()

        On Error GoTo ErrorHandler
        Dim xV As String
        Dim xPort, xInt As Integer
        LoadSettings("")
        LoadBranding()
        ' Each argument is split at its first "=": the part before it, with every "-" removed,
        ' becomes the machine-setting key, and the rest becomes the value, so "-Port=21060" sets
        ' Port to "21060". "-debug" sets key "debug" to an empty string, because the "=" appended
        ' for the search lies past the end.
        For Each xV In My.Application.CommandLineArgs
            xMachineSettings.Value(Replace(Left(xV, InStr(xV & "=", "=") - 1), "-", "")) = Mid(xV, InStr(xV & "=", "=") + 1)
        Next
        CurrPath = My.Application.Info.DirectoryPath & "\"
        scSession = New Session
        ' Server and Port come from machine settings, which the command line may just have set;
        ' the default port is 21050.
        xPort = Val(GetSetting("Machine\Port", "21050"))
        scSession.AutoConnectService(GetSetting("Machine\Server", "255.255.255.255") & ":" & xPort, "UC Telephony", "SVC", "")
        MaxExtLength = Val(GetSetting("Machine\MaxExtLength", "5"))
        AllowNameChanges = IsTrue(GetSetting("Machine\AllowNameChanges", "1"))
        ' The branding value supplies IgnorePlus's default, and the machine setting overrides it
        ' when present.
        IgnorePlus = GetBrandingInteger("IgnorePlus", 0) <> 0
        IgnorePlus = IsTrue(GetSetting("Machine\IgnorePlus", IgnorePlus))

        ' The first tick waits for the larger of two minutes and RetryTimer, then repeats every
        ' RetryTimer ms: 30000 gives a first tick at 120 s and then one every 30 s, while 300000
        ' gives 300 s and then every 300 s.
        xInt = Val(GetSetting("Machine\RetryTimer", "30000"))
        Timer30 = New Threading.Timer(AddressOf Timer30_Timer, Nothing, Math.Max(120000, xInt), xInt)

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  Initialize")
        Resume Next
    End Sub

    ''' <summary>
    ''' Periodic maintenance that reconnects equipment with a valid config that is not connected,
    ''' and every 24 hours asks connected equipment with AutoCreate set for its directory.
    ''' </summary>
    Sub Timer30_Timer(ByVal state As Object)
        On Error GoTo ErrorHandler
        ' Static flag that makes a tick return at once while an earlier tick is still running; a
        ' pass can be long because each reconnect waits three seconds.
        Static Busy As Boolean = False
        Dim xEq As EquipmentHost
        Dim xList As List(Of EquipmentHost)
        Dim bDir As Boolean

        If Busy Then
            Exit Sub
        Else
            Busy = True
        End If

        ' The loop works on a copy taken under the lock, so EquipmentUpdate or EquipmentRemove may
        ' change the dictionary meanwhile; an entry removed after the copy is still visited in
        ' this pass.
        SyncLock Equipments
            xList = New List(Of EquipmentHost)(Equipments.Values)
        End SyncLock
        ' Decided once per tick, so every equipment in this pass gets the same answer.
        bDir = DateDiff(DateInterval.Hour, LastDirTime, Now) >= 24
        For Each xEq In xList
            If xEq Is Nothing Then
            ElseIf xEq.Config Is Nothing Then
            ElseIf Not xEq.Config.Valid Then
            ElseIf Not xEq.Connected Then
                ' Reconnects with a Disconnect, a 3-second pause and then a Connect; the pauses
                ' add up, so the pass takes at least 3 s for each offline equipment.
                xEq.Disconnect()
                Threading.Thread.Sleep(3000)
                xEq.Connect()
            ElseIf bDir Then

                ' Directory refresh runs only for connected equipment. LastDirTime is one value
                ' shared by all equipment and is reset after the loop.
                If IsTrue(xEq.Config.Value("AutoCreate")) Then
                    xEq.GetDirectory()
                End If

            End If
        Next
        If bDir Then LastDirTime = Now

        ' Because errors resume at the next statement, this line is still reached after a failure
        ' in the loop, so Busy does not stay set.
        Busy = False
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  Timer30_Timer")
        Resume Next
    End Sub

    ''' <summary>
    ''' An empty event name marks a request from the server to this host: it gets Source "Host" and
    ''' a QueueTime stamp, which MAKECALL uses to refuse requests older than 20 seconds. A named
    ''' event is a session event, and its name becomes the Command.
    ''' </summary>
    Private Sub scSession_AsyncEvent(ByVal sEventCategory As String, ByVal sEventName As String, ByVal xPacket As UCClient.dbPacket) Handles scSession.AsyncEvent
        On Error GoTo ErrorHandler
        If xPacket Is Nothing Then Exit Sub
        If Len(sEventName) = 0 Then
            xPacket.Value("Source") = "Host"
            xPacket.Value("QueueTime") = Now

        Else
            xPacket.Value("Source") = "Session"
            xPacket.Value("Command") = sEventName
        End If
        xPacket.Value("Category") = sEventCategory
        qMaster.EnqueuePacket(xPacket)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  scSession_AsyncEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Each monitor notification gets its monitor id and event name, so MonitorEvent can tell the
    ''' EquipList monitor's ADD, UPDATE and REMOVE apart.
    ''' </summary>
    Private Sub scSession_AsyncMonitor(ByVal sMonitorId As String, ByVal sEventName As String, ByVal xPacket As dbPacket) Handles scSession.AsyncMonitor
        On Error GoTo ErrorHandler
        If xPacket Is Nothing Then Exit Sub
        xPacket.Value("Source") = "Monitor"
        xPacket.Value("MonitorId") = sMonitorId
        xPacket.Value("Command") = sEventName
        qMaster.EnqueuePacket(xPacket)

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  scSession_AsyncMonitor")
        Resume Next

    End Sub

    ''' <summary>
    ''' On READY, claims, loads and monitors the equipment hosted here; on DISCONNECTED, drops all
    ''' equipment state.
    ''' </summary>
    Private Sub SessionEvent(ByVal sEventCategory As String, ByVal sCmd As String, ByVal xPacket As dbPacket)
        On Error GoTo ErrorHandler

        Dim xFilter As dbFilter
        Dim sName, sId As String
        Dim xEq As EquipmentHost
        Select Case sCmd

            Case "READY"
                ' sName is the upper-cased part of FileEnd's result before its first dot, so
                ' "UCTelephony.exe" gives "UCTELEPHONY".
                xFilter = New dbFilter("ClassType=EP")
                sName = UCase(FileEnd(Application.ExecutablePath))
                sName = Left(sName, InStr(sName & ".", ".") - 1)
                ' The id is the text after "-id=" (any case) up to the next space, so "-exe
                ' -id=abc def" gives "abc". Without "-id=", the search finds the copy appended to
                ' the string, Mid starts past the end, sId is empty, and no Id filter is added.
                sId = Mid(Command(), InStr(Command() & "-id=", "-id=", CompareMethod.Text) + 4)
                sId = Left(sId, InStr(sId & " ", " ") - 1)
                If Len(sId) > 0 Then xFilter.Add("Id", sId)
                ' The equipments that this service hosts name it as their Service (the administrator starts and stops it)
                scSession.dbSet("EQUIPMENT", xFilter, New dbValues("Service=" & sName))
                ' Loads every tenant except the one whose Id equals the fixed value given.
                Tenants = scSession.dbGetEntities("TENANT", New dbFilter("Id", "ffffffff-ffff-ffff-ffff-ffffffffffff", "NE"), , True)
                ' The rows of the result's Entities are the current equipment; later changes
                ' arrive as monitor events under the id "EquipList", which MonitorEvent checks.
                Dim xRes As dbResult = scSession.dbMonitor("EQUIPMENT", "EquipList", xFilter, New dbEvents("All,LocationArea\All"), New dbFields("All,LocationArea\All"), New dbOptions("SendValues"))
                ' A machine setting takes priority; otherwise the first equipment's MaxExtLength
                ' is used, with the current value as the fallback.
                MaxExtLength = Val(GetSetting("Machine\MaxExtLength", xRes.FirstEntity.Value("MaxExtLength", MaxExtLength)))
                ' If the monitor could not be set up, the session is dropped.
                If xRes.Success = False Then
                    scSession.Disconnect()
                Else
                    Dim xRow As dbRow
                    For Each xRow In xRes.Rows("Entities")
                        EquipmentUpdate(xRow)
                    Next
                    ' Requests the ACD resource for as many units as there are equipments; gACD
                    ' records whether it was granted.
                    xRes = scSession.RequestResource("ACD", xRes.Rows("Entities").Count, "")
                    gACD = xRes.Success
                End If
            Case "DISCONNECTED"
                ' The dictionaries are replaced with new ones, not cleared. Equipment is
                ' disconnected first.
                For Each xEq In Equipments.Values
                    xEq.Disconnect()
                Next
                Equipments = New Dictionary(Of String, EquipmentHost)
                Connections = New Dictionary(Of String, Connection)
        End Select
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  SessionEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Turns a server request into an equipment command and returns the result that
    ''' qMaster_NextEvent sends back. EQUIPMENT requests find the equipment by Id, DEVICE requests
    ''' search every equipment's device list, and CONNECTION requests search Connections.
    ''' Destinations are converted with ExternalNo before they are passed on.
    ''' </summary>
    Private Function HostEvent(ByVal sEventCategory As String, ByVal sCmd As String, ByVal xPacket As dbPacket) As dbResult
        On Error GoTo ErrorHandler
        Dim xEq As EquipmentHost = Nothing, xDev As Entity
        Dim xConn, xConsult, xP As Connection
        Dim xPack As New dbPacket, xDest As dbResult = Nothing
        Dim sId, sDest, sNewDest As String, sConsultId As String = ""
        If xPacket Is Nothing Then Exit Function
        Select Case UCase(xPacket.Value("Entity"))
            Case "EQUIPMENT"
                Select Case UCase(xPacket.Value("Command"))
                    Case "DIRECTORY"
                        ' A missing Id makes the indexer raise an error; execution resumes at the
                        ' next line with xEq still Nothing, so NOENTITY is returned.
                        xEq = Equipments(xPacket.Value("Id"))
                        If xEq Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")
                        ' The directory is fed back into the equipment as a Directory event; the
                        ' reply is SUCCESS whether or not the directory was fetched.
                        xDest = xEq.GetDirectory()
                        If xDest.Success Then
                            xDest.Packet.Value("Entity") = "EQUIPMENT"
                            xDest.Packet.Value("Event") = "Directory"
                            xEq.EquipmentEvent(xDest.Packet)
                        End If
                        xDest = New dbResult("SUCCESS")
                    ' Reports how a destination would be dialed, without dialing it: the original,
                    ' the ExternalNo result and the equipment's area code.
                    Case "VALIDATEDESTINATION"
                        If Not Equipments.TryGetValue(xPacket.Value("Id"), xEq) Then Return New dbResult("FAILURE", "NOENTITY")
                        xPack.Value("OldDestination") = xPacket.Value("Destination")
                        xPack.Value("NewDestination") = ExternalNo(Trim(xPacket.Value("Destination")), xEq)
                        xPack.Value("LocationUsed") = xEq.AreaCode
                        Return New dbResult("SUCCESS", xPack)
                End Select
            Case "DEVICE"
                xDev = Nothing
                sId = xPacket.Value("Id")
                ' After Exit For, xEq is the equipment whose device list holds the Id, and every
                ' command below goes through that equipment.
                For Each xEq In Equipments.Values
                    xDev = xEq.Devices.Item(sId)
                    If Not xDev Is Nothing Then Exit For
                Next
                If xDev Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")
                ' xPack is the command for the equipment, built from the device's ShortName and
                ' UserId; its Destination is already converted, while sDest keeps the raw value.
                xPack.Value("Command") = xPacket.Value("Command")
                xPack.Value("Device") = xDev.Value("ShortName")
                xPack.Value("UserId") = xDev.Value("UserId")
                xPack.Value("Connection") = xPacket.Value("ConnectionId")
                sDest = xPacket.Value("Destination")
                If Len(sDest) > 0 Then
                    xPack.Value("Destination") = ExternalNo(sDest, xEq)
                End If
                Select Case UCase(xPacket.Value("Command"))
                    Case "SET"
                        ' Changes is searched as text, case-insensitively, so any change whose
                        ' name contains the word triggers the branch.
                        If InStr(xPacket.Value("Changes"), "DontMonitor", CompareMethod.Text) > 0 Then
                            If IsTrue(xDev.Value("DontMonitor", "0")) Then
                                xEq.UnmonitorDevice(xDev)
                            Else
                                xEq.MonitorDevice(xDev)
                            End If
                        End If

                        ' Availability commands go to the PBX unless the device has
                        ' PbxAvailability turned off, and a missing value counts as on; a change
                        ' set with both Availability and AbsenceText sends one Availability
                        ' command carrying both.
                        If IsTrue(xDev.Value("PbxAvailability", "1")) Then
                            If InStr(xPacket.Value("Changes"), "Availability", CompareMethod.Text) > 0 Or _
                                    InStr(xPacket.Value("Changes"), "AbsenceText", CompareMethod.Text) > 0 Then
                                xPack.Value("Feature") = "Availability"
                                xPack.Value("Availability") = xPacket.Value("Values\Availability")
                                xPack.Value("AbsenceText") = xPacket.Value("Values\AbsenceText")
                                xEq.Equipment.FeatureCommand(xPack)
                            End If
                            If InStr(xPacket.Value("Changes"), "UserState", CompareMethod.Text) > 0 Then
                                xPack.Value("Feature") = "UserState"
                                xPack.Value("UserState") = xPacket.Value("Values\UserState")
                                xPack.Value("AbsenceText") = xPacket.Value("Values\AbsenceText")
                                xEq.Equipment.FeatureCommand(xPack)
                            End If
                        End If

                        ' The same xPack is reused, so this command also carries the fields set by
                        ' the earlier features in this request.
                        If AllowNameChanges Then
                            If InStr(xPacket.Value("Changes"), "Name", CompareMethod.Text) > 0 Then
                                If xPacket.HasValue("Values\Name") Then
                                    xPack.Value("Feature") = "ChangeName"
                                    xPack.Value("Device") = xDev.Value("ShortName")
                                    xPack.Value("Name") = xPacket.Value("Values\Name")
                                    xEq.Equipment.FeatureCommand(xPack)
                                End If
                            End If
                        End If
                        Return Nothing

                    Case "MAKECALL"
                        ' Requests whose QueueTime, stamped in scSession_AsyncEvent, is more than
                        ' 20 seconds old are refused with TIMEOUT; a packet without QueueTime
                        ' counts as new.
                        If DateDiff(DateInterval.Second, CDate(xPacket.Value("QueueTime", Now())), Now(), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) > 20 Then
                            Return New dbResult("FAILURE", "TIMEOUT")
                        End If
                        ' A post-dial part is split off the converted number and stored on the
                        ' device: "0123;45" leaves "0123" and stores "45", while "0123:45" stores
                        ' ":45" with the colon kept. ExternalNo re-appends any ";" suffix, so the
                        ' split still finds it.
                        sDest = xPack.Value("Destination")
                        If InStr(sDest, ";") > 0 Then
                            xDev.Value("_NextPostDial") = Mid(sDest, InStr(sDest, ";") + 1)
                            sDest = Left(sDest, InStr(sDest, ";") - 1)
                            xPack.Value("Destination") = sDest
                        ElseIf InStr(sDest, ":") > 0 Then
                            xDev.Value("_NextPostDial") = Mid(sDest, InStr(sDest, ":"))
                            sDest = Left(sDest, InStr(sDest, ":") - 1)
                            xPack.Value("Destination") = sDest
                        End If
                        ' The new connection id, call id, custom data and time are stored on the
                        ' device under _Next keys before the call is placed.
                        xDev.Value("_NextConnectionId") = xPacket.Value("NewConnectionId")
                        xDev.Value("_NextCallId") = xPacket.Value("NewCallId")
                        xDev.Value("_NextCustom") = xPacket.Value("Custom")
                        xDev.Value("_NextConnectionTime") = Now
                        xEq.AgentCheck(xPack)

                        ' The equipment does not dial for analog devices or mobile requests: the
                        ' number is kept in _AnalogDial, and the reply is a WRONGSTATE failure
                        ' with the translated lift-handset text.
                        If IsTrue(xDev.Value("Analog")) Or IsTrue(xPacket.Value("Mobile")) Then
                            xDev.Value("_AnalogDial") = sDest
                            xDest = New dbResult("FAILURE", "WRONGSTATE", xEq.Translate.Translate("Lift handset to dial"))
                        ElseIf (xDev.Value("State", "") = "NOLICENSE") Then
                            xDest = New dbResult("FAILURE", "NOPERMISSION")
                        Else
                            xDest = xEq.Equipment.ConnectionCommand(xPack)
                        End If

                    ' Unlike MAKECALL, the _Next values are stored only after the equipment
                    ' accepts the call, and NewConnectionId defaults to GetGuid(False).
                    ' _AnalogDial moves from the reply to the device, and the reply carries the
                    ' connection id.
                    Case "FASTCALL"
                        xDest = xEq.Equipment.ConnectionCommand(xPack)
                        If xDest.Success Then
                            xDev.Value("_NextConnectionId") = xPacket.Value("NewConnectionId", GetGuid(False))
                            xDev.Value("_NextCallId") = xPacket.Value("NewCallId")
                            xDev.Value("_NextCustom") = xPacket.Value("Custom")
                            xDev.Value("_NextConnectionTime") = Now
                            xDev.Value("_AnalogDial") = xDest.Value("_AnalogDial")
                            xDest.Packet.Value("_AnalogDial") = ""
                            xDest.Packet.Value("ConnectionId") = xDev.Value("_NextConnectionId")
                        End If
                    Case "BARGE"
                        xDest = xEq.Equipment.ConnectionCommand(xPack)
                    ' Agent commands need the ACD license. For every command except AGENTLOGIN,
                    ' the device is the one recorded under "Agent" plus the agent id in the
                    ' equipment's Agents, or the requesting device if none is recorded.
                    Case "AGENTLOGIN", "AGENTLOGOUT", "AGENTSTATE", "AGENTGROUPS"
                        If gACD Then
                            xPack.Value("Agent") = xPacket.Value("Agent")
                            xPack.Value("AgentState") = xPacket.Value("AgentState")
                            xPack.Value("Reason") = xPacket.Value("Reason")
                            xPack.Value("AcdGroup") = xPacket.Value("AcdGroup")
                            xPack.Value("PIN") = xPacket.Value("PIN")
                            If UCase(xPacket.Value("Command")) <> "AGENTLOGIN" Then
                                xPack.Value("Device") = xEq.Agents.Value("Agent" & xPacket.Value("Agent"), xDev.Value("ShortName"))
                            End If
                            xDest = xEq.Equipment.AgentCommand(xPack)
                        Else
                            xDest = New dbResult("FAILURE", "NOPERMISSION", "The '<ACD>' license is required for this feature.")
                        End If
                    Case "SIMULATEEVENT"
                        ' The request packet itself is replayed into the equipment as an event
                        ' whose Event is SimEvent.
                        xPacket.Value("Event") = xPacket.Value("SimEvent")
                        xEq.EquipmentEvent(xPacket)
                        xDest = New dbResult("SUCCESS")
                    Case "FEATURE"
                        xPack.Value("Feature") = xPacket.Value("Feature")
                        xPack.Value("State") = xPacket.Value("State")
                        xEq.AgentCheck(xPack)
                        ' Special cases to transform "legacy" commands into canonical forms.
                        Select Case UCase(xPack.Value("Feature"))
                            ' A forward target longer than MaxExtLength gets the trunk prefix
                            ' unless it already has it or starts with "*": with MaxExtLength 5 and
                            ' TrunkAccess "9", "5551234" becomes "95551234" and "*21" is
                            ' unchanged.
                            Case "FORWARD"
                                sDest = xPacket.Value("State")
                                If Len(sDest) > MaxExtLength AndAlso _
                                    Left(sDest, Len(xEq.TrunkAccess)) <> xEq.TrunkAccess AndAlso _
                                    Left(sDest, 1) <> "*" Then
                                    sDest = xEq.TrunkAccess & sDest
                                End If
                                xPack.Value("State") = sDest
                            Case "USERSTATE"
                                ' State is copied into UserState only when UserState itself was
                                ' not given; AVAILABILITY below does the same for Availability.
                                If xPack.HasValue("State") And Not xPack.HasValue("UserState") Then
                                    xPack.Value("UserState") = xPack.Value("State")
                                End If
                                xPack.Value("AbsenceText") = xPacket.Value("AbsenceText")
                            Case "AVAILABILITY"
                                If xPack.HasValue("State") And Not xPack.HasValue("Availability") Then
                                    xPack.Value("Availability") = xPack.Value("State")
                                End If
                                xPack.Value("AbsenceText") = xPacket.Value("AbsenceText")
                        End Select
                        xDest = xEq.Equipment.FeatureCommand(xPack)
                        ' Some features the equipment does not support are retried in another
                        ' form. MAKECALL and FEATURE dial State as a call, BLOCK becomes DND, and
                        ' REROUTE becomes Forward. Mobile login or logout is raised locally as an
                        ' AgentLogin or AgentLogout event, with the device's ShortName as Agent
                        ' and State as Device.
                        If xDest.ErrorCode = "COMMANDNOTSUPPORTED" Then
                            Select Case UCase(xPack.Value("Feature"))
                                Case "MAKECALL", "FEATURE"
                                    xPack.Value("Destination") = xPacket.Value("State")
                                    xPack.Value("Command") = "MakeCall"
                                    xDest = xEq.Equipment.ConnectionCommand(xPack)
                                Case "BLOCK"
                                    xPack.Value("Feature") = "DND"
                                    xDest = xEq.Equipment.FeatureCommand(xPack)
                                Case "REROUTE"
                                    xPack.Value("Feature") = "Forward"
                                    xDest = xEq.Equipment.FeatureCommand(xPack)
                                Case "MOBILELOGIN", "MOBILELOGOUT"
                                    xPack.Value("Entity") = "DEVICE"
                                    Select Case UCase(xPack.Value("Feature"))
                                        Case "MOBILELOGIN"
                                            xPack.Value("Event") = "AgentLogin"
                                        Case Else
                                            xPack.Value("Event") = "AgentLogout"
                                    End Select
                                    xPack.Value("Agent") = xPack.Value("Device")
                                    xPack.Value("Device") = xPack.Value("State")
                                    xPack.Value("State") = ""
                                    xEq.EquipmentEvent(xPack)
                            End Select
                        End If
                    ' With NewDestination given, the pickup goes straight to the deflect logic
                    ' below; otherwise the equipment's own pickup is tried first, and the deflect
                    ' logic is used only if that is not supported.
                    Case "PICKUP"
                        xEq.AgentCheck(xPack)
                        If xPacket.HasValue("NewDestination") Then GoTo Pickup
                        xDest = xEq.Equipment.ConnectionCommand(xPack)
                    Case Else
                        xEq.AgentCheck(xPack)
                        xDest = xEq.Equipment.ConnectionCommand(xPack)
                End Select
                ' Any result except COMMANDNOTSUPPORTED is returned now; an unsupported result
                ' continues into the Pickup block, which acts only for PICKUP.
                If xDest.ErrorCode = "COMMANDNOTSUPPORTED" Then
                Else
                    Return xDest
                End If

Pickup:
                ' The ringing call is deflected to the requesting device's ShortName, or to the
                ' converted NewDestination when one is given.
                If UCase(xPacket.Value("Command")) = "PICKUP" Then
                    sNewDest = xDev.Value("ShortName")
                    If Len(xPacket.Value("NewDestination")) > 0 Then
                        sNewDest = ExternalNo(xPacket.Value("NewDestination"), xEq)
                    End If

                    ' The device being picked up is the one in the same equipment whose ShortName
                    ' equals the raw Destination; the first of its connections in RINGING state is
                    ' deflected with Pickup set.
                    xDev = xEq.Devices.Item("ShortName", sDest)
                    xPack = Nothing

                    sId = xDev.Id

                    SyncLock Connections_Lock
                        For Each xConn In Connections.Values
                            If xConn.Value("DeviceId") = sId _
                                    AndAlso xConn.Value("State") = "RINGING" Then
                                xPack = New dbPacket()
                                xPack.Value("Command") = "DEFLECT"
                                xPack.Value("Destination") = sNewDest
                                xPack.Value("Connection") = xConn.Value("Connection")
                                xPack.Value("Pickup") = "1"
                                xPack.Value("Device") = sDest
                                Exit For
                            End If
                        Next
                    End SyncLock

                    If Not xPack Is Nothing Then
                        xDest = xEq.Equipment.ConnectionCommand(xPack)
                    Else
                        ' If no ringing call is found, the earlier result is returned; it is
                        ' Nothing when the GoTo skipped the equipment's own pickup.
                        Return xDest
                    End If
                End If

            Case "CONNECTION"
                xP = Nothing
                xConsult = Nothing
                sId = xPacket.Value("Id")
                sConsultId = xPacket.Value("ConsultId")
                ' An id of 38 characters loses its first and last characters and is lower-cased to
                ' match Connection.Id, so "{AB12...}" becomes "ab12...".
                If Len(sId) = 38 Then
                    sId = LCase(Mid(sId, 2, 36))
                End If
                If Len(sConsultId) = 38 Then
                    sConsultId = LCase(Mid(sConsultId, 2, 36))
                End If
                SyncLock Connections
                    ' The loop does not stop early, so one pass can find both the connection and
                    ' its consultation call.
                    For Each xConn In Connections.Values
                        If xConn.Id = sId Then
                            xP = xConn
                        End If
                        If Len(sConsultId) > 0 And xConn.Id = sConsultId Then
                            xConsult = xConn
                        End If
                    Next
                End SyncLock
                If xP Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")
                ' The command goes to the equipment recorded on the connection; if that equipment
                ' is gone, the reply is NOTAVAILABLE.
                If Not Equipments.TryGetValue(xP.Value("EquipmentId"), xEq) Then Return New dbResult("FAILURE", "NOTAVAILABLE")
                xPack.Value("Command") = xPacket.Value("Command")
                xPack.Value("Device") = xP.Value("Device")
                xPack.Value("Connection") = xP.Value("Connection")
                If xConsult Is Nothing Then
                Else
                    xPack.Value("Consultation") = xConsult.Value("Connection")
                End If
                sDest = xPacket.Value("Destination")
                If Len(sDest) > 0 Then
                    xPack.Value("Destination") = ExternalNo(sDest, xEq)
                End If
                xPack.Value("DTMF") = xPacket.Value("DTMF")
                xPack.Value("Code") = xPacket.Value("Code")
                xPack.Value("Tel") = xPacket.Value("Tel")
                xPack.Value("Name") = xPacket.Value("Name")
                Select Case UCase(xPacket.Value("Command"))
                    ' A SET that changes AccountCode becomes a SetAccountCode command carrying the
                    ' new code.
                    Case "SET"
                        If Len(xPacket.Value("Values\AccountCode")) <> 0 Then
                            xPack.Value("Command") = "SetAccountCode"
                            xPack.Value("Code") = xPacket.Value("Values\AccountCode")
                        End If
                End Select
                If Len(xPacket.Value("NewConnectionId")) > 0 Then
                    ' Blind Transfer
                    Dim xDevice As Entity = Nothing
                    ' Blind transfer: the new ids are stored on the device that owns the
                    ' connection. The loop uses its own variable, so the command below still goes
                    ' through the equipment that owns the connection.
                    For Each xHost As EquipmentHost In Equipments.Values
                        xDevice = xHost.Devices.Item(xP.Value("DeviceId"))
                        If Not xDevice Is Nothing Then
                            xDevice.Value("_NextConnectionId") = xPacket.Value("NewConnectionId")
                            xDevice.Value("_NextCallId") = xPacket.Value("NewCallId")
                            xDevice.Value("_NextConnectionTime") = Now
                            Exit For
                        End If
                    Next
                End If
                xEq.AgentCheck(xPack)
                xDest = xEq.Equipment.ConnectionCommand(xPack)

        End Select
        ' Requests that match no branch return Nothing, the initial value of xDest.
        Return xDest
        Exit Function
ErrorHandler:
        DealError(Err.Description & "  @  SessionEvent")
        Resume Next
    End Function

    ''' <summary>
    ''' Rewrites a dialed number into the form the equipment's trunk expects, using its access
    ''' codes, country code, area codes and dialing rule. Extensions and numbers starting with "*"
    ''' or "#" pass through unchanged. Any ";" suffix is set aside and re-appended at the end.
    ''' Equipment with TapiRules uses TAPI translation instead.
    ''' </summary>
    Public Function ExternalNo(ByVal sDest As String, ByVal eq As EquipmentHost) As String
        On Error GoTo ErrorHandler
        Dim sVar As String

        If eq.TapiRules Then Return ExternalNoTapi(sDest, eq)
        ' sVar keeps the ";" and everything after it, so "0123456789;22" gives sDest "0123456789"
        ' and sVar ";22".
        sVar = Mid(sDest, InStr(sDest & ";", ";"))
        sDest = Left(sDest, InStr(sDest & ";", ";") - 1)

        If Len(sDest) > MaxExtLength AndAlso Left(sDest, 1) <> "*" AndAlso Left(sDest, 1) <> "#" Then
            ' A leading "+" is replaced by the international access code, so with "00", "+4420..."
            ' becomes "004420..."; with IgnorePlus the number is returned untouched.
            If Left(sDest, 1) = "+" Then
                If IgnorePlus Then
                    Return sDest & sVar
                Else
                    ' Idiot proofing to handle various ways the with-Plus format is stored.
                    sDest = eq.InternationalAccess & Mid(sDest, 2)
                End If
            End If
            sDest = DigitsOnly(sDest, False)
            ' A number dialed internationally to the equipment's own country is made domestic:
            ' with "00", country "44" and standard access "0", "00442071234567" becomes
            ' "02071234567".
            If Left(sDest, Len(eq.InternationalAccess & eq.CountryCode)) = eq.InternationalAccess & eq.CountryCode Then
                sDest = Mid(sDest, Len(eq.InternationalAccess & eq.CountryCode) + 1)
                If Left(sDest, Len(eq.StdAccess)) <> eq.StdAccess Then
                    sDest = eq.StdAccess & sDest
                End If
            End If

            ' For country 54, the standard access code followed by "11" is removed, so with "0",
            ' "01143211234" becomes "43211234".
            If eq.CountryCode = "54" Then
                ' ARGENTINA
                Dim sCheck As String = eq.StdAccess & "11"
                If Left(sDest, Len(sCheck)) = (sCheck) Then
                    sDest = Mid(sDest, Len(sCheck) + 1)
                End If
            ElseIf eq.CountryCode = "86" Then
                ' CHINA
                sDest = ExternalNoChina(sDest, eq)
            End If
            ' sAccess is the international access code if the number now starts with it, and the
            ' standard access code otherwise.
            Dim sAccess As String
            sAccess = eq.StdAccess
            If Left(sDest, Len(eq.InternationalAccess)) = eq.InternationalAccess Then
                sAccess = eq.InternationalAccess
            End If

            ' Runs when that access code is empty, and ends by adding TrunkAccess whatever the
            ' country.
            If Len(sAccess) = 0 Then
                If eq.CountryCode = "1" Then
                    ' For country 1, a trunk code already present is removed only when at least 10
                    ' digits follow it: with TrunkAccess "9", "95551234567" becomes "5551234567",
                    ' but "9555123" is left as it is.
                    If Len(eq.TrunkAccess) > 0 AndAlso Left(sDest, Len(eq.TrunkAccess)) = eq.TrunkAccess Then
                        ' Remove the "trunk code" from the front if the destination includes it.
                        If Len(sDest) >= Len(eq.TrunkAccess) + 10 Then
                            sDest = Mid(sDest, Len(eq.TrunkAccess) + 1)
                        End If
                    End If
                    ' Only 10-digit numbers get the local or long-distance decision; other lengths
                    ' go straight to the trunk prefix.
                    If Len(sDest) = 10 Then
                        ' This is "unique" to the USA - the need to add a "1" to local calls in certain areas.
                        sAccess = ""
                        ' LocalAreas "*" treats every area as local, so nothing is added.
                        If eq.LocalAreas = "*" Then
                        ElseIf Len(eq.LocalAreas) > 0 Then
                            Dim sArea As String
                            ' With LocalAreas "212,646", "6465551234" is local and kept, or
                            ' becomes "5551234" when DialingRule starts with "7"; "3105551234"
                            ' becomes "13105551234".
                            For Each sArea In eq.LocalAreas.Split(",")
                                If Len(sArea) Then
                                    If Left(sDest, Len(sArea)) = sArea Then
                                        sAccess = "L"
                                        If Left(eq.DialingRule, 1) = "7" Then
                                            sDest = Mid(sDest, 4)
                                        End If
                                        Exit For
                                    End If
                                End If
                            Next
                            If Len(sAccess) Then
                            Else
                                ' The area is not in the list: prefix "1".
                                sDest = "1" & sDest
                            End If
                        Else
                            ' Old legacy USA logic based on the "OverLay" list
                            If Left(sDest, 3) = eq.AreaCode Then
                                sAccess = Left(eq.DialingRule, 1)
                            ElseIf InStr(eq.OverlayCode, Left(sDest, 3)) > 0 Then
                                sAccess = Mid(eq.DialingRule, 2, 1)
                            End If
                            ' The first DialingRule character applies to the equipment's own area
                            ' code and the second to areas found in OverlayCode. With AreaCode
                            ' "212" and DialingRule "7D", "2125551234" becomes "5551234", an
                            ' overlay area stays at 10 digits, and any other area gets a "1" in
                            ' front.
                            Select Case sAccess
                                Case "7"    ' 7-digit local dialing - remove the area code
                                    sDest = Mid(sDest, 4)
                                Case "D"    ' 10-digit local dialing - keep the number as it is
                                Case Else
                                    ' Calls outside the local area require at least a "1".
                                    sDest = "1" & sDest
                            End Select
                        End If
                    End If
                ElseIf eq.CountryCode = "52" Then
                    ' MEXICO - calls outside the local area are dialed with 01, then area code and number
                    If Len(sDest) = 10 Then
                        ' For country 52, a 10-digit number becomes "01" followed by the number.
                        sDest = "01" & sDest
                    End If
                End If
                ' Add trunk access
                sDest = eq.TrunkAccess & sDest

            Else
                ' With DialingRule "L", a number that starts with the area code drops it: AreaCode
                ' "020" and TrunkAccess "9" turn "02071234567" into "971234567".
                If eq.DialingRule = "L" AndAlso Left(sDest, Len(eq.AreaCode)) = eq.AreaCode Then
                    sDest = eq.TrunkAccess & Mid(sDest, Len(eq.AreaCode) + 1)
                ElseIf eq.TrunkAccess = Left(sAccess, Len(eq.TrunkAccess)) Then
                    If Left(sDest, Len(eq.TrunkAccess & eq.InternationalAccess)) <> eq.TrunkAccess & eq.InternationalAccess Then
                        sDest = eq.TrunkAccess & sDest
                    End If
                ElseIf Left(sDest, Len(eq.TrunkAccess)) <> eq.TrunkAccess Then
                    sDest = eq.TrunkAccess & sDest
                ElseIf eq.TrunkAccess = "0" And eq.CountryCode = "39" Then
                    ' ITALY - add an extra 0 to number
                    sDest = eq.TrunkAccess & sDest
                End If
            End If
        End If
        Return sDest & sVar

        Exit Function
ErrorHandler:
        DealError(Err.Description & "  @  ExternalNo")
        Resume Next

    End Function

    ''' <summary>
    ''' Has TAPI translate the number with the system's dialing rules and returns the dialable
    ''' string, or the input unchanged if the call fails.
    ''' </summary>
    Public Function ExternalNoTapi(ByVal sDest As String, ByVal eq As EquipmentHost) As String
        On Error GoTo ErrorHandler
        Dim xRes As LINETRANSLATEOUTPUT
        xRes = New LINETRANSLATEOUTPUT()
        xRes.mem = Space(200)
        ' 240 is the 40-byte fixed part plus the 200-element mem buffer.
        xRes.dwTotalSize = 240

        Dim xRet As Integer = lineTranslateAddress(0, 0, &H20000, sDest, 0, 0, xRes)
        If xRet = 0 Then
            ' The dialable string's offset counts from the start of the structure, so 40 is
            ' subtracted to index mem and 1 is added for Mid's 1-based start. One is taken off the
            ' size to drop the terminating null, with a floor of 0. An offset of 40 with a size of
            ' 11 reads the first 10 characters.
            Return Trim(Mid(CType(xRes.mem, String), xRes.dwDialableStringOffset - LINETRANSLATEOUTPUT_FIXEDSIZE + 1, Math.Max(xRes.dwDialableStringSize - 1, 0)))
        Else
            Return sDest
        End If
ErrorHandler:
        DealError(Err.Description & "  @  ExternalNoTapi")
        Resume Next
    End Function

    ''' <summary>
    ''' Applies EquipList monitor events: ADD creates or updates an equipment, UPDATE re-applies it
    ''' when something other than text, state or capabilities changed, and REMOVE drops it.
    ''' </summary>
    Private Sub MonitorEvent(ByVal sMonitorId As String, ByVal sEventName As String, ByVal xPacket As dbPacket)
        On Error GoTo ErrorHandler

        If sMonitorId = "EquipList" Then
            If sEventName = "ADD" Then
                EquipmentUpdate(xPacket.SubPacket("Values"))
            ElseIf sEventName = "UPDATE" Then
                Dim sChanges As String
                sChanges = xPacket.Value("Changes", "")
                ' "Text,", "State," and "Capabilities," are removed from the change list, so
                ' "State,Text," leaves nothing and is ignored, while "State,Ip," leaves "Ip," and
                ' triggers an update.
                sChanges = Replace(sChanges, "Text,", "", 1, -1, CompareMethod.Text)
                sChanges = Replace(sChanges, "State,", "", 1, -1, CompareMethod.Text)
                sChanges = Replace(sChanges, "Capabilities,", "", 1, -1, CompareMethod.Text)
                If Len(sChanges) > 0 Then
                    EquipmentUpdate(xPacket.SubPacket("Values"))
                End If
            ElseIf sEventName = "REMOVE" Then
                EquipmentRemove(xPacket.Value("Id"))
            End If
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  MonitorEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Adds or updates one equipment from its values and restarts its link when needed; equipment
    ''' marked Remote is skipped.
    ''' </summary>
    Private Sub EquipmentUpdate(ByVal Packet As dbPacket)
        On Error GoTo ErrorHandler
        Dim xEq As EquipmentHost
        Dim bChange As Boolean = False
        If IsTrue(Packet.Value("Remote")) Then Exit Sub
        Packet.Value("PartnerId") = GetBrandingText("PartnerId", "")

        ' A known equipment is restarted only if PbxType or Ip changed, Restart is set, or it has
        ' no Equipment object; a changed Debug value is applied without a restart. Equipment with
        ' no Config or in NOLICENSE state is left as it is.
        If Equipments.ContainsKey(Packet.Id) Then
            xEq = Equipments(Packet.Id)
            If xEq.Config Is Nothing Then
                Exit Sub
            ElseIf xEq.Config.Value("State") = "NOLICENSE" Then
                Exit Sub
            End If
            If xEq.Config.Value("PbxType") <> Packet.Value("PbxType") Then
                bChange = True
            End If
            If xEq.Config.Value("Ip") <> Packet.Value("Ip") Then
                bChange = True
            End If
            If IsTrue(xEq.Config.Value("Restart")) Then
                bChange = True
            End If
            If xEq.Equipment Is Nothing Then
                bChange = True
            ElseIf xEq.Equipment.DebugMode <> Packet.Value("Debug", 0) Then
                xEq.Equipment.DebugMode = Packet.Value("Debug", 0)
            End If
            ' The new values are merged into the config only after the comparisons above, so those
            ' comparisons see the old values against the new ones.
            xEq.Config.Merge(Packet, False)
        Else
            xEq = New EquipmentHost
            ' A new equipment is first hosted by this session; its devices, with State, are loaded
            ' and sorted by ShortName, and it is added under the dictionary lock and marked for
            ' start.
            scSession.dbHost("EQUIPMENT", "", New dbHosts(Packet.Value("Id") & "="), Nothing, "Ignore")
            xEq.Devices = scSession.dbGetEntities("DEVICE", New dbFilter("EquipmentId", Packet.Value("Id")), New dbFields("All,State"), True)
            xEq.Devices.Packet.Sort("ShortName", True)
            SyncLock Equipments
                Equipments.Add(Packet.Id, xEq)
            End SyncLock
            bChange = True
        End If

        If bChange Then
            ' No start for equipment that the server marks NOLICENSE.
            If UCase(Packet.Value("State", "")) = "NOLICENSE" Then
                Exit Sub
            End If
            ' The listed PBX types, matched as whole entries between commas and
            ' case-insensitively, need the PXP resource; without it, the equipment gets an empty
            ' config and a NOLICENSE update event is raised through it instead of starting it.
            If InStr(",SamsungSCME,Mitel2,", "," & Packet.Value("PBXType") & ",", CompareMethod.Text) > 0 Then
                Dim xResource As dbResult = scSession.RequestResource("PXP")
                If Not xResource.Success Then
                    Dim xReply As New dbPacket
                    xReply.Value("Entity") = "EQUIPMENT"
                    xReply.Value("Event") = "Update"
                    xReply.Value("Values\State") = "NOLICENSE"
                    xReply.Value("Values\Text") = "No license"
                    xEq.Config = New dbPacket
                    xEq.EquipmentEvent(xReply)
                    Exit Sub
                End If
            End If
            ' Initalize starts the equipment link with the received values.
            xEq.Initalize(Packet)
        End If

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  EquipmentChange")
        Resume Next
    End Sub

    Private Sub EquipmentRemove(ByVal sId As String)
        On Error GoTo ErrorHandler
        If Equipments.ContainsKey(sId) Then
            Dim xEq As EquipmentHost
            xEq = Equipments.Item(sId)
            xEq.Disconnect()
            If xEq.Devices Is Nothing Then
            Else
                ' The equipment's link is disconnected first, then the device list is disposed and
                ' cleared before removal.
                xEq.Devices.Dispose()
                xEq.Devices = Nothing
            End If
            SyncLock Equipments
                Equipments.Remove(sId)
            End SyncLock
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  EquipmentRemove")
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens the Areas.lib database next to the executable and keeps the connection in gLocConn for
    ''' ExternalNoChina; nothing happens if it is already open or the file is missing.
    ''' </summary>
    Friend Sub InitializeLocation()
        On Error GoTo ErrorHandler
        If Not gLocConn Is Nothing Then Exit Sub
        If Exist(My.Application.Info.DirectoryPath & "\Areas.lib") Then
            gLocConn = New OleDb.OleDbConnection()
            ' The OLE DB provider depends on whether the process is 64-bit, because the Jet
            ' provider is available only to 32-bit processes.
            If Environment.Is64BitProcess Then
                gLocConn.ConnectionString = "Provider=Microsoft.Ace.Oledb.12.0;Data source=" & My.Application.Info.DirectoryPath & "\Areas.lib"
            Else
                gLocConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & My.Application.Info.DirectoryPath & "\Areas.lib"
            End If

            gLocConn.Open()
            ' If the open did not succeed, gLocConn is cleared so a later call can try again.
            If gLocConn.State = ConnectionState.Open Then
            Else
                gLocConn = Nothing
            End If

        End If

        Exit Sub
ErrorHandler:
        DealError(Err.Description & " @ InitializeLocation")
        Resume Next
    End Sub


    ''' <summary>
    ''' Normalises a country-86 number and drops its leading 0 when the location database places it
    ''' in the equipment's own area.
    ''' </summary>
    Public Function ExternalNoChina(ByVal sDest As String, ByVal eq As EquipmentHost) As String
        On Error GoTo ErrorHandler

        ' The "0086" prefix becomes "0", and an 11-digit number starting with "1" gets a "0" in
        ' front, so "13812345678" becomes "013812345678".
        If Left(sDest, 4) = "0086" Then
            sDest = "0" & Mid(sDest, 5)
        End If
        If Left(sDest, 1) = "1" And Len(sDest) = 11 Then
            sDest = "0" & sDest
        End If

        ' Only numbers that start with "01" and are at least 11 characters long are looked up; all
        ' others return here.
        If Left(sDest, 2) <> "01" Or Len(sDest) < 11 Then
            Return sDest
        End If

        Dim xPack As OleDb.OleDbCommand
        Dim xRead As OleDb.OleDbDataReader
        ExternalNoChina = sDest
        ' The key is characters 2 to 8 as a number, 1381234 for "013812345678", and the row with
        ' the largest MobileInt not above the key is taken.
        xPack = New OleDb.OleDbCommand("SELECT top 1 * FROM China where MobileInt<=" & Val(Mid(sDest, 2, 7)) & " order by mobileint desc", gLocConn)
        xRead = xPack.ExecuteReader()
        xPack.Dispose()

        If xRead.Read() Then
            ' If "0" plus that row's AreaCode equals the equipment's area code, the leading 0 is
            ' dropped and "13812345678" is returned; otherwise the number keeps it.
            If "0" & xRead("AreaCode") = eq.AreaCode Then
                ExternalNoChina = Mid(sDest, 2)
            End If
        End If

        xRead.Close()
        Exit Function
ErrorHandler:
        DealError(Err.Description & " @ InitializeLocation")
        Resume Next
    End Function

End Module
