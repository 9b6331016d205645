' Drives telephone lines through the Windows TAPI line API and reports their activity to a host as
' dbPacket events through the IEquipment interface. Initialize stores the configuration. Connect
' queues Connect_Worker, which initializes TAPI, enumerates line devices into the Devices
' dictionary and the Directory packet, and releases GetDirectory through m_DirReady; in
' event-handle mode it then stays in MainLoop, feeding each TAPI message to LineEvent. LineEvent
' reads call details through GetCallInfo and turns call-state and call-info messages into
' PostConnectionEvent calls, which keep the shared Connections array under EventSynch and raise
' EquipmentEvent inline, after a delay or on the thread pool. Monitor must open a device's line
' before Snapshot, FeatureCommand or MAKECALL can act on it, and the call handles that
' ConnectionCommand receives are the connection ids that LineEvent posted.
Imports System.IO
Imports torviniaTapi.TapiDef
Imports torviniaTapi.Common
Imports UCClient

''' <summary>
''' Each instance holds its own TAPI application handle, device table and connection table in the
''' fields below, and reports to the host through the EquipmentEvent event.
''' </summary>
Public Class Equipment
    Implements UCClient.Interfaces.IEquipment


    ''' <summary>
    ''' Connection table shared by event and command threads and guarded by EventSynch. Slot 0 is
    ''' never filled: the indexed loops start at 1, and the first new connection grows the array to
    ''' Connections(1). A cleared slot is replaced by an empty Connection and later reused rather
    ''' than removed, so the array only grows.
    ''' </summary>
    Public Connections(0) As Connection
    ''' <summary>
    ''' Sequence stamped on every posted packet; it runs from 1 to 100000 and then wraps back to 1.
    ''' </summary>
    Private EventNo As Integer = 0

    Protected m_Id As String = "" '( Immutable ) 
    ''' <summary>
    ''' Thresholds the code actually tests: some DiagnosticsOutput calls need a level above 0 and
    ''' others above 1, DebugOutput files need 3 or more, and levels above 4 add one trace file per
    ''' connection.
    ''' </summary>
    Public m_Debug As Integer = 0 ' ( READ/WRITE ) 0=None,1=Normal,2=Important,4=Diagnostic
    ''' <summary>
    ''' Prefixed directly to file names, so it must end with a path separator; the DebugMode setter
    ''' gives it one.
    ''' </summary>
    Public m_DebugDir As String = "" ' ( READ/WRITE ) Log folder
    Friend m_Config As New dbPacket ' ( Configuration ) 

    ''' <summary>
    ''' MonitorWait is True while a monitor request is being handled; requests arriving meanwhile
    ''' are parked in MonitorTodo as 'device,classtype;' entries until MonitorWaitCheck is called
    ''' with '#Next'.
    ''' </summary>
    Private MonitorWait As Boolean = False
    Private MonitorTodo As String = "" 'string: The wait list
    ''' <summary>
    ''' Same scheme as the monitor queue, with entries of the form 'device;'.
    ''' </summary>
    Private SnapshotWait As Boolean = False
    Private SnapshotTodo As String = "" 'string: The wait list
    Private m_Disconnect As Boolean = False ' ( Internal ) 
    ''' <summary>
    ''' When True, connection events without a delay are queued on the thread pool; when False,
    ''' PostConnectionEvent raises them on its own thread.
    ''' </summary>
    Private m_EventPool As Boolean = False ' ( Internal ) 
    Public Event EquipmentEvent(ByVal Packet As dbPacket) Implements Interfaces.IEquipment.EquipmentEvent
    Public m_Trunk As String = ""
    ''' <summary>
    ''' Known line devices keyed by their address text. Every access takes SyncLock on the
    ''' dictionary itself, because Connect_Worker, LineEvent and command threads all use it.
    ''' </summary>
    Private Devices As New Dictionary(Of String, tDevice)
    ''' <summary>
    ''' Directory returned by GetDirectory, rebuilt with Extensions and Trunks sub-packets on each
    ''' Connect_Worker run.
    ''' </summary>
    Private m_Directory As New dbPacket("Directory")
    ''' <summary>
    ''' Reset when enumeration starts and set when it ends, so GetDirectory can wait for a directory
    ''' that is still being built.
    ''' </summary>
    Private m_DirReady As New Threading.ManualResetEvent(False) '( Internal )
    ''' <summary>
    ''' Lock object for Connections; PostConnectionEvent, GetConnection and the third GetDevice
    ''' overload take it.
    ''' </summary>
    Private EventSynch As New Object

    ' Local variables for TAPI driver.
    ' ************************************************
    ' The Application Object Handle.

    Dim ghLineApp As Integer = 0
    ' The Number of TAPI devices.
    Private gTapiDeviceCount As Integer = 0
    ' The PBX Type.
    Private gPbxType As String = "Unknown"
    ''' <summary>
    ''' Provider info text of the first device that fixed the PBX type. Once it is set, devices from
    ''' other providers are skipped during enumeration.
    ''' </summary>
    Private gTapiType As String = ""
    ''' <summary>
    ''' Starts as the TapiPbxType setting and is replaced by the upper-cased line name of the first
    ''' qualifying device.
    ''' </summary>
    Private gTapiType2 As String = ""
    ' Boolean to declare if there should be an Interdigit time out so that
    ' rapid numeric sequences are not chopped up.
    Private gNoInterDigit As Object = False
    ' Event handle.
    Private gEvent As Integer
    ''' <summary>
    ''' When True, every TAPI device is listed with a made-up extension of 100 plus its index
    ''' instead of its reported address.
    ''' </summary>
    Private gAllDevices As Boolean = False
    ''' <summary>
    ''' Prefix that GetCallInfo adds to long caller numbers for one PBX type; read from
    ''' LocationArea\Country\StdAccess.
    ''' </summary>
    Private m_StdCode As String
    ''' <summary>
    ''' Milliseconds by which CLEARED connection events are held back; passed to RaiseDelayEvent
    ''' through the packet's Delay value.
    ''' </summary>
    Private m_ClearDelay As Integer = 0
    ''' <summary>
    ''' Read from FirstParty on Connect. When True, a newly monitored line gets a Snapshot instead
    ''' of a plain ONLINE update.
    ''' </summary>
    Private m_FirstParty As Boolean = False
    ''' <summary>
    ''' Addresses being monitored, kept as ',a,b,' with a comma at both ends so a search for ',a,'
    ''' cannot match part of a longer address; for example ',10,' is not found in ',101,'.
    ''' </summary>
    Private m_Monitors As String = ","
    ''' <summary>
    ''' 0 makes Connect_Worker ask TAPI to signal an event handle and then run MainLoop; any other
    ''' value registers LineEvent as a callback instead.
    ''' </summary>
    Private m_EventMethod As Integer = 0




    ''' <summary>
    ''' Does no setup; Initialize must supply m_Config before Connect is called.
    ''' </summary>
    Public Sub New()
    End Sub

    'Post event 
    Public Sub PostEquipmentInformation(ByVal sText As String)
        ' Most methods here use the same pattern: the handler at L0 is installed, execution jumps
        ' to L1, and any later runtime error goes to DealError with the method name, after which
        ' Resume Next continues with the statement after the one that failed.
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ PostEquipmentInformation") : Resume Next
L1:
        ' Information events carry only Values\Text; the same text also goes to the shared 'All'
        ' debug file.
        Dim Vars As dbPacket = New dbPacket
        Vars.Value("Values\Text") = sText
        ' DiagnosticsOutput is called only when a debug level is set, while DebugOutput applies
        ' its own threshold of level 3.
        If m_Debug > 0 Then DiagnosticsOutput(sText)
        DebugOutput("All", "Info: " & sText)
        PostEquipmentEvent("Information", Vars)
    End Sub

    Public Sub PostEquipmentError(ByVal sText As String)

        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ PostEquipmentError") : Resume Next
L1:
        Dim Vars As dbPacket = New dbPacket
        Vars.Value("Values\Text") = sText
        ' Only error events carry Translate=1, which is what separates them from Information
        ' packets with the same text field.
        Vars.Value("Translate") = "1"
        DebugOutput("Error", sText)
        PostEquipmentEvent("Error", Vars)
    End Sub

    Public Sub PostEquipmentState(ByVal sState As String)

        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ PostEquipmentState") : Resume Next
L1:
        Dim Vars As dbPacket = New dbPacket
        Vars.Value("Values\State") = sState
        DebugOutput("All", "State: " & sState)
        ' Equipment state changes go out as Update events, the same shape Connect_Worker and
        ' MainLoop use for CONNECTED and DISCONNECTED.
        PostEquipmentEvent("Update", Vars)
    End Sub

    Public Sub PostEquipmentEvent(ByVal sEvent As String, Optional ByVal Vars As dbPacket = Nothing)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ PostEquipmentEvent") : Resume Next
L1:
        ' The caller's packet is swapped for a clone before stamping. PostDeviceEvent, by
        ' contrast, writes EventNo, Event and Entity into the packet it was given.
        If Vars Is Nothing Then Vars = New dbPacket Else Vars = Vars.Clone("")
        ' IIf wraps the counter: 100000 becomes 1, and 41 becomes 42.
        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "EQUIPMENT"
        DebugOutput("Event", sEvent & ": " & Vars.OuterXML)
        ' Every equipment event is raised on a pool thread through RaisePoolEvent. The call
        ' returns before listeners run, and events posted close together can reach them out of
        ' EventNo order.
        Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
    End Sub

    Public Sub PostDeviceEvent(ByVal sEvent As String, ByVal sDevice As String, Optional ByVal Vars As dbPacket = Nothing)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ PostDeviceEvent") : Resume Next
L1:
        If Vars Is Nothing Then Vars = New dbPacket
        ' With no device there is nothing to address the event to, so it is dropped before EventNo
        ' is advanced.
        If Len(sDevice) = 0 Then Exit Sub
        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "DEVICE"
        Vars.Value("Device") = sDevice
        DebugOutput(sDevice, sEvent & ": " & Vars.OuterXML)
        Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
    End Sub

    ''' <summary>
    ''' Central handler for call activity on a device. It maps the state to an event kind, then
    ''' finds, takes over or creates the matching slot in Connections, merges the packet into it and
    ''' posts a CONNECTION event. ConnId '*' with CLEARED clears every connection of the device. The
    ''' method calls itself to clear connections and to hold other calls, which works because
    ''' SyncLock is re-entrant on the same thread.
    ''' </summary>
    Public Sub PostConnectionEvent(ByVal sDevice As String, ByVal ConnId As String, ByVal sState As String, Optional ByVal Vars As dbPacket = Nothing)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ PostConnectionEvent") : Resume Next
L1:
        Dim I As Integer, J As Integer
        Dim sTempState As String, PrevConn As String

        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Exit Sub
        ' A missing or invalid packet is replaced with a new one; a valid one is cloned before any
        ' value is set on it.
        If Vars Is Nothing OrElse Not Vars.Valid Then
            Vars = New dbPacket
        Else
            Vars = Vars.Clone("")
        End If

        ' Examples: 'CLEARED' gives Event=Remove; '_Busy' gives Event=Private with
        ' Private\State=Busy; 'UPDATE' gives Event=Update with no State; any other text, such as
        ' 'RINGING', gives Event=Update with State=RINGING.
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

        ' From here to End SyncLock the table is read and changed as one step; the Exit Sub
        ' statements inside also release the lock.
        SyncLock EventSynch
        ' PreviousConnection is either the id of an earlier connection, or '#' followed by a
        ' state, meaning this device's connection that is currently in that state.
        PrevConn = Vars.Value("PreviousConnection")
        If Len(ConnId) > 0 Then


            J = 0
            For I = 1 To UBound(Connections)
                ' Ok so we have a valid connection, now find it update it.
                If Connections(I).Id = ConnId Then Exit For
                ' There is no exact match yet, so PreviousConnection may let this slot be renamed.
                ' A slot qualifies when its id equals PrevConn, or when PrevConn is '#STATE' and
                ' the slot is on the same device and in STATE. For example, PrevConn '#DIALTONE'
                ' and a slot of device 101 in DIALTONE takes the new ConnId. Slots that do not
                ' qualify jump to SkipThis2.
                If Len(PrevConn) > 0 Then
                    ' Next priority is to see if we arrived here from a previous
                    ' connection or from a virtual state of this device
                    If Connections(I).Id = PrevConn Then
                    ElseIf Left(PrevConn, 1) <> "#" Then
                        GoTo SkipThis
                    ElseIf Connections(I).Value("Device") = sDevice AndAlso Connections(I).Value("State") = Mid(PrevConn, 2) Then
                    Else
SkipThis:
                        GoTo SkipThis2
                    End If
                    ' So we arrived here from the previous connection or a virtual state
                    ' so take over this connection
                    Connections(I).Value("Id") = ConnId
                    Exit For
                End If

' Clear-all: CLEARED with ConnId '*' posts a CLEARED event for each slot that has an id on the
' device, or on every device when sDevice is also '*'. J = -1 records that this happened, so
' nothing else is done for the '*' id.
SkipThis2:
                ' Hunt Group Logout will release all calls at that
                ' device. But some of the connections will not have
                ' connection local ids
                If UCase(sState) = "CLEARED" Then
                    If ConnId = "*" And Len(Connections(I).Id) > 0 Then
                        ' this releases all the calls of the device
                        If sDevice = "*" Or Connections(I).Value("Device") = sDevice Then
                            PostConnectionEvent(Connections(I).Value("Device"), Connections(I).Id, "CLEARED")
                            J = -1
                        End If
                    End If
                End If
                ' J remembers the first empty slot, a connection cleared earlier, so a new
                ' connection can reuse it instead of growing the array.
                If J = 0 AndAlso Len(Connections(I).Id) = 0 Then J = I
            Next I

            If J = -1 Then Exit Sub

            If I > UBound(Connections) Then
                ' _NoCreate lets a caller update existing connections without creating new ones.
                If IsTrue(Vars.Value("_NoCreate")) Then Exit Sub

                ' An UPDATE for an unknown id creates a connection only when it names a previous
                ' connection, and the new slot then starts in CREATED.
                If UCase(sState) = "UPDATE" Then
                    ' Starting to create a connection - confirm that capable
                    If Len(PrevConn) = 0 Then Exit Sub
                    ' Anonymous connection created
                    sState = "CREATED"
                End If

                If J > 0 Then
                    ' Reuse the existing empty (cleared) connection
                    I = J
                Else
                    ' Need to create a new connection
                    ReDim Preserve Connections(I)
                    Connections(I) = New Connection
                End If

                ' A new or reused slot gets its id, device, DynamicId and start time here; the
                ' other packet values are merged later.
                Connections(I).Value("DynamicId") = Vars.Value("DynamicId")
                Connections(I).Value("Id") = ConnId
                Connections(I).Value("Start") = Now
                Connections(I).Value("Device") = sDevice
                Connections(I).Created = Now
            End If
        End If

        ' A HIDDEN connection ignores every event except an exact 'CLEARED', which empties the
        ' slot.
        If sState <> "CLEARED" Then
            If Connections(I).Value("State") = "HIDDEN" Then Exit Sub
        End If

        ' DIALEDDIGIT posts no event here. The digit is appended to DialedDigits unless the call
        ' is already connected (Force overrides this), and one SendDialedDigit worker is queued
        ' per digit; that worker posts the collected number after a pause.
        If UCase(sState) = "DIALEDDIGIT" Then
            If IsTrue(Vars.Value("Force")) Or UCase(Connections(I).Value("State")) <> "CONNECTED" Then
                Connections(I).Value("DialedDigits") = Connections(I).Value("DialedDigits") & Vars.Value("Digit")
                Connections(I).Value("_DigitXfer") = "1"
            End If

            ' Now we need to post the dialed digits to the device
            ' but we will do this in the background (with a short
            ' delay) to deal with rapid fire digit entry
            Call Threading.ThreadPool.QueueUserWorkItem(AddressOf SendDialedDigit, Connections(I))
            Exit Sub
        End If

        ' ACTIVE is reported as an update of this connection. Every other CONNECTED connection of
        ' the same device is moved to HELDXFER by a nested call, and if this connection was held,
        ' the packet's State is set back to CONNECTED.
        If UCase(sState) = "ACTIVE" Then
            ' we already know that the connection is connected
            sState = "UPDATE"
            Vars.Value("State") = sState

            For Each objConnection As Connection In Connections
                If objConnection Is Nothing Then
                ElseIf objConnection.Value("Device") = sDevice And
                    objConnection.Value("State") = "CONNECTED" And
                    objConnection.Id <> ConnId Then
                    ' Put the connection on hold
                    PostConnectionEvent(sDevice, objConnection.Id, "HELDXFER")
                ElseIf objConnection.Value("Device") = sDevice And
                    (objConnection.Value("State") = "HELD" Or objConnection.Value("State") = "HELDXFER") And
                    objConnection.Id = ConnId Then
                    ' Remove the "Held@Pending Transfer" state
                    Vars.Value("State") = "CONNECTED"
                End If
            Next objConnection

        ElseIf UCase(sState) = "CONNECTED" Then
            ' Digits collected while dialling become the called number once the call connects, and
            ' are then cleared so they are not reported twice.
            sTempState = Connections(I).Value("DialedDigits")
            If Len(sTempState) > 0 Then
                Vars.Value("CalledTel") = sTempState
                Connections(I).Value("DialedDigits") = ""
            End If


        End If

        Vars.Value("Id") = ""
        Vars.Value("Device") = sDevice
        Vars.Value("DynamicId") = Connections(I).Value("DynamicId")

        Connections(I).Merge(Vars)

        ' A real state is stored on the slot. For UPDATE or empty text, the packet instead reports
        ' the state the slot holds after the merge.
        If Len(sState) > 0 And UCase(sState) <> "UPDATE" Then
            Connections(I).Value("State") = sState
        Else
            Vars.Value("State") = Connections(I).Value("State")
        End If
        ' Clearing replaces the slot with an empty Connection; its empty id is what lets the J
        ' search reuse it.
        If UCase(sState) = "CLEARED" Then
            Connections(I) = New Connection 'Clear the connection
        ElseIf UCase(sState) = "HIDDEN" Then
            Vars.Value("Event") = "Remove"

        End If
        End SyncLock

        ' Numbering happens after the lock is released, just before the event leaves.
        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Entity") = "CONNECTION"
        Vars.Value("Connection") = ConnId

        ' Above level 4 each connection gets its own trace file, with characters not allowed in
        ' file names turned into '_'; for example ConnId '12:3/4' gives Conn12_3_4.txt.
        If m_Debug > 4 And ConnId <> "*" Then
            Dim sFilename As String = m_DebugDir & "Conn" & Replace(Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_"), "*", "_"), "<", "_"), ">", "_") & ".txt"
            My.Computer.FileSystem.WriteAllText(sFilename, Now.ToLongTimeString & "." & Now.Millisecond & ": " & Vars.OuterXML & vbCrLf, True)
        End If

        ' DontSend keeps the table change but suppresses the event.
        If IsTrue(Vars.Value("DontSend")) Then Exit Sub

        ' A positive Delay, in milliseconds, sends the event from a pool thread after that pause;
        ' CLEARED events from LineEvent use this with m_ClearDelay. The slot has already been
        ' emptied by the time the delayed event arrives.
        If Val(Vars.Value("Delay")) > 0 Then
            Threading.ThreadPool.QueueUserWorkItem(AddressOf RaiseDelayEvent, Vars)
        ElseIf m_EventPool Then
            Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Else
            RaisePoolEvent(Vars)
        End If
    End Sub

    ''' <summary>
    ''' Finds a connection of sDevice by exact id. With ConnId '#STATE', it returns the first
    ''' connection of the device in that state, unless the device name itself starts with '#'. Slots
    ''' with an empty id are skipped, and the result is Nothing when nothing matches or either input
    ''' is empty.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal ConnId As String) As Connection
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetConnection") : Resume Next
L1:
        If Len(sDevice) = 0 OrElse Len(ConnId) = 0 Then Exit Function
        SyncLock EventSynch
        For I = 1 To UBound(Connections)
            If Not Connections(I) Is Nothing Then
                If Len(Connections(I).Id) <> 0 Then
                    If Connections(I).Value("Device") <> sDevice Then
                    ElseIf Left(ConnId, 1) = "#" AndAlso Left(sDevice, 1) <> "#" Then
                        If Connections(I).Value("State") = Mid(ConnId, 2) Then Return Connections(I)
                    Else
                        If Connections(I).Id = ConnId Then Return Connections(I)
                    End If
                End If
            End If
        Next
        End SyncLock
    End Function

    ''' <summary>
    ''' Matches by call handle, reading the stored id as a number, so id '1234' matches handle 1234.
    ''' A zero handle or an empty device returns Nothing.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal hDevice As UInt32) As Connection
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetConnection") : Resume Next
L1:
        If Len(sDevice) = 0 OrElse hDevice = 0 Then Exit Function
        SyncLock EventSynch
        For I = 1 To UBound(Connections)
            If Not Connections(I) Is Nothing Then
                If Len(Connections(I).Id) <> 0 Then
                    If Connections(I).Value("Device") <> sDevice Then Continue For
                    If Val(Connections(I).Id & "") = hDevice Then Return Connections(I)
                End If
            End If
        Next
        End SyncLock
    End Function


    'Raise event from Thread pool
    Public Sub RaisePoolEvent(ByVal state As Object)
        ' This is called in the thread pool (asynchronous) to raise the event and
        ' multiple threads can run this at once.
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  RaisePoolEvent") : Resume Next
L1:
        Dim U As dbPacket = CType(state, dbPacket)
        ' Listeners run on whichever thread called this method: a pool thread when the event was
        ' queued, or the caller of PostConnectionEvent when events are raised inline.
        RaiseEvent EquipmentEvent(U)
    End Sub

    Public Sub RaiseDelayEvent(ByVal state As Object)
        ' This is called in the thread pool (asynchronous) to raise the event and
        ' multiple threads can run this at once.
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  RaiseDelayEvent") : Resume Next
L1:
        Dim U As dbPacket = CType(state, dbPacket)
        ' Delay holds milliseconds; for example, 1000 from m_ClearDelay holds a CLEARED event back
        ' about one second.
        Threading.Thread.Sleep(U.Value("Delay"))
        RaiseEvent EquipmentEvent(U)
    End Sub

    Public Sub RaiseDelayCommand(ByVal state As Object)
        ' This is called in the thread pool (asynchronous) to carry out the command and
        ' multiple threads can run this at once.
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  RaiseDelayCommand") : Resume Next
L1:
        Dim U As dbPacket = CType(state, dbPacket)
        Threading.Thread.Sleep(U.Value("Delay"))
        ' The dbResult of the delayed command is not passed anywhere.
        ConnectionCommand(U)
    End Sub


    'Send dialed digits
    ' Use a delay to minimize false number sends
    Public Sub SendDialedDigit(ByVal state As Object)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  SendDialedDigit") : Resume Next
L1:
        ' Runs on a pool thread, one per dialled digit.
        Dim Conn As Connection = CType(state, Connection)
        ' Digits as they stood when this worker was queued; compared after the pause to see
        ' whether more have arrived.
        Dim DialedDigits As String = Conn.Value("DialedDigits")
        If Len(DialedDigits) = 0 Then Exit Sub

        Dim RelDelay As New Threading.ManualResetEvent(False)

        ' The event is never set, so this is a plain three-second pause.
        RelDelay.WaitOne(3000, False)

        ' Once the call reports Values\State CONNECTED, the digits are left to the CONNECTED
        ' handling in PostConnectionEvent.
        If UCase(Conn.Value("Values\State")) = "CONNECTED" Then Exit Sub
        ' If more digits have arrived, a later worker does the sending. For example, this worker
        ' saw '12' and the slot now holds '123', so it exits and the worker queued for '3' posts
        ' CalledTel=123.
        If Len(DialedDigits) <> Len(Conn.Value("DialedDigits")) Then Exit Sub
        ' Re-posted with the connection's current state, so the event is an update carrying
        ' CalledTel.
        PostConnectionEvent(Conn.Value("Device"), Conn.Id, Conn.Value("State"), New dbValues("CalledTel=" & DialedDigits))
    End Sub

    ''' <summary>
    ''' Keeps 0-9, * and #. With AllowSpace it also keeps '.', '(', ')' and '+' when the next
    ''' non-blank character is a digit, and turns each run of spaces into one space, never a leading
    ''' one. For example, '(01)  455' with AllowSpace gives '(01) 455'.
    ''' </summary>
    Protected Function DigitsOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        'Returns only the digits in a string
        'EG  (01) 455-5550-ext(234) = 014555550234
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  basGlobal.DigitsOnly") : Resume Next
L1:
        DigitsOnly = ""
        Do Until Len(Txt) = 0
            If InStr("0123456789*#", Left(Txt, 1)) Then DigitsOnly = DigitsOnly & Left(Txt, 1)
            ' The 'x' appended to the look-ahead keeps it non-empty at the end of the text,
            ' because InStr with an empty search string reports a match.
            If AllowSpace And InStr(".()+", Left(Txt, 1)) And InStr("0123456789", Left(Trim(Mid(Txt, 2, 10)) & "x", 1)) > 0 Then
                DigitsOnly = DigitsOnly & Left(Txt, 1)
            End If
            ' Right(' ' & result, 1) is ' ' when the result is empty or already ends in a space,
            ' so no leading or doubled spaces are added.
            If AllowSpace And Left(Txt, 1) = " " And Right(" " & DigitsOnly, 1) <> " " Then DigitsOnly = DigitsOnly & " "
            Txt = Mid(Txt, 2)
        Loop
    End Function

    ''' <summary>
    ''' Letters are matched case-insensitively and kept in their original case, and with AllowSpace
    ''' spaces collapse as in DigitsOnly. For example, 'ab1 2cd' gives 'abcd', or 'ab cd' with
    ''' AllowSpace.
    ''' </summary>
    Protected Function AlphaOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        'Returns only the letters in a string
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  basGlobal.AlphaOnly") : Resume Next
L1:
        AlphaOnly = ""
        Do While Len(Txt) > 0
            If InStr("abcdefghijklmnopqrstuvwxyz", Left(Txt, 1), CompareMethod.Text) Then AlphaOnly = AlphaOnly & Left(Txt, 1)
            If AllowSpace And Left(Txt, 1) = " " And Right(" " & AlphaOnly, 1) <> " " Then AlphaOnly = AlphaOnly & " "
            Txt = Mid(Txt, 2)
        Loop
    End Function

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> ' The host's calls and the event thread's "#Next" share the queue
    Public Function MonitorWaitCheck(ByRef sDevice As String, ByRef sClassType As String) As Boolean
        ' Used for device monitoring and snapshotting in the agent
        ' Queue the monitor request from the agent
        ' In pool thread wait in case monitor is called simultaneously for several agents
        ' Require QueueUserWorkItem call to create monitor of next in queue
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Equipment.MonitorWaitCheck") : Resume Next
L1:
        ' A caller passes its own request: False means go ahead now, and True means the request
        ' was queued behind the one in progress. When that one is done, '#Next' pops the oldest
        ' entry into sDevice and sClassType and returns False, or clears MonitorWait and returns
        ' True when the list is empty. For example, MonitorTodo '101,EXT;102,EXT;' yields '101'
        ' and 'EXT' and leaves '102,EXT;'.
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
        ' Reached by a first request or by a successful '#Next'; the flag stays set until '#Next'
        ' finds the list empty.
        MonitorWait = True
    End Function

    Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean
        ' Used for device monitoring and snapshotting in the agent
        ' Queue the snapshot request from the agent
        ' In pool thread wait in case snapshot is called simultaneously for several agents
        ' Require QueueUserWorkItem call to create snapshot of next in queue
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Equipment.SnapshotWaitCheck") : Resume Next
L1:
        ' Same protocol as MonitorWaitCheck, with entries of just 'device;' and no class type.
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
    End Function

    Public Sub DebugOutput(ByVal sDevice As String, ByVal sText As String)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Equipment.DebugOutput") : Resume Next
L1:
        ' Files are written only at debug level 3 or higher.
        If m_Debug < 3 Then Exit Sub

        ' From here, file errors are skipped silently instead of going to DealError.
        On Error Resume Next
        ' One file per device: '/' becomes '_', '*' becomes '-', ':' becomes '.', and then '@'
        ' anywhere in the whole path becomes '_'. For example, device '*' writes Dev-.txt and
        ' '1/2:3' writes Dev1_2.3.txt.
        Dim FileName As String = m_DebugDir & "Dev" & Replace(Replace(Replace(sDevice, "/", "_"), "*", "-"), ":", ".") & ".txt"
        FileName = Replace(FileName, "@", "_")
        ' A file past 10,000,000 bytes is deleted and started again rather than rotated.
        If File.Exists(FileName) AndAlso FileLen(FileName) > 10000000 Then Kill(FileName)
        My.Computer.FileSystem.WriteAllText(FileName, Now.ToString & "  " & sText & vbCrLf, True)
    End Sub

    Public Property DebugMode() As Integer Implements Interfaces.IEquipment.DebugMode
        Get
            'Debug mode represents WHICH MESSAGES ARE OUTPUT
            '0     None
            '1     Normal
            '2     Important
            '4     Diagnostic
            Return m_Debug
        End Get
        Set(ByVal value As Integer)
            ' Setting any level also points m_DebugDir at the Log folder beside the application
            ' and creates that folder if needed; errors while creating it are ignored.
            m_Debug = value
            m_DebugDir = My.Application.Info.DirectoryPath & "\Log\"
            On Error Resume Next
            If Not My.Computer.FileSystem.DirectoryExists(m_DebugDir) Then MkDir(m_DebugDir)
        End Set
    End Property

    'Configure protocol
    Public Function Configure(ByVal Config As dbPacket) As dbResult Implements Interfaces.IEquipment.Configure
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Configure") : Resume Next
L1:
        ' A LineIndex, which reads as -1 when absent, opens the TAPI configuration dialog for that
        ' line; otherwise the driver's own form is shown.
        If Not Config Is Nothing AndAlso Config.Value("LineIndex", -1) <> -1 Then
            Dim Cfg As Integer, resp As String
            Dim LineIdx As Integer = CInt(Val(Config.Value("LineIndex")))
            Dim PosIdx As Short = CShort(Val(Config.Value("Owner")))

            ' Device class text passed to lineConfigDialog.
            resp = "tapi/line"
            Cfg = lineConfigDialog(LineIdx, PosIdx, resp)
            ' A negative TAPI result only shows a message; the function still returns SUCCESS with
            ' EquipmentGlobal.ConfigTemp.
            If Cfg < 0 Then MsgBox("Could not configure." & vbCrLf & "Error: " & Hex(Cfg), MsgBoxStyle.Information)
            Return New dbResult("SUCCESS", EquipmentGlobal.ConfigTemp)
        Else
            Dim Form As New frmConfig
            ' The form receives the incoming packet through EquipmentGlobal.ConfigTemp, and
            ' whatever that field holds after the modal dialog closes is returned.
            EquipmentGlobal.ConfigTemp = Config
            Form.ShowDialog()
            Form.Dispose()
            Return New dbResult("SUCCESS", EquipmentGlobal.ConfigTemp)
        End If
    End Function

    'Connect to the equipment
    Public Function Connect() As dbResult Implements Interfaces.IEquipment.Connect
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Connect") : Resume Next
L1:

        ' These settings are later used by CleanCaller and Monitor_Worker.
        m_Trunk = m_Config.Value("TrunkAccess")
        m_FirstParty = IsTrue(m_Config.Value("FirstParty"))
        ' The actual connection runs on a pool thread, so PENDING is returned at once; the host
        ' learns the outcome from the Update and READY equipment events.
        Threading.ThreadPool.QueueUserWorkItem(AddressOf Connect_Worker, Nothing)
        Return New dbResult("PENDING")
    End Function

    'Connect to the equipment and build the directory
    Public Sub Connect_Worker(state As Object)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Connect_Worker") : Resume Next
L1:
        Dim tDev As tDevice, LineCaps As New LINEADDRESSCAPS, DevCaps As New LINEDEVCAPS
        Dim lpLineInit As LINEINITIALIZEEXPARAMS = New LINEINITIALIZEEXPARAMS
        Dim I As Integer, sExt As String, sName As String, sPbxType As String, sType As String
        Dim sPbx As String, sLine As String
        Dim Dat As New dbPacket("Packet")
        Dim vardevices As dbPacket, vartrunks As dbPacket
        Dim iDevice As Integer

        ' A fresh directory and an unsignalled m_DirReady make GetDirectory wait for this run
        ' instead of returning the previous result.
        m_Directory = New dbPacket("Directory")
        m_DirReady.Reset()
        vardevices = m_Directory.SubPacket("Extensions", True)
        vartrunks = m_Directory.SubPacket("Trunks", True)

        ' Initialize TAPI and get the number of line devices
        lpLineInit.dwTotalSize = Len(lpLineInit)
        ' TAPI is initialized once per handle. Disconnect resets ghLineApp to 0 so a later Connect
        ' initializes again, while a repeated Connect without Disconnect re-enumerates on the
        ' existing handle.
        If ghLineApp = 0 Then
            If m_EventMethod = 0 Then
                ' Events are collected by MainLoop
                lpLineInit.dwOptions = 2
                I = lineInitializeEx(ghLineApp, 0, 0, "UC", gTapiDeviceCount, &H20000, lpLineInit)
            Else
                ' Events arrive through the callback
                lpLineInit.dwOptions = 1
                I = lineInitializeEx2(ghLineApp, 0, AddressOf LineEvent, "UC", gTapiDeviceCount, &H20000, lpLineInit)
            End If
            ' On failure the worker stops before m_DirReady is set, so GetDirectory returns the
            ' empty directory only after its 10-second wait.
            If I <> 0 Then
                PostEquipmentError("Failed: " & Hex(I))
                Dat.Value("Values\State") = "DISCONNECTED"
                PostEquipmentEvent("Update", Dat)
                Exit Sub
            End If
            ' Handle that TAPI signals when messages are queued; MainLoop waits on it.
            gEvent = lpLineInit.hEvent
        End If


        ' The configured PBX type is only a starting value: while gTapiType is empty, the first
        ' device with a non-zero numeric address replaces it below.
        gPbxType = UCase(m_Config.Value("PbxType", ""))

        gTapiType2 = m_Config.Value("TapiPbxType", "")
        If Len(gTapiType2) > 0 Then PostEquipmentInformation("Selected: " & gTapiType2)
        gAllDevices = IsTrue(m_Config.Value("AllDevices"))
        m_StdCode = m_Config.Value("LocationArea\Country\StdAccess")
        SyncLock Devices
            Devices.Clear()
        End SyncLock

        ' Check each TAPI device
        sPbxType = ""

        ' TAPI device ids run from 0 to count-1, and each becomes at most one directory entry.
        For iDevice = 0 To gTapiDeviceCount - 1
            ' The size field is set before each query so TAPI knows how much of the structure it
            ' may fill.
            LineCaps.dwTotalSize = &H1050
            I = lineGetAddressCaps(ghLineApp, iDevice, 0, &H10003, 0, LineCaps)

            ' With AllDevices, device 3 is listed as extension '103' whatever address it reports.
            If gAllDevices Then
                sExt = CStr(100 + iDevice)
            ElseIf I = 0 And LineCaps.dwAddressSize > 0 Then
                ' We have a valid address (extension number etc).
                ' Use the dwAddressOffset and the dwAddressSize from the
                ' structure to get the string from the result buffer
                sExt = Mid(LineCaps.mem, LineCaps.dwAddressOffset - &H1050 + 4001, LineCaps.dwAddressSize - 1)
                sExt = DigitsOnly(ZTrim(sExt))
            Else
                ' no extension at present
                GoTo NextLine
            End If

            ' We have an extension number.  Get the TAPI device characteristics.
            DevCaps.dwTotalSize = &H664
            I = lineGetDevCaps(ghLineApp, iDevice, &H10003, 0, DevCaps)

            ' Check if we have a good extension.
            If Len(sExt) > 0 Then
                ' The provider information tells us the PBX type
                sPbx = Mid(DevCaps.mem, DevCaps.dwProviderInfoOffset - &HEC + 1, DevCaps.dwProviderInfoSize - 1)
                sLine = UCase(Mid(DevCaps.mem, DevCaps.dwLineNameOffset - &HEC + 1, DevCaps.dwLineNameSize - 1))
                sType = "EXT"
                sName = ""

                ' Select Case True takes the first case whose test is True, so case order decides
                ' the result when a provider string contains several of the searched words. Each
                ' case sets sPbxType, and some also set gNoInterDigit.
                Select Case True
                    Case InStr(sLine, "ELMEG") <> 0
                        ' For this type the extension is the number after the first '.' in the
                        ' line name; for example, 'ABC.021' gives '21', and a name with no '.'
                        ' gives '0'.
                        sPbxType = "Elmeg" : gNoInterDigit = True : sExt = Val(Mid(sLine, InStr(sLine & ".", ".") + 1)) & ""

                    Case InStr(UCase(sPbx), "ASCOTEL") <> 0, InStr(UCase(sPbx), "ATPC2") <> 0,
                         InStr(UCase(sPbx), "OIP TAPI") <> 0, InStr(UCase(sPbx), "AASTRA") <> 0
                        sPbxType = "Aastra" : gNoInterDigit = True

                    Case InStr(UCase(sPbx), "ALCATEL") <> 0 : sPbxType = "Alcatel"
                    Case InStr(sLine, "ALCHEMY") <> 0 : sPbxType = "Avaya" : gNoInterDigit = True
                    Case InStr(UCase(sPbx), "SAMSUNG") <> 0 : sPbxType = "Samsung"
                        ' Samsung port type is in the device specific data
                        sType = Left(UCase(Mid(DevCaps.mem, DevCaps.dwDevSpecificOffset - &HEC + 1, DevCaps.dwDevSpecificSize - 1)), 1)
                        sType = IIf(sType = "T", "TRUNK", "EXT")

                    Case InStr(UCase(sPbx), "NORTEL") <> 0, InStr(UCase(sPbx), "MERIDIAN") <> 0 : sPbxType = "Nortel"
                    Case InStr(UCase(sPbx), "INDEX") <> 0 : sPbxType = "Unknown"
                    Case InStr(UCase(sPbx), "NEC") <> 0, InStr(UCase(sPbx), "NITSUKO") <> 0,
                        InStr(UCase(sPbx), "ASPIRE") <> 0, InStr(UCase(sPbx), "IPC500") <> 0,
                        InStr(UCase(sPbx), "IPK") <> 0 : sPbxType = "NEC"
                    Case InStr(UCase(sPbx), "EVLADOR") <> 0 : sPbxType = "Evlador"
                    Case InStr(UCase(sPbx), "AVAYA") <> 0 : sPbxType = "Avaya" : gNoInterDigit = True
                    Case InStr(UCase(sPbx), "VOIP SERVICE PROVIDER") <> 0 : sPbxType = "M6"
                    Case InStr(UCase(sPbx), "ERICSSON") <> 0 : sPbxType = "Ericsson"
                    Case InStr(UCase(sPbx), "MITEL") <> 0 : sPbxType = "Mitel"

                    Case InStr(UCase(sPbx), "LDK ") <> 0, InStr(UCase(sPbx), "LG ") <> 0 : sPbxType = "LG"
                    Case InStr(UCase(sPbx), "GDK ") <> 0 : sPbxType = "LG"
                    Case InStr(UCase(sPbx), "CISCO") <> 0 : sPbxType = "Cisco"
                    Case InStr(UCase(sPbx), "PANASONIC") <> 0 : sPbxType = "Panasonic"
                    Case InStr(UCase(sPbx), "PHILIPS") <> 0 : sPbxType = "Philips"
                    Case InStr(UCase(sPbx), "SHORELINE") <> 0, InStr(UCase(sPbx), "SHORETEL") <> 0 : sPbxType = "ShoreTel"
                    Case InStr(UCase(sPbx), "SPLICE") <> 0 : sPbxType = "SpliceCom"
                    Case InStr(UCase(sPbx), "UNIFIED COMMUNICATIONS") <> 0 : sPbxType = "UC"
                End Select

                If m_Debug > 1 Then DiagnosticsOutput("PBX", gPbxType, sPbxType, sExt)

                ' Only use devices of the same TAPI provider
                If Len(gTapiType) > 0 Then
                    If sPbx <> gTapiType Then GoTo NextLine
                End If


                ' Lines named CO... are trunks
                If Len(sExt) >= 2 And Left(sLine & "xx", 2) = "CO" Then sType = "TRUNK"
                ' We store the TAPI info from the first valid device.
                If Val(sExt) > 0 And Len(gTapiType) = 0 Then
                    gTapiType = sPbx
                    gTapiType2 = sLine
                    gPbxType = sPbxType
                    PostEquipmentInformation("PBX: " & sPbxType)
                    PostEquipmentInformation("Type: " & sPbx)
                End If

                ' Capitalize first of each word in the name.
                sName = Proper(Trim(sLine))
                If InStr(UCase(sPbx), "ALCATEL") <> 0 Then
                    ' Alcatel line names carry a prefix before the user name
                    ' so we ignore everything before the dash
                    If InStr(sLine, "-") <> 0 Then
                        sName = Mid(sLine, InStr(sLine & "-", "-") + 1)
                        sName = Proper(Trim(Mid(sName, InStr(sName & "-", "-") + 1)))
                    ElseIf InStr(1, sLine, "ALCATEL", CompareMethod.Text) > 0 Then
                        sName = Trim(Replace(sLine, "ALCATEL ", "", 1, -1, CompareMethod.Text))
                        sName = Proper(Trim(Mid(sName, InStr(sName & " ", " ") + 1)))
                    Else : sName = Trim(sLine)
                    End If
                ElseIf InStr(UCase(sPbx), "OIP TAPI") <> 0 Then
                    ' A line whose name comes out as 'Acd Queue' is listed under the address
                    ' 'ACD'.
                    If sName = "Acd Queue" Then sExt = "ACD"
                ElseIf gPbxType = "Nortel" Then
                    sName = ""
                ElseIf gPbxType <> "Cisco" Then
                    If gPbxType = "NEC" Then
                        ' NEC trunk lines are named "TRUNK nnn"
                        If UCase(Left(sLine, 6)) = "TRUNK " Then
                            If Len(sExt) > 2 Then sExt = Val(Mid(sExt, 2)) & ""
                            sName = "Trunk " & sExt
                            sType = "TRUNK"
                        End If
                    End If
                End If

                Dim vari As dbPacket

                tDev = New tDevice
                tDev.Index = iDevice
                tDev.Type = sType
                tDev.Address = sExt
                tDev.Name = ZTrim(sName)
                SyncLock Devices
                    ' Addresses must be unique. A second device with the same address is reported
                    ' and left out of both the dictionary and the directory.
                    If Devices.ContainsKey(sExt) Then
                        PostEquipmentError("Duplicate device: " & sExt)
                        GoTo NextLine
                    Else
                        Devices.Add(sExt, tDev)
                    End If
                End SyncLock

                vari = New dbPacket("Device")
                vari.Value("ShortName") = tDev.Address
                vari.Value("Name") = Proper(tDev.Name)
                vari.Value("LineIndex") = tDev.Index



                ' Trunks and extensions go into separate sub-packets of the directory.
                If tDev.Type = "TRUNK" Then
                    vartrunks.Append(vari)
                Else
                    vardevices.Append(vari)
                End If
            End If
NextLine:
        Next iDevice
        ' The directory is complete, and GetDirectory callers waiting on m_DirReady are released.
        m_DirReady.Set()

        ' Two PBX types get a one-second default delay for CLEARED events; a ClearDelay setting
        ' overrides the default for any type.
        If gPbxType = "Alcatel" Then m_ClearDelay = 1000
        If gPbxType = "Cisco" Then m_ClearDelay = 1000
        m_ClearDelay = m_Config.Value("ClearDelay", m_ClearDelay)
        ' Listeners see the equipment become CONNECTED and then READY, both raised from pool
        ' threads.
        Dat.Value("Values\State") = "CONNECTED"
        PostEquipmentEvent("Update", Dat)
        PostEquipmentEvent("READY")

        ' In event-handle mode this pool thread stays inside MainLoop until the wait fails.
        If m_EventMethod = 0 Then MainLoop()
    End Sub

    'Picks up line events when TAPI signals the event handle
    Public Sub MainLoop()

        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MainLoop") : Resume Next
L1:
        Dim Message As New LINEMESSAGE
        Dim Dat As New dbPacket("Packet")

        ' Wait for line events and pass each message on to LineEvent

        Do
            ' Wait for a new message on gEvent.
            If WaitForSingleObject(gEvent, -1) = -1 Then
                Exit Do
            End If

            ' One signal can cover several queued messages, so messages are read with a zero
            ' timeout until lineGetMessage reports none left.
            Do While lineGetMessage(ghLineApp, Message, 0) = 0
                ' LineEvent runs on this single thread, so in this mode line messages are handled
                ' one at a time and in arrival order.
                LineEvent(Message.hDevice, Message.dwMessageID, Message.dwCallbackInstance, Message.dwParam1, Message.dwParam2, Message.dwParam3)
            Loop
        Loop

        Dat.Value("Values\State") = "DISCONNECTED"
        PostEquipmentEvent("Update", Dat)
    End Sub


    'Disconnect from the equipment
    Public Function Disconnect() As dbResult Implements Interfaces.IEquipment.Disconnect
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Disconnect") : Resume Next
L1:
        ' Not initialized, so there is nothing to shut down.
        If ghLineApp = 0 Then Return New dbResult("SUCCESS")
        Dim I As Integer
        ' Release the resources in use by the line application.
        I = lineShutdown(ghLineApp)
        ghLineApp = 0

        Return New dbResult("SUCCESS")
    End Function

    'Carry out a feature or user control command
    Public Function FeatureCommand(ByVal Packet As dbPacket) As dbResult Implements Interfaces.IEquipment.FeatureCommand
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ FeatureCommand") : Resume Next
L1:
        Dim tDev As tDevice, ForwardList As New LINEFORWARDLIST
        Dim e As Integer, sExt As String, sState As String

        ' Only DND and FORWARD build a forward list. A State that is empty or 'OFF' sends a list
        ' with no entries, which cancels forwarding; any other State turns the feature on.
        Select Case UCase(Packet.Value("Feature"))
            Case "DND"
                sExt = Packet.Value("Device")
                sState = Packet.Value("State")
                If Len(sState) = 0 Or UCase(sState) = "OFF" Then
                    ForwardList.dwNumEntries = 0
                Else
                    ForwardList.dwNumEntries = 1
                    ForwardList.dwForwardMode = 1
                End If
            Case "FORWARD"
                sExt = Packet.Value("Device")
                sState = Packet.Value("State")
                If Len(sState) = 0 Or UCase(sState) = "OFF" Then
                    ForwardList.dwNumEntries = 0
                Else
                    ReDim ForwardList.mem(400)
                    ForwardList.dwNumEntries = 1
                    ForwardList.dwForwardMode = 1
                    ' The destination text is placed in the list's mem buffer, and its offset and
                    ' length are recorded; for example, State '2001' gives a destination size of
                    ' 4.
                    ForwardList.dwDestAddressOffset = &H28 + AddNextData(False, ForwardList.mem, 0, sState)

                    ForwardList.dwDestAddressSize = Len(sState) * 1
                End If
            Case "USERSTATE"
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
            Case Else
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        End Select

        ' The device must be known and have a line opened by Monitor.
        tDev = GetDevice(Packet.Value("Device"))
        If tDev Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")
        If tDev.hLine = 0 Then Return New dbResult("FAILURE", "NOSESSION")

        ForwardList.dwTotalSize = &H1B0
        ' The second argument 1 applies the forward list to all addresses of the line.
        e = lineForward(tDev.hLine, 1, 0, ForwardList, 0, 0, 0)
        ' TAPI asynchronous calls return a positive request id when accepted and a negative error
        ' code on failure, so zero and above count as success.
        If e >= 0 Then
            Return New dbResult("SUCCESS")
        Else
            Return New dbResult("FAILURE", "UNDERLYING", "Error: " & Hex(e))
        End If
    End Function


    'Return required property
    Public Function GetProperty(ByVal sProperty As String) As Object Implements Interfaces.IEquipment.GetProperty
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetProperty") : Resume Next
L1:
        Select Case UCase(sProperty)
            ' EXCLUSIVESTART is always True and CAPABILITIES is a fixed list; unknown names return
            ' Nothing.
            Case "EXCLUSIVESTART"
                Return True
            Case "CONFIGURATION"
                Return m_Config
            Case "CAPABILITIES"
                Return New dbPacket("Capabilities", "Agent=No,BlindTransfer=Yes,ClearHold=Yes,Conference=Yes,Deflect=Yes,Pickup=Yes,VoiceMail=No,Volume=No")
        End Select
        Return Nothing
    End Function


    Public Sub SetProperty(ByVal sProperty As String, ByVal oValue As Object) Implements Interfaces.IEquipment.SetProperty
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ SetProperty") : Resume Next
L1:
        ' Properties set by the host are ignored.
        Exit Sub
    End Sub

    Public Function Initialize(ByVal Config As dbPacket) As dbResult Implements Interfaces.IEquipment.Initialize
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Initialize") : Resume Next
L1:
        ' The packet is stored as given; Connect and Connect_Worker read their settings from it
        ' later.
        m_Config = Config
        Return New dbResult("SUCCESS")
    End Function

    Public Function GetDirectory() As dbResult Implements Interfaces.IEquipment.GetDirectory
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetDirectory") : Resume Next
L1:
        ' Waits up to 10 seconds for Connect_Worker. After a timeout the directory is returned as
        ' it stands, possibly empty or partly filled.
        Dim resp As Boolean = m_DirReady.WaitOne(10000) 'Allow 10 seconds for connect to complete

        Return New dbResult("SUCCESS", m_Directory)
    End Function

    'Monitor a line
    Public Function Monitor(ByVal sDevice As String, ByVal sClassType As String, ByVal sUserId As String) As dbResult Implements Interfaces.IEquipment.Monitor
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Monitor") : Resume Next
L1:
        ' The address is removed and appended again so it appears once; for example, ',101,102,'
        ' with Monitor('101') becomes ',102,101,'. LINE_CREATE uses this list to decide which
        ' lines to reopen.
        m_Monitors = Replace(m_Monitors, "," & sDevice & ",", ",") & sDevice & ","
        PostEquipmentInformation("Monitor start: " & sDevice)
        ' The line is opened on a pool thread and PENDING is returned now; the outcome reaches the
        ' host as a device Update, or as an error.
        Threading.ThreadPool.QueueUserWorkItem(AddressOf Monitor_Worker, sDevice)
        Return New dbResult("PENDING")
    End Function

    'Monitor a line
    Public Sub Monitor_Worker(ByVal state As Object)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Monitor_Worker") : Resume Next
L1:
        Dim tDev As tDevice

        ' The state argument is the address text queued by Monitor or by LINE_CREATE.
        Dim Ext As String = state
        Dim e As Integer

        tDev = GetDevice(Ext)
        ' An unknown address falls through to the failure report with e still 0.
        If tDev Is Nothing Then
        Else
            ' Open the line with monitor and owner privileges, trying the media modes in turn
            e = lineOpen(ghLineApp, tDev.Index, tDev.hLine, &H20000, IIf(gPbxType = "Mitel", &H10002, 0), tDev.Index, 6, 4, 0)
            If e = &H8000002F Then
                e = lineOpen(ghLineApp, tDev.Index, tDev.hLine, &H20000, IIf(gPbxType = "Mitel", &H10002, 0), tDev.Index, 6, 8, 0)
                If e = &H8000002F Then
                    e = lineOpen(ghLineApp, tDev.Index, tDev.hLine, &H20000, IIf(gPbxType = "Mitel", &H10002, 0), tDev.Index, 6, 16, 0)
                End If
            ElseIf e = &H8000000C Then
                e = lineOpen(ghLineApp, tDev.Index, tDev.hLine, &H10003, 0, tDev.Index, 6, 4, 0)
            End If
            ' Any error left after the retries reports the line OFFLINE, with the hex code in the
            ' error.
            If e <> 0 Then GoTo TestMitel

            ' Enables line and address status messages for this line, so LineEvent receives its
            ' state changes.
            e = lineSetStatusMessages(tDev.hLine, &H1FFFFFF, &H1FF)
            ' After a successful open, one PBX type is reported ONHOOK, first-party mode reads the
            ' current state through Snapshot, and every other case is reported ONLINE.
            If gPbxType = "NEC" Then
                PostDeviceEvent("Update", Ext, New dbValues("State=ONHOOK"))
            ElseIf m_FirstParty Then
                Snapshot(Ext)
            Else
                PostDeviceEvent("Update", Ext, New dbValues("State=ONLINE"))
            End If
            Exit Sub
        End If
TestMitel:
        PostDeviceEvent("Update", Ext, New dbValues("State=OFFLINE"))
        PostEquipmentError("Monitor failed: " & Ext & " = " & Hex(e))
    End Sub


    'Get status snapshot on a line
    Public Function Snapshot(ByVal sDevice As String) As dbResult Implements Interfaces.IEquipment.Snapshot
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Snapshot") : Resume Next
L1:

        Dim tDev As tDevice

        Dim orig As LINEADDRESSSTATUS = New LINEADDRESSSTATUS
        Dim devState As New LINEDEVSTATUS
        ReDim devState.mem(1400)
        Dim stat As Integer
        Dim fwAddress As String = ""
        Dim rtState As dbValues
        Dim callstate As Integer

        ' One PBX type does not support snapshots.
        If gPbxType = "NEC" Then Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        tDev = GetDevice(sDevice)
        If tDev Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")
        ' The line must already have been opened by Monitor_Worker.
        If tDev.hLine = 0 Then Return New dbResult("FAILURE", "NOSESSION")

        devState.dwTotalSize = 1000


        ' Check the existing state of the extension to obtain
        ' activity that it may have been doing prior to a
        ' monitor start.
        stat = lineGetLineDevStatus(tDev.hLine, devState)

        orig.Mem = Space(1002)
        orig.dwTotalSize = 1000
        stat = lineGetAddressStatus(tDev.hLine, 0, orig)

        rtState = New dbValues
        ' Forwarding: no forward entries means both OFF; mode &H10000 means DND; modes 1, 2 and 4
        ' mean forwarding to the destination read back, or DND when no destination text comes
        ' back; any other mode counts as OFF. One type leaves both values out, and another reports
        ' both OFF when the used size is &H1F0.
        If gPbxType = "Avaya" Then
            ' Avaya doesn't send extension forwarding well
        ElseIf gPbxType = "Samsung" AndAlso orig.dwUsedSize = &H1F0 Then
            ' Forward number cannot be read on this TAPI
            rtState("DndState") = "OFF"
            rtState("ForwardState") = "OFF"
        ElseIf orig.dwForwardNumEntries = 0 Then
            rtState("DndState") = "OFF"
            rtState("ForwardState") = "OFF"
            ' DND state is determined here
        ElseIf orig.dwForwardMode = &H10000 Then
            rtState("DndState") = "ON"
            rtState("ForwardState") = "OFF"
        ElseIf orig.dwForwardMode = 1 Or _
            orig.dwForwardMode = 2 Or _
            orig.dwForwardMode = 4 Then
            ' Unconditional forward mode, we also retrieve
            ' here, the forwarding Extension
            If orig.dwDestAddressSize > 0 Then fwAddress = getCallText(orig.Mem, orig.dwDestAddressOffset - &H58 + 1, orig.dwDestAddressSize)
            If Len(fwAddress) = 0 Then
                rtState("DndState") = "ON"
                rtState("ForwardState") = "OFF"
            Else
                rtState("DndState") = "OFF"
                rtState("ForwardState") = fwAddress
            End If
        Else
            rtState("DndState") = "OFF"
            rtState("ForwardState") = "OFF"
        End If

        ' Then we check for active and held calls
        callstate = orig.dwNumActiveCalls + orig.dwNumOnHoldCalls + orig.dwNumOnHoldPendCalls
        If gPbxType = "Avaya" Then
            If (devState.dwDevStatusFlags And 4) = 0 Then rtState("State") = "OFFLINE"
        ElseIf gPbxType = "Samsung" Then
        ElseIf callstate = 0 Then
            rtState("State") = "ONHOOK"
        Else
            rtState("State") = "OFFHOOK"
        End If

        ' The result goes out as a device Update event; the returned SUCCESS carries no state.
        PostDeviceEvent("Update", sDevice, rtState)
        Return New dbResult("SUCCESS")
    End Function

    'Stop monitoring a line
    Public Function Unmonitor(ByVal sDevice As String, ByVal sUserId As String) As dbResult Implements Interfaces.IEquipment.Unmonitor
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Unmonitor") : Resume Next
L1:
        ' The device is removed from the monitor list first, so a later LINE_CREATE does not
        ' reopen the line.
        m_Monitors = Replace(m_Monitors, "," & sDevice & ",", ",")
        Dim tDev As tDevice

        tDev = GetDevice(sDevice)
        If tDev Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")

        Dim I As Integer
        ' The line is closed and its handle zeroed, so commands on this device return NOSESSION
        ' until it is monitored again.
        I = lineClose(tDev.hLine)
        tDev.hLine = 0
        PostDeviceEvent("Update", sDevice, New dbValues("State=NOMONITOR"))
        Return New dbResult("SUCCESS")
    End Function

    'Carry out an agent command
    Public Function AgentCommand(ByVal Packet As dbPacket) As dbResult Implements Interfaces.IEquipment.AgentCommand
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ AgentCommand") : Resume Next
L1:
        Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
    End Function

    'Carry out a connection command
    Public Function ConnectionCommand(ByVal Packet As dbPacket) As dbResult Implements Interfaces.IEquipment.ConnectionCommand
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ ConnectionCommand") : Resume Next
L1:
        Dim t As DateTime
        ' Command the PBX to handle each connection command:
        ' answer, deflect, hangup, hold, make call, transfers and DTMF
        Dim hDevice As Integer, hConsultation As Integer, meth As Integer, hConference As Integer
        Dim tDev As tDevice, tDev2 As tDevice
        ' Destination is cut down to 0-9, * and #; for example, '+44 (0) 12' becomes '44012'.
        Dim sDest As String = DigitsOnly(Packet.Value("Destination"), False)

        ' Connection and Consultation carry TAPI call handles. LineEvent posts each connection
        ' with its call handle as the id, so Val turns the id back into a handle.
        hDevice = Val(Packet.Value("Connection", ""))
        hConsultation = Val(Packet.Value("Consultation", ""))

        Select Case UCase(Packet.Value("Command"))
            Case "RESET"
                ' RESET clears every connection of the device through the '*' form of
                ' PostConnectionEvent.
                PostConnectionEvent(Packet.Value("Device"), "*", "CLEARED")
            Case "ANSWER"
                ' Call control needs owner privilege on the call, so each call command asks for it
                ' first. An invalid-handle error means the call is gone, and TestDeleteCall then
                ' removes it locally.
                lineSetCallPrivilege(hDevice, LINECALLPRIVILEGE_OWNER)
                meth = lineAnswer(hDevice, 0, 0)
                If meth = LINEERR_INVALCALLHANDLE Then TestDeleteCall(hDevice, Packet.Value("Device"), meth)
            Case "CONFERENCECOMPLETE"

            Case "DEFLECT"
                lineSetCallPrivilege(hDevice, LINECALLPRIVILEGE_OWNER)
                meth = lineRedirect(hDevice, sDest, 0)
                If meth = LINEERR_INVALCALLHANDLE Then TestDeleteCall(hDevice, Packet.Value("Device"), meth)
            Case "HANGUP"
                lineSetCallPrivilege(hDevice, LINECALLPRIVILEGE_OWNER)
                meth = lineDrop(hDevice, 0, 0)
                If meth = LINEERR_INVALCALLHANDLE Then TestDeleteCall(hDevice, Packet.Value("Device"), meth)
            Case "HOLD"
                lineSetCallPrivilege(hDevice, LINECALLPRIVILEGE_OWNER)
                meth = lineHold(hDevice)
                If meth = LINEERR_INVALCALLHANDLE Then TestDeleteCall(hDevice, Packet.Value("Device"), meth)

            Case "MAKECALL", "FEATURE"
                tDev = GetDevice(Packet.Value("Device"))
                If tDev Is Nothing Then
                    Return New dbResult("FAILURE", "NOENTITY")
                ElseIf tDev.hLine = 0 Then
                    Return New dbResult("FAILURE", "NOSESSION")
                ElseIf DateDiff(DateInterval.Second, tDev.LastDial, Now) < 4 Then
                    Return New dbResult("FAILURE", "WRONGSTATE")
                Else
                    tDev.LastDial = Now
                    tDev.xferDest = ""
                    t = Now
                    If m_Debug > 1 Then DiagnosticsOutput("MakeCall " & tDev.Address & " enter")
                    ' The new call handle is written into tDev.hMakeCall, and the call's progress
                    ' then arrives through LineEvent.
                    meth = lineMakeCall(tDev.hLine, tDev.hMakeCall, sDest, 0, 0)
                    If m_Debug > 0 Then DiagnosticsOutput("MakeCall " & tDev.Address & " exit: " & Hex(meth) & " = " & Int(Math.Max((Now.Subtract(t)).TotalMilliseconds, 0.001)) & "ms")
                End If
            Case "PICKUP"
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
            Case "TRANSFERCANCEL"
                ' The consultation call is dropped unless it is the original call itself, and the
                ' original call is taken off hold except for one PBX type.
                lineSetCallPrivilege(hConsultation, LINECALLPRIVILEGE_OWNER)
                If hConsultation <> hDevice Then
                    meth = lineDrop(hConsultation, 0, 0)
                End If

                If gPbxType <> "Aastra" Then
                    lineSetCallPrivilege(hDevice, LINECALLPRIVILEGE_OWNER)
                    meth = lineUnhold(hDevice)
                End If
                If meth = LINEERR_INVALCALLHANDLE Then TestDeleteCall(If(gPbxType <> "Aastra", hDevice, hConsultation), Packet.Value("Device"), meth)
            Case "SETUPTRANSFER"
                ' Put the call on hold and get a consultation call
                ' on which the transfer destination is dialled
                tDev2 = GetDevice(0, hDevice)
                If tDev2 Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")
                If tDev2.hLine = 0 Then Return New dbResult("FAILURE", "NOSESSION")

                lineSetCallPrivilege(hDevice, LINECALLPRIVILEGE_OWNER)
                ' lineSetupTransfer writes the consultation call handle into tDev2.hMakeCall, and
                ' the destination is saved only on a positive request id. When that call reaches
                ' DIALTONE, LineEvent dials tDev2.xferDest on it.
                meth = lineSetupTransfer(hDevice, tDev2.hMakeCall, 0)
                If meth > 0 Then tDev2.xferDest = sDest
                If meth = LINEERR_INVALCALLHANDLE Then
                    TestDeleteCall(hDevice, Packet.Value("Device"), meth)
                End If
            Case "UNHOLD"
                lineSetCallPrivilege(hDevice, LINECALLPRIVILEGE_OWNER)
                meth = lineUnhold(hDevice)
                If meth = LINEERR_INVALCALLHANDLE Then
                    TestDeleteCall(hDevice, Packet.Value("Device"), meth)
                End If
            Case "SENDMESSAGE"
            Case "SENDDTMF"
                ' Send key tones representing digits from
                ' 0-9, #, *, A-D.
                lineSetCallPrivilege(hDevice, LINECALLPRIVILEGE_OWNER)
                ' The DTMF value is passed to TAPI unchanged, unlike Destination, which was
                ' filtered.
                meth = lineGenerateDigits(hDevice, 2, Packet.Value("DTMF"), 0)
                If meth = LINEERR_INVALCALLHANDLE Then
                    TestDeleteCall(hDevice, Packet.Value("Device"), meth)
                End If
            Case "TRANSFERBLIND"
                lineSetCallPrivilege(hDevice, LINECALLPRIVILEGE_OWNER)
                meth = lineBlindTransfer(hDevice, sDest, 0)
                If meth = LINEERR_INVALCALLHANDLE Then
                    TestDeleteCall(hDevice, Packet.Value("Device"), meth)
                End If
            Case "TRANSFERCOMPLETE"
                lineSetCallPrivilege(hDevice, LINECALLPRIVILEGE_OWNER)
                lineSetCallPrivilege(hConsultation, LINECALLPRIVILEGE_OWNER)
                ' Both calls need owner privilege, and on an invalid handle both are tested for
                ' removal.
                meth = lineCompleteTransfer(hDevice, hConsultation, hConference, 1)
                If meth = LINEERR_INVALCALLHANDLE Then
                    TestDeleteCall(hDevice, Packet.Value("Device"), meth)
                    TestDeleteCall(hConsultation, Packet.Value("Device"), meth)
                End If
            ' These command names, like CONFERENCECOMPLETE and SENDMESSAGE, are accepted but do
            ' nothing.
            Case "LINEDIAL"
            Case "LINEDROP"
            Case "CALLBACK"
        End Select

        ' meth stays 0 for commands that make no TAPI call, including RESET and unrecognised
        ' command names, so those report SUCCESS.
        If meth >= 0 Then
            Return New dbResult("SUCCESS")
        Else
            Return New dbResult("FAILURE", "UNKNOWNCOMMAND", "Error: " & Hex(meth))
        End If
    End Function

    Public Function GetDevice(ByVal sAddr As String) As tDevice
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetDevice") : Resume Next
L1:
        SyncLock Devices
            ' Returns Nothing when the address is unknown.
            If Devices.ContainsKey(sAddr) Then Return Devices(sAddr)
        End SyncLock
    End Function

    Public Function GetDevice(ByVal iDevice As Integer) As tDevice
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetDevice2") : Resume Next
L1:
        SyncLock Devices
            ' Linear search by TAPI device index; LineEvent uses it with dwInstance.
            For Each tDev As tDevice In Devices.Values
                If tDev.Index = iDevice Then Return tDev
            Next
        End SyncLock
    End Function

    Public Function GetDevice(ByRef sDevice As String, ByVal iConnection As Integer) As tDevice
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetDevice3") : Resume Next
L1:

        ' Takes EventSynch and then, inside the nested GetDevice, the Devices lock. The device
        ' address of the matching connection is also written back through sDevice.
        SyncLock EventSynch
            For Each Conn As Connection In Connections
                If Conn Is Nothing Then
                ElseIf Val(Conn.Id) = iConnection Then
                    sDevice = Conn.Value("Device")
                    Return GetDevice(sDevice)
                End If
            Next
        End SyncLock
    End Function

    Public Sub LineEvent(ByVal hDevice As Integer, ByVal dwMessage As Integer, ByVal dwInstance As Integer, ByVal dwParam1 As Integer, ByVal dwParam2 As Integer, ByVal dwParam3 As Integer)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ LineEvent") : Resume Next
L1:
        Dim tDev As tDevice, e As Integer

        Dim Vars As New dbPacket("Packet")
        Dim DevValues As dbValues
        Dim c As Connection
        Dim Ext As String
        Dim sState As String = ""

        ' dwInstance is the device index given to lineOpen, so it identifies the line; Ext stays
        ' empty for an unknown index.
        tDev = GetDevice(dwInstance)
        Ext = ""
        If Not tDev Is Nothing Then Ext = tDev.Address

        ' ******************************** MAIN MESSAGE SWITCH START
        If m_Debug > 1 Then DiagnosticsOutput(hDevice & ", " & dwMessage & ", " & dwInstance & ", " & dwParam1 & ", " & dwParam2 & ", " & dwParam3)
        Select Case dwMessage

            Case LINE_ADDRESSSTATE
                ' We take an extension snapshot when the address state changes
                If gTapiType = "Alcatel" Then Exit Sub
                ' Address state changes are answered with a fresh Snapshot of the device; the
                ' gTapiType check skips this for one value.
                Snapshot(Ext)

            Case LINE_REPLY
                Vars.Value("Event") = "Reply"
                Vars.Value("dwMessage") = dwMessage
                Vars.Value("dwInstance") = dwInstance
                Vars.Value("dwparam1") = dwParam1
                Vars.Value("dwparam2") = dwParam2
                Vars.Value("dwparam3") = dwParam3
            Case LINE_CLOSE
                ' Line has closed.
                lineClose(tDev.hLine)
                tDev.hLine = 0
                PostDeviceEvent("Update", Ext, New dbValues("State=OFFLINE"))

            Case LINE_CREATE ' a new line has been created
                Dim LineCaps As New LINEADDRESSCAPS

                LineCaps.dwTotalSize = &H1050
                ' dwParam1 is the new device id; its address is read the same way as in
                ' Connect_Worker.
                e = lineGetAddressCaps(ghLineApp, dwParam1, 0, &H10003, 0, LineCaps)
                If e = 0 And LineCaps.dwAddressSize > 0 Then
                    Ext = Mid(LineCaps.mem, LineCaps.dwAddressOffset - &H1050 + 4001, LineCaps.dwAddressSize - 1)
                    Ext = DigitsOnly(ZTrim(Ext))
                End If
                If Len(Ext) = 0 Then Exit Sub
                tDev = GetDevice(Ext)
                ' A known address gets the new device index, so lookups by dwInstance keep
                ' working. In both branches the line is reopened only if the address is in
                ' m_Monitors. A new address is added to Devices but not to the directory packet.
                If Not tDev Is Nothing Then
                    tDev.Index = dwParam1
                    If InStr(m_Monitors, "," & Ext & ",", CompareMethod.Text) = 0 Then Exit Sub
                    Threading.ThreadPool.QueueUserWorkItem(AddressOf Monitor_Worker, Ext)
                Else
                    tDev = New tDevice
                    tDev.Index = dwParam1
                    tDev.Type = "EXT"
                    tDev.Address = Ext
                    tDev.Name = "Ext " & Ext
                    SyncLock Devices
                        Devices.Add(Ext, tDev)
                    End SyncLock
                    If InStr(m_Monitors, "," & Ext & ",", CompareMethod.Text) = 0 Then Exit Sub
                    Threading.ThreadPool.QueueUserWorkItem(AddressOf Monitor_Worker, Ext)
                End If
            Case LINE_CALLSTATE
                ' State change of a call.
                Select Case dwParam1
                    Case LINECALLSTATE_DISCONNECTED
                        sState = "DISCONNECTED"
                    Case LINECALLSTATE_IDLE
                        sState = "CLEARED"
                    Case LINECALLSTATE_OFFERING
                        sState = "RINGING"
                    Case LINECALLSTATE_ACCEPTED
                    Case LINECALLSTATE_DIALTONE
                        sState = "DIALTONE"
                        ' Dial the pending transfer destination on the consultation call
                        If hDevice = tDev.hMakeCall Then
                            e = lineDial(hDevice, tDev.xferDest, 0)
                        End If
                    Case LINECALLSTATE_DIALING
                        sState = "DIALING"
                    Case LINECALLSTATE_RINGBACK
                        sState = "RINGBACK"
                    Case LINECALLSTATE_BUSY
                        sState = "BUSY"
                    Case 128 ' Special info
                    Case LINECALLSTATE_CONNECTED
                        sState = "CONNECTED"
                        ' A CONNECTED report with the 2 bit of dwParam2 set is treated as the end
                        ' of the call.
                        If dwParam2 And 2 Then
                            sState = "CLEARED"
                        End If

                    Case LINECALLSTATE_PROCEEDING
                        sState = "NETWORK"
                    Case LINECALLSTATE_ONHOLD
                        sState = "HELD"

                    Case LINECALLSTATE_CONFERENCED
                        sState = "CONFERENCED"
                    Case LINECALLSTATE_ONHOLDPENDCONF
                        sState = "HELDXFER"
                        Vars.Value("Cause") = "Conference"
                    Case LINECALLSTATE_ONHOLDPENDTRANSFER
                        sState = "HELDXFER"
                        Vars.Value("Cause") = "Consultation"
                    ' An unknown state clears the call for one PBX type and is ignored for the
                    ' rest.
                    Case LINECALLSTATE_UNKNOWN
                        sState = "Unknown"
                        If gPbxType = "NEC" Then
                            ' NEC needs to know that the connection has gone
                            sState = "CLEARED"
                            If m_Debug > 0 Then DiagnosticsOutput("Clear: " & Ext & "," & hDevice)
                        Else : Exit Sub
                        End If
                    Case Else : Exit Sub
                End Select
                ' GetCallInfo replaces Vars, so a Cause set above is saved and put back.
                Dim sCause As String = Vars.Value("Cause")
                ' Call info is read here, before DeallocateCall below, while the handle is still
                ' valid.
                Vars = GetCallInfo(hDevice, Ext)
                If Len(sCause) > 0 Then Vars.Value("Cause") = sCause
                ' For one type, AddressId 2 to 128 marks calls that are reported as cleared.
                If gPbxType = "NEC" Then ' We use the address id to screen out outgoing NEC calls
                    If Vars.Value("AddressId", 0) > 1 AndAlso Vars.Value("AddressId", 0) <= 128 Then
                        sState = "CLEARED"
                    End If
                End If
                If gPbxType = "Cisco" Then
                    ' A call without features is actually on hook
                    If Vars.Value("_Features", 0) = 0 Then
                        sState = "CLEARED"
                    End If
                End If

                ' A trunk line reports its own address as the trunk, and Call falls back to that
                ' trunk when the call has no id.
                If tDev.Type = "TRUNK" Then Vars.Value("Trunk") = tDev.Address

                If Len(Vars.Value("Call")) = 0 Then Vars.Value("Call") = Vars.Value("Trunk")

                ' When there is no inter-digit timeout, the called number is blanked while
                ' dialling, so partial numbers are not sent.
                If gNoInterDigit And dwParam1 = LINECALLSTATE_DIALING Then
                    Vars.Value("CalledTel") = ""
                End If
                ' An IDLE call's handle is released once its info has been read.
                If dwParam1 = LINECALLSTATE_IDLE Then DeallocateCall(hDevice)

                ' CLEARED events are delayed by m_ClearDelay through the packet's Delay value.
                If sState = "CLEARED" Then
                    Vars.Value("Delay") = m_ClearDelay
                End If
                ' The call handle becomes the connection id; for example, handle 65538 gives
                ' ConnId '65538'.
                PostConnectionEvent(Ext, hDevice, sState, Vars)

            Case LINE_CALLINFO
                Select Case dwParam1
                    ' Changes in owner or monitor counts skip processing.
                    Case LINECALLINFOSTATE_NUMOWNERINCR, LINECALLINFOSTATE_NUMOWNERDECR, LINECALLINFOSTATE_NUMMONITORS
                        GoTo Finished
                End Select
                Vars = GetCallInfo(hDevice, Ext)
                ' At dial tone the call details are not sent, and the packet is emptied. For one
                ' type the caller name at that point is the device's own name and renames the
                ' device.
                If UCase(Vars.Value("QuickState")) = "DIALTONE" Then
                    If gPbxType = "Avaya" Then
                        ' The caller name at dial tone is the name of the device
                        tDev = GetDevice(Ext)
                        If tDev.Name <> Vars.Value("CallerName") Then
                            tDev.Name = Vars.Value("CallerName")
                            DevValues = New dbValues
                            DevValues("Name") = tDev.Name
                            PostDeviceEvent("Update", Ext, DevValues)
                        End If
                    End If
                    Vars = New dbPacket("Packet")
                End If
                sState = "Update"
                ' For one type, a changed Call id on the same handle means a new call. The old
                ' connection is cleared, and the update then recreates it with its old state and
                ' the new call data. A connection with no stored Call returns the new id as the
                ' default, so it is not cleared.
                If gPbxType = "Alcatel" Then
                    ' A new call id on the same connection means the old call has gone
                    c = GetConnection(Ext, Vars.Value("Connection"))
                    If Not c Is Nothing Then
                        If c.Value("Call", Vars.Value("Call")) <> Vars.Value("Call") Then
                            sState = c.Value("State")
                            PostConnectionEvent(Ext, hDevice, "CLEARED")
                        End If
                    End If
                End If
                PostConnectionEvent(Ext, hDevice, sState, Vars)

            Case LINE_AGENTSPECIFIC
                Vars.Value("Event") = "AgentSpecific"
                Vars.Value("dwParam1") = dwParam1
            Case LINE_AGENTSTATUS
                ' dwParam3 says what the new agent state is
                tDev = GetDevice(dwInstance)
                If Not tDev Is Nothing Then Ext = tDev.Address
                Vars.Value("Event") = "AgentState"
                ' The agent id is 'A' plus the address, for example 'A101'; an unmapped status
                ' gives text such as 'Unknown256'.
                Vars.Value("Agent") = "A" & Ext
                Select Case dwParam3 ' Can be one of LINEAGENTSTATUS_xxx (tapi.h)
                    Case LINEAGENTSTATE_LOGGEDOFF
                        Vars.Value("State") = "LOGGEDOUT"
                    Case LINEAGENTSTATE_NOTREADY
                        Vars.Value("State") = "WRAPUP"
                        Vars.Value("Reason") = "NotReady"
                    Case LINEAGENTSTATE_READY
                        Vars.Value("State") = "AVAILABLE"
                    Case 8 'LINEAGENTSTATUS_BUSYACD
                        Vars.Value("State") = "BUSY"
                        Vars.Value("Reason") = "ACD"

                    Case 16 'LINEAGENTSTATUS_BUSYINCOMING
                        Vars.Value("State") = "BUSY"
                        Vars.Value("Reason") = "Inbound"

                    Case 32 'LINEAGENTSTATUS_BUSYOUTGOING
                        Vars.Value("State") = "BUSY"
                        Vars.Value("Reason") = "Outbound"

                    Case 64 'LINEAGENTSTATUS_BUSYOTHER
                        Vars.Value("State") = "BUSY"
                        Vars.Value("Reason") = "Unknown"
                    Case 128 'LINEAGENTSTATUS_WORKINGAFTERCALL

                        Vars.Value("State") = "WRAPUP"
                    Case Else

                        Vars.Value("State") = "Unknown" & dwParam3
                End Select


            Case LINE_LINEDEVSTATE
                If gPbxType = "Avaya" Then
                    If dwParam1 = 131072 Then Vars.Value("Event") = "Snapshot"
                End If
                ' In-service and out-of-service changes are posted as ONHOOK and OFFLINE device
                ' updates.
                Select Case dwParam1
                    Case LINEDEVSTATE_INSERVICE
                        PostDeviceEvent("Update", Ext, New dbValues("State=ONHOOK"))
                    Case LINEDEVSTATE_OUTOFSERVICE
                        PostDeviceEvent("Update", Ext, New dbValues("State=OFFLINE"))
                    Case 262144 ' Reinitialize
                        Vars.Value("Event") = "PbxReinit"
                End Select

            Case LINE_DEVSPECIFIC
                Dim orig As String
                Dim DevStr As dbPacket
                tDev = GetDevice(dwInstance)
                orig = ""
                If Not tDev Is Nothing Then orig = tDev.Address
                ' Device-specific messages are interpreted for one PBX type. Code 254 with
                ' dwParam2 1 or 3 reports the whole equipment CONNECTED or DISCONNECTED, and for
                ' trunk state 128 in dwParam3 means IDLE.
                If gPbxType = "LG" Then
                    Select Case dwParam1
                        Case 4
                            Vars.Value("Event") = "Message"
                            Vars.Value("Device") = orig
                            Vars.Value("State") = IIf(dwParam2 <> 0, "ON", "")
                        Case 6
                            If dwParam2 = 1 Then
                                Vars.Value("Event") = "Dnd"
                                Vars.Value("Device") = orig
                                Vars.Value("State") = IIf(dwParam3 <> 0, "ON", "")
                            Else
                                Exit Sub
                            End If
                        Case 9
                            Vars.Value("Event") = "TrunkState"
                            Vars.Value("Device") = dwParam2
                            Vars.Value("State") = IIf(dwParam3 = 128, "IDLE", "BUSY")
                            Vars.Value("SubState") = dwParam3
                        Case 11
                        Case 254
                            DevStr = New dbPacket("Packet")

                            If dwParam2 = 1 Then
                                DevStr.Value("Values\State") = "CONNECTED"
                                PostEquipmentEvent("Update", DevStr)
                                Exit Sub
                            End If

                            If dwParam2 = 3 Then
                                DevStr.Value("Values\State") = "DISCONNECTED"
                                PostEquipmentEvent("Update", DevStr)
                                Exit Sub
                            End If
                    End Select
                End If
        End Select
        ' ******************************** MAIN MESSAGE SWITCH END

Finished:
        If Vars.Count = 0 Then Return
    End Sub

    ' Reads the call information and call status of a call into a packet.
    ' Lots of offsets used for the different parts of the info.
    Public Function GetCallInfo(ByVal hDevice As Long, ByVal sDevice As String) As dbPacket
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetCallInfo") : Resume Next
L1:
        Dim lError As Long, sText As String
        Dim lpCallInfo As New LINECALLINFO
        Dim lpCallStatus As New LINECALLSTATUS
        Dim iOffset As Integer
        Dim iTrunk As Long
        Dim calldata As String
        Dim vars As New dbPacket("Call")

        ' Fixed buffer sizes tell TAPI how much of each structure it may fill. Text fields are
        ' read from the Text member by subtracting iOffset from each TAPI offset.
        lpCallInfo.dwTotalSize = &H51C

        ' Retrieve the call information and status for this call
        lError = lineGetCallInfo(hDevice, lpCallInfo)
        lpCallStatus.dwTotalSize = &H218
        lError = lineGetCallStatus(hDevice, lpCallStatus)
        iOffset = &H133

        ' The reason the call arrived becomes Cause, and a pickup also forces the direction to
        ' inbound; direct calls add nothing.
        Select Case lpCallInfo.dwReason
            Case LINECALLREASON_DIRECT
            Case LINECALLREASON_PICKUP ' Picked up from another line
                vars.Value("Cause") = "PICKUP"
                vars.Value("ForceDirection") = "I"
            Case LINECALLREASON_UNPARK ' Retrieved from park
                vars.Value("Cause") = "UNPARK"
            Case LINECALLREASON_REDIRECT ' Explicitly redirected
                vars.Value("Cause") = "REDIRECT"
            Case 512
                vars.Value("Cause") = "RECALL"
            Case LINECALLREASON_TRANSFER ' Incoming transfer call
                vars.Value("Cause") = "TRANSFER"
        End Select

        ' Direction is 'O' when the origin has the outbound bit set, otherwise 'I'.
        If (lpCallInfo.dwOrigin And LINECALLORIGIN_OUTBOUND) > 0 Then
            vars.Value("Direction") = "O"
        Else : vars.Value("Direction") = "I"
        End If

        vars.Value("AddressId") = lpCallInfo.dwAddressID
        vars.Value("RelatedCall") = lpCallInfo.dwRelatedCallID

        ' Next we get the trunk attached to the call.
        iTrunk = lpCallInfo.dwTrunk And &HFFFF

        ' For Avaya we add the trunk group to the trunk
        If gPbxType = "Avaya" Then
            iTrunk = iTrunk + ((lpCallInfo.dwTrunk And -65536) / 65536) * 1000
        End If

        If (lpCallInfo.dwTrunk And &HFFFF) <> &HFFFF Then vars.Value("Trunk") = iTrunk

        ' Put the state of the call in QuickState
        Select Case lpCallStatus.dwCallState
            Case 2 ' Offering
                vars.Value("QuickState") = "RINGING"
            Case 8, 16 ' Dial tone, dialing
                vars.Value("QuickState") = "DIALTONE"
            Case 1024 ' On hold
                vars.Value("QuickState") = "HELD"
            Case Else
                vars.Value("QuickState") = "CONNECTED"
        End Select

        ' Call features are kept so LineEvent can treat a call with none as cleared for one type.
        vars.Value("_Features") = lpCallStatus.dwCallFeatures

        ' Each text field is read only when its offset is non-zero, and number fields pass through
        ' CleanCaller.
        If lpCallInfo.dwCallerIDOffset > 0 Then
            sText = Mid(lpCallInfo.Text, lpCallInfo.dwCallerIDOffset - iOffset, lpCallInfo.dwCallerIDSize)
            vars.Value("CallerTel") = CleanCaller(sText, "Caller")
        End If

        sText = ""
        If lpCallInfo.dwCallerIDNameOffset > 0 Then
            sText = Trim(ZTrim(Mid(lpCallInfo.Text, lpCallInfo.dwCallerIDNameOffset - iOffset, lpCallInfo.dwCallerIDNameSize)))
            vars.Value("CallerName") = Proper(Trim(sText))

            ' For one type, a caller name that starts with a number is taken as the called number
            ' when no CalledTel is set; the 'x' default separates a missing value from an empty
            ' one.
            If Val(sText) > 0 And gPbxType = "Aastra" Then
                'The caller name is a number here
                If vars.Value("CalledTel", "x") = "x" Then
                    vars.Value("CalledTel") = sText
                    vars.Value("CallerName") = ""
                End If
            End If
        End If

        ' For one type, the called fields are skipped on transferred calls.
        If gPbxType = "Mitel" And vars.Value("Cause", "") = "TRANSFER" Then
            'The connected tel and the called tel are confused on Mitel in Transfer situation
        Else
            sText = ""
            If lpCallInfo.dwCalledIDOffset > 0 Then
                sText = Mid(lpCallInfo.Text, lpCallInfo.dwCalledIDOffset - iOffset, lpCallInfo.dwCalledIDSize)
                vars.Value("CalledTel") = CleanCaller(sText, "Called")
            End If

            sText = ""
            If lpCallInfo.dwCalledIDNameOffset > 0 Then
                sText = Trim(ZTrim(Mid(lpCallInfo.Text, lpCallInfo.dwCalledIDNameOffset - iOffset, lpCallInfo.dwCalledIDNameSize)))
                vars.Value("CalledName") = Proper(Trim(sText))
            End If
        End If

        sText = ""
        If lpCallInfo.dwConnectedIDOffset > 0 Then
            sText = CleanCaller(Mid(lpCallInfo.Text, lpCallInfo.dwConnectedIDOffset - iOffset, lpCallInfo.dwConnectedIDSize), "Connected")
            vars.Value("ConnectedTel") = sText
            ' On transfers, and always for some types, the connected number fills in the other
            ' party. If the caller is this device, it becomes the called number; otherwise it
            ' becomes the caller, unless it equals the called number. For example, sDevice '101'
            ' with CallerTel '101' and connected '2050' gives CalledTel '2050'.
            If vars.Value("Cause", "") = "TRANSFER" Or gPbxType = "Aastra" Or gPbxType = "Cisco" Then
                If Len(sText) And (gPbxType = "Aastra" Or gPbxType = "Alcatel" Or gPbxType = "Cisco") Then

                    If vars.Value("CallerTel") = sDevice Then
                        vars.Value("CalledTel") = sText
                        'The name is held in ConnectedName
                        vars.Value("CalledName") = vars.Value("ConnectedName")
                    ElseIf vars.Value("CalledTel", "@@@") <> sText Then
                        vars.Value("CallerTel") = sText
                        'The name is held in ConnectedName
                        vars.Value("CallerName") = vars.Value("ConnectedName")
                    End If
                End If
            End If
        End If

        sText = ""
        If lpCallInfo.dwConnectedIDNameOffset > 0 Then
            sText = Trim(ZTrim(Mid(lpCallInfo.Text, lpCallInfo.dwConnectedIDNameOffset - iOffset, lpCallInfo.dwConnectedIDNameSize)))
            vars.Value("ConnectedName") = Proper(Trim(sText))
        End If

        sText = ""
        If lpCallInfo.dwRedirectingIDNameOffset > 0 Then
            sText = ZTrim(Mid(lpCallInfo.Text, lpCallInfo.dwRedirectingIDNameOffset - iOffset, lpCallInfo.dwRedirectingIDNameSize))
            vars.Value("RedirectingName") = Proper(Trim(sText))
        End If

        sText = ""
        If lpCallInfo.dwRedirectingIDOffset > 0 Then
            sText = Mid(lpCallInfo.Text, lpCallInfo.dwRedirectingIDOffset - iOffset, lpCallInfo.dwRedirectingIDSize)
            vars.Value("RedirectingTel") = CleanCaller(sText, "Redirecting")
            'Which of the fields deliver the called number varies with the TAPI
            If gPbxType = "LG" Or gPbxType = "Aastra" Then vars.Value("CalledTel") = CleanCaller(sText, "Called")
        End If

        sText = ""
        If lpCallInfo.dwRedirectionIDOffset > 0 Then
            sText = Mid(lpCallInfo.Text, lpCallInfo.dwRedirectionIDOffset - iOffset, lpCallInfo.dwRedirectionIDSize)
            vars.Value("RedirectionTel") = CleanCaller(sText, "Redirection")
            ' With no CalledTel yet, the redirection number fills it and UseRedirection is set.
            ' For one type a numeric RedirectingName is used instead, and that name is cleared.
            If vars.Value("CalledTel", "x") = "x" Then
                'CalledTel = "x" because CalledTel = "" is a proper value
                If Val(vars.Value("RedirectingName")) > 0 And gPbxType = "Aastra" Then
                    'The redirecting name is a number here
                    sText = vars.Value("RedirectingName")
                    vars.Value("RedirectingName") = ""
                End If
                vars.Value("UseRedirection") = 1
                vars.Value("CalledTel") = CleanCaller(sText, "Called")
                vars.Value("CalledName") = ""
            End If
        End If

        sText = ""
        If lpCallInfo.dwRedirectionIDNameOffset > 0 Then
            sText = ZTrim(Mid(lpCallInfo.Text, lpCallInfo.dwRedirectionIDNameOffset - iOffset, lpCallInfo.dwRedirectionIDNameSize))
            vars.Value("RedirectionName") = Proper(Trim(sText))
        End If

        ' Connection is the call handle, and Call is the TAPI call id when it has one.
        vars.Value("Connection") = hDevice
        If lpCallInfo.dwCallID <> 0 Then vars.Value("Call") = lpCallInfo.dwCallID

        ' For one type every name is blanked; for another, non-empty call data becomes a CalledTel
        ' starting with '#'.
        If gPbxType = "LG" Then
            vars.Value("CallerName") = ""
            vars.Value("CalledName") = ""
            vars.Value("RedirectingName") = ""
            vars.Value("RedirectionName") = ""
        ElseIf gPbxType = "Avaya" Then

            If lpCallInfo.dwCallDataOffset > 0 Then
                sText = ZTrim(Mid(lpCallInfo.Text, lpCallInfo.dwCallDataOffset - iOffset, lpCallInfo.dwCallDataSize))
                If Len(sText) > 0 Then vars.Value("CalledTel") = "#" & sText
            End If
        ElseIf gPbxType = "Alcatel" Then

            ' The call id is kept in the call data; a new call gets a new id
            calldata = ZTrim(Mid(lpCallInfo.Text, lpCallInfo.dwCallDataOffset - iOffset, lpCallInfo.dwCallDataSize))
            ' For one type the call id lives in the call data. When it is empty and the call is
            ' not at dial tone, a new GUID text is generated and written back with
            ' lineSetCallData, so later reads of this call give the same id.
            If Len(calldata) = 0 Then
                If vars.Value("QuickState") <> "DIALTONE" Then
                    ' Allocate Call ID
                    calldata = GetGuid(True)
                    lineSetCallData(hDevice, calldata, Len(calldata))
                End If
            End If
            vars.Value("Call") = calldata

            ' Add the area code to long caller numbers
            If Len(vars.Value("CallerTel")) >= 8 Then
                If Left(vars.Value("CallerTel"), Len(m_StdCode)) <> m_StdCode Then
                    vars.Value("CallerTel") = m_StdCode & vars.Value("CallerTel")
                End If
            End If

            ' A called number starting with '*#' loses those two characters, so '*#2001' gives
            ' '2001'.
            If Left(vars.Value("CalledTel") & "xx", 2) = "*#" Then
                ' Strip out the "*#" prefix
                vars.Value("CalledTel") = Mid(vars.Value("CalledTel"), 3)
            End If
            vars.Value("CallerName") = ""
            vars.Value("CalledName") = ""
        End If

        GetCallInfo = vars
    End Function

    Public Sub DeallocateCall(ByVal hCall As Long)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ DeallocateCall") : Resume Next
L1:
        ' One type does not have its call handles deallocated.
        If gPbxType = "LG" Then Exit Sub
        lineDeallocateCall(hCall)
    End Sub


    Public Function CleanCaller(ByVal sNumber As String, ByVal sType As String) As String
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ CleanCaller") : Resume Next
L1:
        sNumber = Trim(ZTrim(sNumber))

        ' Remove the trunk access code from the number

        If gPbxType = "Cisco" Or gPbxType = "NEC" Then
        ElseIf Len(m_Trunk) > 0 And Left(sNumber, Len(m_Trunk)) = m_Trunk Then
            sNumber = Mid(sNumber, Len(m_Trunk) + 1)
        ElseIf gPbxType = "Nortel" Then
            If Len(sNumber) > 10 Then sNumber = "00" & sNumber
        End If
        Return sNumber
    End Function


    Public Sub TestDeleteCall(ByVal hDevice As Long, ByVal Ext As String, ByVal errcode As Long)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ TestDeleteCall") : Resume Next
L1:
        ' Only the invalid-call-handle error leads to action: the connection with that handle is
        ' cleared locally, which listeners see as a Remove.
        Select Case errcode
            ' Send cleared event if the operation is not available on the call
            Case LINEERR_INVALCALLHANDLE
                PostConnectionEvent(Ext, hDevice, "CLEARED")
        End Select
    End Sub

    ''' <summary>
    ''' Per-line record kept in Devices and handed out by the GetDevice overloads.
    ''' </summary>
    Public Class tDevice
        ''' <summary>
        ''' TAPI device id, also the callback instance given to lineOpen; updated when LINE_CREATE
        ''' reports the address under a new id.
        ''' </summary>
        Public Index As Integer
        ''' <summary>
        ''' Address text, which is also the dictionary key.
        ''' </summary>
        Public Address As String
        Public Name As String
        ''' <summary>
        ''' 'EXT' or 'TRUNK'.
        ''' </summary>
        Public Type As String
        ''' <summary>
        ''' Line handle from lineOpen; 0 while the line is not open, which commands answer with
        ''' NOSESSION.
        ''' </summary>
        Public hLine As Integer
        ''' <summary>
        ''' Receives the handle of a call made by MAKECALL, or of the consultation call made by
        ''' SETUPTRANSFER.
        ''' </summary>
        Public hMakeCall As Integer
        ''' <summary>
        ''' Time of the last MAKECALL, used for the 4-second repeat guard.
        ''' </summary>
        Public LastDial As DateTime
        ''' <summary>
        ''' Transfer destination saved by SETUPTRANSFER and dialled at DIALTONE on the hMakeCall
        ''' call.
        ''' </summary>
        Public xferDest As String
    End Class
End Class
