' Drives a telephone switch over a TCP session for the host behind IEquipment, turning host
' commands into binary requests and switch messages into connection, device and equipment events.
' Initialize stores the configuration, Connect picks one of several switch variants from
' PbxFullType and opens the ClientTcpSession, and the session's CONNECTED event starts the
' variant's login through S5Start. Incoming bytes are framed in m_Session_AsyncData, parsed in
' CstaReceived and dispatched by ProcessCsta under the EventSynch lock, while replies are matched
' to their requests through invoke ids that NextInvokeId records in Requests. Call state lives in
' the Connections array and is reported upward by PostConnectionEvent through EquipmentEvent, and
' Monitor and Snapshot requests run one at a time through wait queues that each reply advances
' with "#Next".
Imports System.Text
Imports System.Threading
Imports UCClient
Imports UCClient.Interfaces
Imports UCClient.TcpSession
Imports System.Net
Imports System.IO

''' <summary>
''' The request-style IEquipment calls (Connect, Monitor, Snapshot, Unmonitor, GetDirectory,
''' ConnectionCommand) return a "PENDING" dbResult straight away; the real outcome reaches the host
''' later through EquipmentEvent once the switch replies.
''' </summary>
Public Class Equipment
    Implements IEquipment

    ''' <summary>
    ''' Slot 0 is never filled: the indexed scans run from 1 to UBound, and the one loop over all
    ''' slots skips Nothing. A slot whose Id is empty is free and is reused before the array is
    ''' grown; a cleared connection is replaced by a new empty Connection rather than removed, so
    ''' the array never shrinks.
    ''' </summary>
    Public Connections(0) As Connection

    ''' <summary>
    ''' Shared sequence number stamped on every event posted by the three Post...Event methods; it
    ''' counts from 1 to 100000 and then starts again at 1.
    ''' </summary>
    Dim EventNo As Integer = 0

    Public Event EquipmentEvent(Packet As dbPacket) Implements Interfaces.IEquipment.EquipmentEvent

    Protected m_Id As String = ""
    ''' <summary>
    ''' Debug level: above 0 PostEquipmentInformation writes diagnostics, from 3 DebugOutput writes
    ''' per-device files, and above 4 PostConnectionEvent also writes per-connection files into
    ''' m_DebugDir.
    ''' </summary>
    Public m_Debug As Integer = 0
    Public m_DebugDir As String = ""

    ''' <summary>
    ''' Replaced by Initialize and read by Connect, S5Start, the Monitor paths and the directory
    ''' worker, so Initialize has to come before Connect.
    ''' </summary>
    Friend m_Config As New dbPacket

    ''' <summary>
    ''' MonitorWait is True while a Monitor request is outstanding; MonitorTodo holds the requests
    ''' queued behind it as "device,class;" entries. SnapshotWait and SnapshotTodo do the same for
    ''' Snapshot with "device;" entries.
    ''' </summary>
    Dim MonitorWait As Boolean = False
    Dim MonitorTodo As String = ""
    Dim SnapshotWait As Boolean = False
    Dim SnapshotTodo As String = ""
    Dim m_Disconnect As Boolean = False
    ''' <summary>
    ''' Chooses whether PostConnectionEvent raises connection events on the thread pool or on the
    ''' calling thread; while False they are raised on the calling thread.
    ''' </summary>
    Dim m_EventPool As Boolean = False
    ''' <summary>
    ''' Maps the monitor cross-reference id returned in a successful MONITORSTART reply to the
    ''' monitored device. ProcessCsta uses it to learn which device an incoming event belongs to,
    ''' Unmonitor searches it by value, and every access is made under SyncLock Monitors.
    ''' </summary>
    Dim Monitors As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Maps an invoke id (1 to 100) to a request tag such as "Monitor:201" or the digits of a
    ''' RequestId; NextInvokeId writes entries and ProcessResponse reads and removes them when the
    ''' reply carrying that id comes back. Always locked on itself.
    ''' </summary>
    Public Requests As New Dictionary(Of Integer, String)

    ''' <summary>
    ''' Declared WithEvents, so assigning a new session in Connect attaches the AsyncEvent,
    ''' AsyncResponse and AsyncData handlers below.
    ''' </summary>
    Dim WithEvents m_Session As ClientTcpSession
    ''' <summary>
    ''' At most one of these variant flags is True after Connect, since each compares PbxFullType
    ''' with different text; when none is, the default framing and message layouts are used.
    ''' </summary>
    Dim m_Realitis As Boolean = False
    Dim m_Intelbras As Boolean = False
    Dim m_OpenCom As Boolean = False
    Dim m_AlcatelOxo As Boolean = False
    Dim m_AlcatelOxe As Boolean = False

    Dim m_Ip As String = ""
    Dim m_Port As Integer
    ''' <summary>
    ''' When True, ProcessCsta strips the TrunkAccess prefix from incoming caller (In) or called
    ''' (Out) numbers.
    ''' </summary>
    Dim m_RemoveTrunkIn As Boolean = False
    Dim m_RemoveTrunkOut As Boolean = False
    ''' <summary>
    ''' Shared by every getWebRequest call, so the cookie set by the directory worker's login post
    ''' is sent with the following page request; the worker replaces it before each run.
    ''' </summary>
    Dim m_CookieJar As New CookieContainer

    ''' <summary>
    ''' Set True when the session fails or closes and False when it connects; the keep-alive loop
    ''' runs while it is False.
    ''' </summary>
    Dim m_Quit As Boolean = False

    ''' <summary>
    ''' Passed as the width argument to csPack for numeric connection ids in ConnectionCommand.
    ''' </summary>
    Dim m_ConnLength As Integer = 2
    ''' <summary>
    ''' Trunk access prefix from configuration, removed from the front of numbers by ProcessCsta
    ''' when m_RemoveTrunkIn or m_RemoveTrunkOut is set.
    ''' </summary>
    Dim TrunkAccess As String = ""

    ''' <summary>
    ''' Receive buffer carried across AsyncData calls until a whole message is present; m_BufferLen,
    ''' not m_Buffer.Length, counts the valid bytes, because the array can be one element longer.
    ''' </summary>
    Dim m_Buffer(0) As Byte
    Dim m_BufferLen As Integer = 0
    ''' <summary>
    ''' Lock that lets only one parsed message at a time go through ProcessCsta.
    ''' </summary>
    Dim EventSynch As New Object

    ''' <summary>
    ''' Holds, for m_Realitis transfers, the caller number of the transferring party's connection
    ''' under "c" plus the other connection id, from the first TRANSFERRED event until the event for
    ''' the transferred-to party reads it and blanks it.
    ''' </summary>
    Private m_TransferData As New dbPacket

    ''' <summary>
    ''' Width argument for invoke ids in csPack: 1 for m_Realitis and 2 otherwise, set by Connect.
    ''' </summary>
    Dim m_InvokeLen As Integer = 2

    Dim mrBuffer As New Object

    ''' <summary>
    ''' Reports free text to the host as an "Information" event with the text under Values\Text;
    ''' diagnostics are written only when debugging is on, and the "All" device log from level 3.
    ''' </summary>
    Public Sub PostEquipmentInformation(sText As String)
        ' Each routine uses On Error GoTo DealError followed by Resume Next, so after DealError
        ' logs an error, execution carries on with the statement after the one that failed instead
        ' of leaving the routine.
        On Error GoTo DealError
        Dim xPacket As New dbPacket

        xPacket.Value("Values\Text") = sText
        If m_Debug > 0 Then DiagnosticsOutput(sText)
        DebugOutput("All", "Info: " & sText)
        PostEquipmentEvent("Information", xPacket)
        Exit Sub
DealError:
        DealError(Err.Description & " @ PostEquipmentInformation")
        Resume Next
    End Sub

    ''' <summary>
    ''' Like PostEquipmentInformation but raises "Error", sets Translate to "1" on the packet and
    ''' logs under the "Error" name.
    ''' </summary>
    Public Sub PostEquipmentError(sText As String)
        On Error GoTo DealError
        Dim xPacket As New dbPacket

        xPacket.Value("Values\Text") = sText
        xPacket.Value("Translate") = "1"
        DebugOutput("Error", sText)
        PostEquipmentEvent("Error", xPacket)
        Exit Sub
DealError:
        DealError(Err.Description & " @ PostEquipmentError")
        Resume Next
    End Sub

    ''' <summary>
    ''' Reports the equipment state, for example "CONNECTED" or "DISCONNECTED", as an "Update" event
    ''' carrying Values\State.
    ''' </summary>
    Public Sub PostEquipmentState(sState As String)
        On Error GoTo DealError
        Dim xPacket As New dbPacket

        xPacket.Value("Values\State") = sState
        DebugOutput("All", "State: " & sState)
        PostEquipmentEvent("Update", xPacket)
        Exit Sub
DealError:
        DealError(Err.Description & " @ PostEquipmentState")
        Resume Next
    End Sub

    ''' <summary>
    ''' Works on a clone of Vars, or a new packet when none is given, so the caller's packet is not
    ''' stamped. The event is always queued to the thread pool, so equipment events may reach the
    ''' host out of order with each other and with connection events raised synchronously.
    ''' </summary>
    Public Sub PostEquipmentEvent(sEvent As String, Optional Vars As dbPacket = Nothing)
        On Error GoTo DealError

        If (Vars Is Nothing) Then
            Vars = New dbPacket
        Else
            Vars = Vars.Clone
        End If

        ' IIf evaluates both arms, which is harmless here: 100000 wraps to 1, any other value such
        ' as 41 becomes 42.
        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "EQUIPMENT"

        DebugOutput("Event", sEvent & ": " & Vars.OuterXml)
        ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Exit Sub
DealError:
        DealError(Err.Description & " @ PostEquipmentEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Stamps EventNo, Event, Entity and Device straight into Vars without cloning, unlike
    ''' PostEquipmentEvent, so the caller's packet is changed; ProcessCsta passes its parsed packet
    ''' here. An empty device drops the event; otherwise it is queued to the thread pool.
    ''' </summary>
    Public Sub PostDeviceEvent(sEvent As String, sDevice As String, Optional Vars As dbPacket = Nothing)
        On Error GoTo DealError

        If (Vars Is Nothing) Then Vars = New dbPacket
        If Len(sDevice) = 0 Then Exit Sub

        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "DEVICE"
        Vars.Value("Device") = sDevice

        DebugOutput(sDevice, sEvent & ": " & Vars.OuterXml)
        ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Exit Sub
DealError:
        DealError(Err.Description & " @ PostDeviceEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Central state machine for calls: it maps sState to an event type, finds or creates the
    ''' Connections slot for ConnId (renaming one found through PreviousConnection), handles the
    ''' special states DIALEDDIGIT, ACTIVE, CONNECTED, CLEARED and HIDDEN, merges Vars into the slot
    ''' and then raises the event. ConnId is the "device-number" string built by the callers, and
    ''' "*" together with "CLEARED" clears many connections at once. It calls itself for the other
    ''' connections it changes as a side effect.
    ''' </summary>
    Public Sub PostConnectionEvent(sDevice As String, ConnId As String, sState As String, Optional Vars As dbPacket = Nothing)
        On Error GoTo DealError

        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Exit Sub
        ' The copy matters because Vars is written to below and some callers pass the same packet
        ' to more than one call, as the TRANSFERRED handling in ProcessCsta does.
        If Vars Is Nothing OrElse Vars.Valid = False Then Vars = New dbPacket Else Vars = Vars.Clone   'NB: Make copy

        ' Example mapping: "cleared" gives Event Remove; "_ABC" gives Event Private with
        ' Private\State "ABC"; "UPDATE" gives Update without touching State; "RINGING" gives
        ' Update with State "RINGING".
        If UCase(sState) = "CLEARED" Then
            Vars.Value("Event") = "Remove"
        ElseIf Left(sState, 1) = "_" Then
            Vars.Value("Event") = "Private"
            Vars.Value("Private\State") = Mid(sState, 2)
        Else
            Vars.Value("Event") = "Update"
            ' Empty Then branch: an UPDATE leaves any State already in Vars as it is.
            If UCase(sState) = "UPDATE" Then Else Vars.Value("State") = sState
        End If
        Vars.Value("Device") = sDevice

        'BuildConnections
        '****************
        Dim FoundNo As Integer = -1
        Dim iX As Integer
        ' Lets a new id take over an existing slot: either the slot's exact old id, or "#STATE",
        ' which matches the first slot on the same device whose State equals the text after "#",
        ' for example "#CONNECTED".
        Dim PreviousConnection As String = Vars.Value("PreviousConnection")
        ' FoundNo is 0 while no free slot has been seen, the index of the first free slot once one
        ' is seen, or -1 once a wildcard clear has run. ConnId was checked as non-empty above, so
        ' this block always runs.
        If Len(ConnId) > 0 Then
            FoundNo = 0
            ' On a match Exit For leaves iX at the slot; with no match VB leaves iX at UBound + 1,
            ' for example 4 when UBound is 3, which the test after the loop reads as "not found".
            For iX = 1 To UBound(Connections)
                If Connections(iX).Id = ConnId Then Exit For
                If Len(PreviousConnection) > 0 Then
                    If Connections(iX).Id = PreviousConnection Then
                    ElseIf Left(PreviousConnection, 1) = "#" Then
                        If Connections(iX).Value("Device") = sDevice AndAlso Connections(iX).Value("State") = Mid(PreviousConnection, 2) Then
                        Else
                            GoTo NextConnection
                        End If
                    Else
                        GoTo NextConnection
                    End If
                    'Rename connection if access via dynamic id
                    Connections(iX).Value("Id") = ConnId
                    ' Stops at the renamed slot, so later events addressed by the new id find it
                    ' directly.
                    Exit For
                End If
NextConnection:
                ' Wildcard clear, as issued by the RESET command: every used slot on sDevice, or
                ' on all devices when sDevice is "*", gets its own CLEARED event through a
                ' recursive call, and FoundNo = -1 makes this call return afterwards without
                ' touching a slot itself.
                If UCase(sState) = "CLEARED" Then
                    If ConnId = "*" And Len(Connections(iX).Id) > 0 Then
                        If sDevice = "*" Or Connections(iX).Value("Device") = sDevice Then
                            Me.PostConnectionEvent(Connections(iX).Value("Device"), Connections(iX).Id, "CLEARED")
                            FoundNo = -1    'Flag that a connection has been removed
                        End If
                    End If
                End If
                ' Remembers only the first free slot, and none after a wildcard clear has set
                ' FoundNo to -1.
                If FoundNo = 0 AndAlso Len(Connections(iX).Id) = 0 Then FoundNo = iX   'Found an unused connection
            Next
            If FoundNo = -1 Then Exit Sub

            ' Not found: "_NoCreate" stops here, and an UPDATE for an unknown id is dropped unless
            ' it carries PreviousConnection, in which case it becomes CREATED. Every other state,
            ' CLEARED included, creates the slot, so a CLEARED for an unknown id still raises a
            ' Remove event.
            If iX > UBound(Connections) Then
                If IsTrue(Vars.Value("_NoCreate")) Then Exit Sub
                If UCase(sState) = "UPDATE" Then
                    If Len(PreviousConnection) = 0 Then Exit Sub
                    sState = "CREATED"
                End If
                If FoundNo > 0 Then
                    iX = FoundNo
                Else
                    ' Grows the array by exactly one: iX is the old UBound + 1 here, so ReDim
                    ' Preserve Connections(iX) adds just the new slot.
                    ReDim Preserve Connections(iX)    'New connection
                    Connections(iX) = New Connection
                End If
                ' A new or reused slot starts with DynamicId from Vars, the id, the device, and
                ' Start and Created set to the current time.
                Connections(iX).Value("DynamicId") = Vars.Value("DynamicId")
                Connections(iX).Value("Id") = ConnId
                Connections(iX).Value("Start") = Now
                Connections(iX).Value("Device") = sDevice
                Connections(iX).Created = Now
            End If
        End If

        'Remove updates for connections on hidden devices
        '************************************************
        If sState <> "CLEARED" Then
            ' A slot marked HIDDEN swallows every later event except a state of exactly "CLEARED",
            ' which frees it.
            If Connections(iX).Value("State") = "HIDDEN" Then Exit Sub
        End If

        'Check for loop
        '**************
        If UCase(sState) = "DIALEDDIGIT" Then
            ' Digits are collected on the slot rather than reported: each digit is appended to
            ' DialedDigits unless the connection is already CONNECTED and Force is not set,
            ' SendDialedDigit is queued, and the call returns without raising an event. _DigitXfer
            ' marks that digits were collected.
            If IsTrue(Vars.Value("Force")) Or UCase(Connections(iX).Value("State")) <> "CONNECTED" Then
                'NB: If transfered need to know dialed digits, even though connection is connected
                Connections(iX).Value("DialedDigits") &= Vars.Value("Digit")
                Connections(iX).Value("_DigitXfer") = "1"
            End If
            ThreadPool.QueueUserWorkItem(AddressOf SendDialedDigit, Connections(iX))
            Exit Sub
        ElseIf UCase(sState) = "ACTIVE" Then
            sState = "UPDATE"
            Vars.Value("State") = sState

            For Each Conn As Connection In Connections
                ' Slot 0 is never assigned, so it is Nothing and is skipped here.
                If Conn Is Nothing Then
                ElseIf Conn.Value("Device") = sDevice And Conn.Value("State") = "CONNECTED" And Conn.Id <> ConnId Then
                    Me.PostConnectionEvent(sDevice, Conn.Id, "HELDXFER")
                ElseIf Conn.Value("Device") = sDevice And (Conn.Value("State") = "HELD" Or Conn.Value("State") = "HELDXFER") And Conn.Id = ConnId Then
                    Vars.Value("State") = "CONNECTED"
                End If
            Next
        ElseIf UCase(sState) = "CONNECTED" Then
            ' On CONNECTED the collected digits become the event's CalledTel and are cleared, so
            ' they are reported once.
            Dim sTel As String = Connections(iX).Value("DialedDigits")
            If Len(sTel) > 0 Then
                Vars.Value("CalledTel") = sTel
                Connections(iX).Value("DialedDigits") = ""
            End If
        End If

        'Room for cause
        Vars.Value("Id") = ""       'Nb: Don't overwrite connection Id
        Vars.Value("Device") = sDevice
        ' The event carries the slot's DynamicId, so a DynamicId passed in Vars takes effect only
        ' when the slot is created; afterwards the slot's value is reported.
        Vars.Value("DynamicId") = Connections(iX).Value("DynamicId")

        'Update attributes
        '*****************
        Connections(iX).Merge(Vars)

        ' A real state is stored on the slot; UPDATE or an empty state instead copies the slot's
        ' current State into the event, so every Update carries one. Example: UPDATE on a RINGING
        ' connection raises Update with State RINGING.
        If Len(sState) > 0 And UCase(sState) <> "UPDATE" Then Connections(iX).Value("State") = sState Else Vars.Value("State") = Connections(iX).Value("State")

        'Raise event or delete connection
        '********************************
        If UCase(sState) = "CLEARED" Then
            ' Frees the slot by giving it an empty Connection; Vars was already built, so the
            ' Remove event still carries the merged attributes.
            Connections(iX) = New Connection
        ElseIf UCase(sState) = "HIDDEN" Then
            ' HIDDEN tells the host to remove the connection but keeps the slot with State HIDDEN,
            ' so later events for it are dropped.
            Vars.Value("Event") = "Remove"
        End If

        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Entity") = "CONNECTION"
        Vars.Value("Connection") = ConnId

        ' From debug level 5 each connection gets its own log file; / : * < > in the id become
        ' "_", so "201-5" logs to "Conn201-5.txt". Wildcard calls are not logged.
        If m_Debug > 4 And ConnId <> "*" Then
            My.Computer.FileSystem.WriteAllText(m_DebugDir & "Conn" & Replace(Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_"), "*", "_"), "<", "_"), ">", "_") & ".txt", Now.ToLongTimeString & "." & Now.Millisecond & ": " & Vars.OuterXml & vbNewLine, True)
        End If


        ' DontSend updates the slot but raises nothing; a positive Delay raises the event on a
        ' pool thread after that many milliseconds; otherwise it goes to the pool when m_EventPool
        ' is set, else it is raised on the calling thread, which for switch messages means inside
        ' the EventSynch lock.
        If IsTrue(Vars.Value("DontSend")) Then
        ElseIf Val(Vars.Value("Delay")) > 0 Then
            ThreadPool.QueueUserWorkItem(AddressOf RaiseDelayEvent, Vars)
        ElseIf m_EventPool Then
            ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Else
            RaisePoolEvent(Vars)
        End If

        Exit Sub
DealError:
        DealError(Err.Description & " @ PostConnectionEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Finds a live connection of sDevice by its exact id, or by "#STATE" (when sDevice itself does
    ''' not start with "#"), which returns the first slot on that device in that state. Returns
    ''' Nothing when either argument is empty or nothing matches.
    ''' </summary>
    Public Function GetConnection(sDevice As String, ConnId As String) As Connection
        On Error GoTo DealError
        If (Len(sDevice) = 0) OrElse (Len(ConnId) = 0) Then Exit Function

        For iX As Integer = 1 To UBound(Connections)
            If Connections(iX) Is Nothing Then Continue For
            If Len(Connections(iX).Id) = 0 Then Continue For
            If Connections(iX).Value("Device") <> sDevice Then Continue For

            If Left(ConnId, 1) = "#" AndAlso Left(sDevice, 1) <> "#" Then
                If Connections(iX).Value("State") = Mid(ConnId, 2) Then Return Connections(iX)
                Continue For
            End If

            If Connections(iX).Id = ConnId Then Return Connections(iX)
        Next

        Exit Function
DealError:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function

    ''' <summary>
    ''' Handle overload: compares the numeric value of each id with hDevice. Val reads only the
    ''' leading number, so an id "201-5" gives 201 and is matched by hDevice 201. A zero handle
    ''' returns Nothing.
    ''' </summary>
    Public Function GetConnection(sDevice As String, hDevice As UInteger) As Connection
        On Error GoTo DealError

        If (Len(sDevice) = 0) OrElse hDevice = 0 Then Exit Function

        For iX As Integer = 1 To UBound(Connections)
            If Connections(iX) Is Nothing Then Continue For
            If Len(Connections(iX).Id) = 0 Then Continue For
            If Connections(iX).Value("Device") <> sDevice Then Continue For

            If Val(Connections(iX).Id & "") = hDevice Then Return Connections(iX)
        Next

        Exit Function
DealError:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function

    ''' <summary>
    ''' Has the WaitCallback shape so it can be queued to the thread pool; PostConnectionEvent also
    ''' calls it directly.
    ''' </summary>
    Public Sub RaisePoolEvent(state As Object)
        On Error GoTo DealError
        Dim Packet As dbPacket = state
        RaiseEvent EquipmentEvent(Packet)
        Exit Sub
DealError:
        DealError(Err.Description & "  @  RaisePoolEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sleeps for the packet's Delay value in milliseconds, such as "1000" from the TRANSFERRED
    ''' handling, before raising the event.
    ''' </summary>
    Public Sub RaiseDelayEvent(state As Object)
        On Error GoTo DealError
        Dim Packet As dbPacket = state
        Thread.Sleep(Packet.Value("Delay"))
        RaiseEvent EquipmentEvent(Packet)

        Exit Sub
DealError:
        DealError(Err.Description & "  @  RaiseDelayEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Same pattern for commands: waits Delay milliseconds, then runs the packet through
    ''' ConnectionCommand.
    ''' </summary>
    Public Sub RaiseDelayCommand(state As Object)
        On Error GoTo DealError
        Dim Packet As dbPacket = state
        Thread.Sleep(Packet.Value("Delay"))
        ConnectionCommand(Packet)

        Exit Sub
DealError:
        DealError(Err.Description & "  @  RaiseDelayCommand")
        Resume Next
    End Sub

    ''' <summary>
    ''' Reports dialed digits once dialing pauses: each queued worker notes the digits, waits 3
    ''' seconds on an event that is never signalled, and posts CalledTel only if the digit count is
    ''' unchanged and the connection is not CONNECTED. Example: digits 2, 0, 1 queue three workers;
    ''' the first two see 3 digits instead of 1 or 2 and stop, and the last posts CalledTel "201"
    ''' with the connection's current State.
    ''' </summary>
    Public Sub SendDialedDigit(state As Object)
        On Error GoTo DealError
        Dim Conn As Connection = CType(state, Connection)

        Dim sTel As String = Conn.Value("DialedDigits")
        If Len(sTel) = 0 Then Exit Sub

        Dim Waiter As New ManualResetEvent(False)
        Waiter.WaitOne(3000, False)

        If UCase(Conn.Value("Values\State")) = "CONNECTED" Then Exit Sub
        If Len(sTel) <> Len(Conn.Value("DialedDigits")) Then Exit Sub

        PostConnectionEvent(Conn.Value("Device"), Conn.Id, Conn.Value("State"), New dbValues("CalledTel=" & sTel))

        Exit Sub
DealError:
        DealError(Err.Description & "  @  SendDialedDigit")
        Resume Next
    End Sub

    ''' <summary>
    ''' Keeps 0-9, * and #. With AllowSpace it also keeps . ( ) + when the next non-blank character
    ''' is a digit, and collapses spaces to one, never as the first character. Example: "+1 (555)
    ''' 12" stays as it is with AllowSpace and becomes "155512" without. Empty input returns "".
    ''' </summary>
    Protected Function DigitsOnly(Txt As String, Optional AllowSpace As Boolean = False) As String
        On Error GoTo DealError

        Dim sDigits As String = ""
        Do While Len(Txt)
            If InStr("0123456789*#", Left(Txt, 1)) Then sDigits &= Left(Txt, 1)
            ' Appending "x" gives Left a character even at the end of the text, so a trailing "+"
            ' or ")" is dropped instead of failing.
            If AllowSpace And InStr(".()+", Left(Txt, 1)) And InStr("0123456789", Left(Trim(Mid(Txt, 2, 10)) & "x", 1)) > 0 Then sDigits &= Left(Txt, 1)
            If AllowSpace And Left(Txt, 1) = " " And Right(" " & sDigits, 1) <> " " Then sDigits &= " "
            Txt = Mid(Txt, 2)
        Loop

        Return sDigits

DealError:
        DealError(Err.Description & "  @  basGlobal.DigitsOnly")
        Resume Next
    End Function

    ''' <summary>
    ''' Keeps ASCII letters in either case and, with AllowSpace, single spaces that are not at the
    ''' start. Example: "Ab 3  c" with AllowSpace gives "Ab c".
    ''' </summary>
    Protected Function AlphaOnly(Txt As String, Optional AllowSpace As Boolean = False) As String
        On Error GoTo DealError

        Dim sLetters As String = ""
        Do While Len(Txt) > 0
            If InStr("abcdefghijklmnopqrstuvwxyz", Left(Txt, 1), vbTextCompare) Then sLetters &= Left(Txt, 1)
            If AllowSpace And Left(Txt, 1) = " " And Right(" " & sLetters, 1) <> " " Then sLetters &= " "
            Txt = Mid(Txt, 2)
        Loop

        Return sLetters

DealError:
        DealError(Err.Description & "  @  basGlobal.AlphaOnly")
        Resume Next
    End Function

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> ' The host's calls and the event thread's "#Next" share the queue
    Public Function MonitorWaitCheck(ByRef sDevice As String, ByRef sClassType As String) As Boolean
        On Error GoTo DealError

        If sDevice = "#Next" Then   'Kick off custom wait list
            sDevice = Left(MonitorTodo, InStr(MonitorTodo & ";", ";") - 1)
            MonitorTodo = Mid(MonitorTodo, InStr(MonitorTodo & ";", ";") + 1)
            sClassType = Mid(sDevice, InStr(sDevice & ",", ",") + 1)
            sDevice = Left(sDevice, InStr(sDevice & ",", ",") - 1)
            If Len(sDevice) = 0 Then MonitorWait = False : Return True
        Else
            If MonitorWait Then MonitorTodo &= sDevice & "," & sClassType & ";" : Return True
        End If

        MonitorWait = True
        Return False

DealError:
        DealError(Err.Description & " @ Equipment.MonitorWaitCheck")
        Resume Next
    End Function

    ''' <summary>
    ''' Same queue scheme for Snapshot with "device;" entries; ProcessResponse passes "#Next" after
    ''' each snapshot reply or failure.
    ''' </summary>
    Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean
        On Error GoTo DealError

        If sDevice = "#Next" Then
            sDevice = Left(SnapshotTodo, InStr(SnapshotTodo & ";", ";") - 1)
            SnapshotTodo = Mid(SnapshotTodo, InStr(SnapshotTodo & ";", ";") + 1)
            If Len(sDevice) = 0 Then SnapshotWait = False : Return True
        Else
            If SnapshotWait Then SnapshotTodo &= sDevice & ";" : Return True
        End If

        SnapshotWait = True
        Return False

DealError:
        DealError(Err.Description & " @ Equipment.SnapshotWaitCheck")
        Resume Next
    End Function

    ''' <summary>
    ''' Appends timestamped lines to "Dev&lt;device&gt;.txt" in m_DebugDir from debug level 3; /
    ''' becomes _, * becomes -, : becomes . and @ becomes _, so "*" logs to "Dev-.txt". A file over
    ''' 10,000,000 bytes is deleted and started afresh. On Error Resume Next makes any file failure
    ''' pass silently.
    ''' </summary>
    Public Sub DebugOutput(sDevice As String, sText As String)
        On Error GoTo DealError
        If m_Debug < 3 Then Exit Sub

        On Error Resume Next
        Dim sFile As String = m_DebugDir & "Dev" & Replace(Replace(Replace(sDevice, "/", "_"), "*", "-"), ":", ".") & ".txt"
        sFile = Replace(sFile, "@", "_")
        If File.Exists(sFile) AndAlso FileLen(sFile) > 10000000 Then
            Kill(sFile)
        End If
        My.Computer.FileSystem.WriteAllText(sFile, Now.ToString & "  " & sText & vbNewLine, True)
        Exit Sub
DealError:
        DealError(Err.Description & " @ Equipment.DebugOutput")
        Resume Next
    End Sub

    ''' <summary>
    ''' Setting the level also points m_DebugDir at a Log folder beside the application and creates
    ''' it, ignoring failures; the folder is set even when the level is 0.
    ''' </summary>
    Public Property DebugMode As Integer Implements IEquipment.DebugMode
        Get
            Return m_Debug
        End Get
        Set(value As Integer)
            m_Debug = value
            m_DebugDir = My.Application.Info.DirectoryPath & "\Log\"
            On Error Resume Next
            If My.Computer.FileSystem.DirectoryExists(m_DebugDir) = False Then MkDir(m_DebugDir)
        End Set
    End Property

    ''' <summary>
    ''' Hands Config to frmConfig through EquipmentGlobal.ConfigTemp, shows the form modally and
    ''' returns whatever ConfigTemp holds once the dialog closes, as SUCCESS.
    ''' </summary>
    Public Function Configure(Config As dbPacket) As dbResult Implements IEquipment.Configure
        On Error GoTo DealError
        Dim frmConfig As New frmConfig

        EquipmentGlobal.ConfigTemp = Config
        frmConfig.ShowDialog()
        frmConfig.Dispose()

        Return New dbResult("SUCCESS", EquipmentGlobal.ConfigTemp)
DealError:
        DealError(Err.Description & " @ Configure")
        Resume Next
    End Function

    ''' <summary>
    ''' Chooses the variant from PbxFullType (compared in upper case), works out host and port, sets
    ''' the per-variant encoding options and opens the session. It returns PENDING; success or
    ''' failure arrives later through m_Session_AsyncEvent.
    ''' </summary>
    Public Function Connect() As dbResult Implements IEquipment.Connect
        On Error GoTo DealError
        Dim xPacket As New dbPacket

        m_Realitis = UCase(m_Config.Value("PbxFullType", "")) = "SIEMENS REALITIS" Or UCase(m_Config.Value("PbxFullType", "")) = "UNIFY REALITIS"
        m_Intelbras = UCase(m_Config.Value("PbxFullType", "")) = "INTELBRAS IMPACTA"
        m_OpenCom = UCase(m_Config.Value("PbxFullType", "")) = "AASTRA 800" Or UCase(m_Config.Value("PbxFullType", "")) = "AASTRA OPENCOM"
        m_AlcatelOxo = UCase(m_Config.Value("PbxFullType", "")) = "ALCATEL OMNIPCX OFFICE"
        m_AlcatelOxe = UCase(m_Config.Value("PbxFullType", "")) = "ALCATEL OMNIPCX ENTERPRISE"
        m_Ip = Trim(m_Config.Value("Ip", ""))

        ' Port precedence: CstaPort, defaulting to 7000 with UseMUX or 7001 without; then Port
        ' (default 5001) for m_Realitis, or AlcatelPort (default 2555) for m_AlcatelOxo and
        ' m_AlcatelOxe; finally a ":port" suffix on Ip wins, so "host:8000" gives host "host" and
        ' port 8000.
        m_Port = Val(m_Config.Value("CstaPort", IIf(IsTrue(m_Config.Value("UseMUX", "0")), "7000", "7001")))
        If m_OpenCom Or m_Intelbras Then m_ConnLength = 2
        If m_Realitis Then m_Port = Val(m_Config.Value("Port", 5001))
        If m_AlcatelOxo Or m_AlcatelOxe Then m_Port = Val(m_Config.Value("AlcatelPort", 2555))
        If InStr(m_Ip, ":") > 0 Then m_Port = Val(Mid(m_Ip, InStr(m_Ip, ":") + 1)) : m_Ip = Left(m_Ip, InStr(m_Ip, ":") - 1)

        m_InvokeLen = IIf(m_Realitis, 1, 2)
        TrunkAccess = m_Config.Value("TrunkAccess")
        ' Trunk prefix removal defaults on for every recognized variant and off for the default
        ' one; RemoveTrunkIn and RemoveTrunkOut override it only when present in the
        ' configuration.
        m_RemoveTrunkIn = m_OpenCom Or m_Intelbras Or m_AlcatelOxo Or m_AlcatelOxe Or m_Realitis
        m_RemoveTrunkOut = m_OpenCom Or m_Intelbras Or m_AlcatelOxo Or m_AlcatelOxe Or m_Realitis
        If m_Config.HasValue("RemoveTrunkIn") Then m_RemoveTrunkIn = IsTrue(m_Config.Value("RemoveTrunkIn", "0"))
        If m_Config.HasValue("RemoveTrunkOut") Then m_RemoveTrunkOut = IsTrue(m_Config.Value("RemoveTrunkOut", "0"))

        m_Session = New ClientTcpSession(m_Ip, m_Port, "Connect", UCClient.TcpSession.ClientSessionType.Terminator)
        PostEquipmentInformation("Connecting to " & m_Ip & ":" & m_Port)

        Return New dbResult("PENDING")

DealError:
        DealError(Err.Description & " @ Connect")
        Resume Next
    End Function

    ''' <summary>
    ''' Sends SendStatusMessage every 30 seconds for as long as m_Quit stays False when checked
    ''' after each pause.
    ''' </summary>
    Public Sub NotUsed_KeepAlive_Worker(state As Object)
        On Error GoTo DealError
        While m_Quit = False
            Thread.Sleep(30000)
            SendStatusMessage()
        End While

        Exit Sub
DealError:
        DealError(Err.Description & " @ KeepAlive_Worker")
        Resume Next
    End Sub

    ''' <summary>
    ''' Builds a status message with a fresh invoke id but registers no request tag for it.
    ''' </summary>
    Public Sub SendStatusMessage()
        On Error GoTo DealError
        Dim s7 As String

        s7 = csPack(&HA1, csPack(2, NextInvokeId, m_InvokeLen) & csPack(2, 52) & csPack(&HA, 2))
        S5Send(s7)
        Exit Sub
DealError:
        DealError(Err.Description & "  @  SendStatusMessage")
        Resume Next
    End Sub

    ''' <summary>
    ''' Closes the session; the DISCONNECTED state itself is posted when the session raises its
    ''' event.
    ''' </summary>
    Public Function Disconnect() As dbResult Implements IEquipment.Disconnect
        On Error GoTo DealError
        Dim xPacket As New dbPacket

        PostEquipmentInformation("Disconnecting")
        m_Session.Close()
        Return New dbResult("SUCCESS")
DealError:
        DealError(Err.Description & " @ Disconnect")
        Resume Next
    End Function

    Public Function FeatureCommand(Packet As dbPacket) As dbResult Implements IEquipment.FeatureCommand
        On Error GoTo DealError
        Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
DealError:
        DealError(Err.Description & " @ FeatureCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' "CONFIGURATION" returns the m_Config object itself; "CAPABILITIES" builds a list that
    ''' depends on the variant flag, passed to dbPacket as comma-separated name=value text; any
    ''' other name returns Nothing.
    ''' </summary>
    Public Function GetProperty(sProperty As String) As Object Implements IEquipment.GetProperty
        On Error GoTo DealError

        Select Case UCase(sProperty)
            Case "CONFIGURATION" : Return m_Config
            Case "CAPABILITIES"
                If m_AlcatelOxo Then
                    Return New dbPacket("Capabilities", "Agent=No" & _
                        ",BlindTransfer=Yes" & _
                        ",ClearHold=Yes" & _
                        ",Conference=No" & _
                        ",Deflect=Yes" & _
                        ",Pickup=Yes" & _
                        ",VoiceMail=No" & _
                        ",Volume=No" & _
                        ",DTMF=No" & _
                        ",Dnd=No" & _
                        ",Forward=No" & _
                        "")
                ElseIf m_Realitis Then
                    Return New dbPacket("Capabilities", "Agent=No" & _
                        ",BlindTransfer=No" & _
                        ",ClearHold=Yes" & _
                        ",Conference=No" & _
                        ",Deflect=Yes" & _
                        ",Pickup=Yes" & _
                        ",VoiceMail=No" & _
                        ",Volume=No" & _
                        ",Dnd=No" & _
                        ",Forward=No" & _
                        "")
                ElseIf m_OpenCom Then
                    Return New dbPacket("Capabilities", "Agent=No" & _
                        ",BlindTransfer=Yes" & _
                        ",ClearHold=Yes" & _
                        ",Conference=No" & _
                        ",VoiceMail=No" & _
                        ",Volume=No" & _
                        "")
                Else
                    Return New dbPacket("Capabilities", "Agent=No" & _
                        ",BlindTransfer=Yes" & _
                        ",ClearHold=Yes" & _
                        ",Conference=Yes" & _
                        ",Deflect=Yes" & _
                        ",Pickup=Yes" & _
                        ",VoiceMail=No" & _
                        ",Volume=No" & _
                        ",Dnd=No" & _
                        ",Forward=No" & _
                        "")
                End If
        End Select

        Return Nothing

DealError:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Function

    ''' <summary>
    ''' Accepts and ignores every property.
    ''' </summary>
    Public Sub SetProperty(sProperty As String, oValue As Object) Implements IEquipment.SetProperty
        On Error GoTo DealError
        Exit Sub
DealError:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Sub

    ''' <summary>
    ''' Keeps a reference to Config; Connect reads it later, so this call has to come first.
    ''' </summary>
    Public Function Initialize(Config As dbPacket) As dbResult Implements IEquipment.Initialize
        On Error GoTo DealError

        m_Config = Config
        Return New dbResult("SUCCESS")

DealError:
        DealError(Err.Description & " @ Initialize")
        Resume Next
    End Function

    ''' <summary>
    ''' Directory loading depends on the variant: m_OpenCom reads the switch's web pages on a pool
    ''' thread, m_Intelbras and m_AlcatelOxo send read-sequence requests tagged "Directory", and
    ''' other variants are refused. Results reach the host later as "Directory" events.
    ''' </summary>
    Public Function GetDirectory() As dbResult Implements IEquipment.GetDirectory
        On Error GoTo DealError
        Dim sPacket As String

        PostEquipmentInformation("Fetching directory")

        If m_OpenCom Then
            ThreadPool.QueueUserWorkItem(AddressOf GetDirectoryOpenCom_Worker)
        ElseIf m_Intelbras Then
            'DEPENDS ON NETWORK SETUP BEING SYMMETRICAL
            'PABX 1 (102)
            'PABX 2 (202)
            'PABX 3 (301)
            'PABX 4 (401)
            '   - REQUEST 101-103 READ SEQUENCE
            '   - RETURN ALL
            '   - FILTER ON PABX "CENTRAL <N>"
            '   - GET A CRASH(PRIVATE DATA) AND RETURNS NOTHING UNLESS COMPLETE ON 101 COMMAND, MUST BE A DOUBLE
            sPacket = csPack(2, NextInvokeId("Directory"), m_InvokeLen)
            sPacket &= csPack(2, 51)         'ReadSequence,
            sPacket = csPack(161, sPacket & csPack(48, csPack(161, csPack(48, csPack(6, csPack(43, "")) & csPack(168, csPack(160, ChrW(128) & ChrW(0)))))))
            S5Send(sPacket)
        ElseIf m_AlcatelOxo Then
            'DEPENDS ON NETWORK SETUP BEING SYMMETRICAL
            'PABX 1 (102)
            'PABX 2 (202)
            'PABX 3 (301)
            'PABX 4 (401)
            Dim sHead As String
            ' The loop bound 3 To 3 makes it run once, sending only the layout marked 'Directory
            ' list'; the other two layouts are selected only for iX 1 and 2.
            For iX As Integer = 3 To 3
                sHead = csPack(2, NextInvokeId("Directory"), m_InvokeLen)
                sHead &= csPack(2, 51)         'ReadSequence,
                Dim sData As String
                If iX = 1 Then      'Central list
                    sData = New String(ChrW(0), 6) & ChrW(3) & ChrW(233) & _
                            New String(ChrW(0), 81)
                ElseIf iX = 2 Then  'Data list
                    sData = New String(ChrW(0), 6) & ChrW(3) & ChrW(234) & _
                            New String(ChrW(0), 62) & ChrW(4) & _
                            New String(ChrW(0), 14) & ChrW(1) & ChrW(0) & ChrW(0) & ChrW(0)
                Else                'Directory list
                    sData = New String(ChrW(0), 6) & ChrW(3) & ChrW(234) & _
                            New String(ChrW(0), 62) & ChrW(4) & _
                            New String(ChrW(0), 14) & ChrW(3) & ChrW(0) & ChrW(0) & ChrW(0)

                End If
                sPacket = csPack(126, csPack(161, csPack(125, csPack(6, "+" & ChrW(12) & ChrW(137) & ChrW(54) & ChrW(131) & ChrW(116)) & csPack(4, ChrW(1) & ChrW(3) & ChrW(232) & sData))))
                sPacket = csPack(161, sHead & sPacket)
                S5Send(sPacket)
            Next
        Else
            Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        End If

        Return New dbResult("PENDING")
DealError:
        DealError(Err.Description & " @ GetDirectory")
        Resume Next
    End Function

    ''' <summary>
    ''' Logs into the switch's web interface and turns its extension table into one "Directory"
    ''' event. Calls within 2 minutes of the previous run return at once; the Static date starts at
    ''' Date's minimum value, so the first call always runs. A fresh cookie container starts each
    ''' run.
    ''' </summary>
    Public Sub GetDirectoryOpenCom_Worker(state As Object)
        On Error GoTo DealError

        Static dLastDirectory As Date = Nothing
        If DateDiff(DateInterval.Minute, dLastDirectory, Now) < 2 Then Exit Sub
        dLastDirectory = Now

        m_CookieJar = New CookieContainer

        Dim sResponse As String

        sResponse = getWebRequest("http://" & m_Config.Value("Ip") & "/home-login.asp?state=0", "")
        sResponse = Mid(sResponse, InStr(sResponse & "NAME='login'", "NAME='login'", vbTextCompare))
        sResponse = Mid(sResponse, InStr(sResponse & "value='", "value='", vbTextCompare) + 7)
        ' The key is the text inside the quotes after value=' following NAME='login'; appending
        ' the searched text to sResponse makes each InStr find something, so a missing marker
        ' leaves a short or empty key instead of raising an error.
        Dim sKey As String = Left(sResponse, InStr(sResponse & "'", "'") - 1)
        Dim sUser As String = Trim(m_Config.Value("User"))
        ' The login value is the lower-cased Common.EncodeHashAscii of user, "*", password and the
        ' page key concatenated; the form's pw field is sent empty.
        sKey = LCase(Common.EncodeHashAscii(sUser + "*" + m_Config.Value("Password") + sKey))
        sResponse = getWebRequest("http://" & m_Config.Value("Ip") & "/goform/home_login_set", "login=" & sKey & "&un=" & sUser & "&pw=&=OK")
        sResponse = getWebRequest("http://" & m_Config.Value("Ip") & "/cfr/sysinfo-pbx-tln.asp?state=0", "")

        Dim doc As New HtmlAgilityPack.HtmlDocument
        doc.LoadHtml(sResponse)

        Dim sNames As String = ""
        Dim xDirectory As New dbPacket("Directory")
        Dim xExts As dbPacket = xDirectory.SubPacket("Extensions", True)
        Dim xHunts As dbPacket = xDirectory.SubPacket("Groups", True)
        Dim sShortName As String, sName As String
        Dim xPacket As dbPacket
        Dim elem As HtmlAgilityPack.HtmlNode
        Dim row As List(Of HtmlAgilityPack.HtmlNode)
        ' Only table rows with exactly six cells are read: cell 0 is the short name and must be
        ' all digits, cell 5 the display name, and the first three letters of cell 2 decide the
        ' list. Example: a cell 2 starting with HUN goes to Groups with DontMonitor, one starting
        ' with EXT is skipped, and an unknown type is kept as an extension only when it has a
        ' name.
        For Each elem In doc.DocumentNode.Descendants
            If UCase(elem.Name) <> "TR" Then Continue For
            row = elem.Elements("td").ToList
            If row.Count <> 6 Then Continue For
            sShortName = ""
            sShortName = row(0).InnerHtml
            sName = ""
            sName = row(5).InnerHtml
            If Len(sShortName) = 0 Or DigitsOnly(sShortName) <> sShortName Then Continue For
            xPacket = New dbPacket("Device")
            xPacket.Value("ShortName") = sShortName
            xPacket.Value("Name") = sName
            xPacket.Value("Tentative") = "1"
            Select Case UCase(Left(row(2).InnerHtml, 3))
                Case "UPN", "A/B" : xExts.Append(xPacket)
                Case "VIR", "CST", "AUT", "FOR" : xExts.Append(xPacket)
                Case "HUN"
                    xPacket.Value("DontMonitor") = "1"
                    xHunts.Append(xPacket)
                Case "EXT" : Continue For
                Case Else
                    If Len(sName) > 0 Then xExts.Append(xPacket)
            End Select
            ' Rows skipped above never reach this line, so the reported names cover only the
            ' entries that were read.
            sNames &= ", " & sShortName
        Next

        PostEquipmentEvent("Directory", xDirectory)
        PostEquipmentInformation("Names found: " & IIf(Len(sNames) = 0, "(none)", Mid(sNames, 3)))

        Exit Sub

DealError:
        DealError(Err.Description & " @ GetDirectoryOpenCom")
        Resume Next
    End Sub

    ''' <summary>
    ''' Always sends a form-encoded POST, even for page reads with an empty body, and shares
    ''' m_CookieJar across calls. Returns the body read as UTF-8, or "" when no request stream is
    ''' obtained.
    ''' </summary>
    Function getWebRequest(ByVal sUrl As String, sRequest As String) As String
        On Error GoTo DealError
        Dim byteReq As Byte() = Encoding.UTF8.GetBytes(sRequest)

        Dim sResponse As String = ""

        Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(sUrl)
        request.CookieContainer = m_CookieJar
        request.Method = "POST"
        request.ContentType = "application/x-www-form-urlencoded"
        request.ContentLength = byteReq.Length

        Dim writeStream As System.IO.Stream = request.GetRequestStream()
        If writeStream Is Nothing Then Return ""

        writeStream.Write(byteReq, 0, byteReq.Length)
        writeStream.Close()

        Dim response As System.Net.HttpWebResponse = request.GetResponse
        If Not (response Is Nothing) Then
            Dim readStream As New System.IO.StreamReader(response.GetResponseStream, Encoding.UTF8)
            sResponse = readStream.ReadToEnd()
            readStream.Close()
        End If
        response.Close()

        Return sResponse

DealError:
        DealError(Err.Description & " @ getWebRequest")
        Resume Next
    End Function


    ''' <summary>
    ''' Starts monitoring a device. The DA class is refused and calls made while another Monitor is
    ''' pending are queued; a sent request is tagged "Monitor:&lt;device&gt;" so ProcessResponse can
    ''' report the outcome and pass "#Next". Except for the DT class and m_AlcatelOxe, follow-up
    ''' queries are sent 250 ms apart (GetAgent for m_Realitis, otherwise GetForward then GetDnd),
    ''' and their replies are handled under QUERY.
    ''' </summary>
    Public Function Monitor(sDevice As String, sClassType As String, sUserId As String) As dbResult Implements IEquipment.Monitor
        On Error GoTo DealError
        Dim sPacket As String, sData As String

        If sClassType = "DA" Then Return New dbResult("FAILURE", "NOTAVAILABLE")

        If MonitorWaitCheck(sDevice, sClassType) Then
            Return New dbResult("PENDING")
        End If
        ' Half-second pause before every Monitor request that is actually sent, including those
        ' popped from the queue.
        Thread.Sleep(500)

        sPacket = csPack(2, NextInvokeId("Monitor:" & sDevice), m_InvokeLen)
        sPacket &= csPack(2, 71)
        If m_AlcatelOxo Then
            sData = csPack(&H7E, csPack(&HA1, ""))
        ElseIf m_Realitis Then
            sData = ""
            If Left(sDevice, 1) = "L" Then
                ' A device written "L" plus a number is sent in a separate form whose last
                ' character has that number as its code, so "L5" ends in character 5, and the GoTo
                ' skips the device wrapper used in all other cases.
                sData = csPack(48, csPack(129, ChrW(&H8) & ChrW(0) & ChrW(&H10) & ChrW(Val(Mid(sDevice, 2)))) & sData)       'Laine / ligne
                GoTo Realitis_SkipLaine
            End If
        ElseIf m_Intelbras Or m_AlcatelOxe Then
            sData = csPack(48, csPack(128, ChrW(2) & ChrW(0) & ChrW(1)) & _
                                  csPack(129, ChrW(0) & ChrW(0)) & _
                                  csPack(130, ChrW(2) & ChrW(1)) & _
                                  csPack(131, ChrW(6) & ChrW(13)) & _
                                  csPack(133, ChrW(1) & ChrW(1)) & _
                                  csPack(132, "ÿ")) & _
                                  csPack(10, ChrW(1))
        Else
            sData = csPack(48, csPack(128, ChrW(2) & ChrW(0) & ChrW(1)) & _
                                  csPack(129, ChrW(0) & ChrW(0)) & _
                                  csPack(130, ChrW(2) & ChrW(1)) & _
                                  csPack(131, ChrW(6) & ChrW(13)) & _
                                  csPack(133, ChrW(1) & ChrW(1)) & _
                                  csPack(132, ChrW(0))) & _
                                  csPack(10, ChrW(1))                                               'FLAG
        End If
        ' Every other form puts the device string in front of the variant's data.
        sData = csPack(48, csPack(128, sDevice) & sData)
Realitis_SkipLaine:
        sPacket = csPack(161, sPacket & sData)
        S5Send(sPacket)

        ' DT-class monitors stop after the monitor request itself.
        If sClassType = "DT" Then
            Return New dbResult("PENDING")
        End If

        If m_AlcatelOxe Then
            Return New dbResult("PENDING")
        ElseIf m_Realitis Then
            Thread.Sleep(250)

            sPacket = csPack(2, NextInvokeId("GetAgent:" & sDevice), m_InvokeLen)
            sPacket &= csPack(2, 12)        'Get Status
            sData = csPack(128, sDevice) & csPack(10, 5)
            sPacket = csPack(161, sPacket & csPack(48, sData))
            S5Send(sPacket)
        Else
            Thread.Sleep(250)

            sPacket = csPack(2, NextInvokeId("GetForward:" & sDevice), m_InvokeLen)
            sPacket &= csPack(2, 12)        'Get Status
            sData = csPack(128, sDevice) & csPack(10, 2)
            If m_AlcatelOxo Then sData &= csPack(126, csPack(161, ""))
            sPacket = csPack(161, sPacket & csPack(48, sData))
            S5Send(sPacket)

            Thread.Sleep(250)
            sPacket = csPack(2, NextInvokeId("GetDnd:" & sDevice), m_InvokeLen)
            sPacket &= csPack(2, 12)        'Get Status
            sData = csPack(128, sDevice) & csPack(10, 1)
            If m_AlcatelOxo Then sData &= csPack(126, csPack(161, ""))
            sPacket = csPack(161, sPacket & csPack(48, sData))
            S5Send(sPacket)
        End If

        Return New dbResult("PENDING")

DealError:
        DealError(Err.Description & " @ Monitor")
        Resume Next
    End Function

    ''' <summary>
    ''' Asks for one device's calls, refused for m_Intelbras and queued like Monitor.
    ''' "L"-plus-number devices use the same alternate form as Monitor; the reply is handled under
    ''' SNAPSHOT in ProcessResponse, which posts the call state and asks for the next queued device.
    ''' </summary>
    Public Function Snapshot(sDevice As String) As dbResult Implements IEquipment.Snapshot
        On Error GoTo DealError
        Dim sPacket As String

        If m_Intelbras Then Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

        If SnapshotWaitCheck(sDevice) Then Return New dbResult("PENDING")
        sPacket = csPack(2, NextInvokeId("Snapshot:" & sDevice), m_InvokeLen)
        sPacket &= csPack(2, 74)
        If Left(sDevice, 1) = "L" Then
            sPacket = sPacket & csPack(129, ChrW(8) & ChrW(0) & ChrW(16) & ChrW(Val(Mid(sDevice, 2))))
        Else
            sPacket = sPacket & csPack(128, sDevice)
        End If
        sPacket = csPack(161, sPacket)

        S5Send(sPacket)
        Return New dbResult("PENDING")
DealError:
        DealError(Err.Description & " @ Snapshot")
        Resume Next
    End Function

    ''' <summary>
    ''' Looks up the cross-reference id recorded for sDevice by the MONITORSTART reply and sends a
    ''' cancel for it; a device not in Monitors gives NOTHOSTED. The entry itself is removed only
    ''' when the MONITORSTOP reply arrives.
    ''' </summary>
    Public Function Unmonitor(sDevice As String, sUserId As String) As dbResult Implements IEquipment.Unmonitor
        On Error GoTo DealError

        Dim sRefId As Integer = -1
        SyncLock Monitors
            For Each xKey As KeyValuePair(Of Integer, String) In Monitors
                If xKey.Value = sDevice Then sRefId = xKey.Key : Exit For
            Next
        End SyncLock
        If sRefId = -1 Then
            Return New dbResult("FAILURE", "NOTHOSTED")
        End If

        Dim sPacket As String = csPack(2, NextInvokeId("Unmonitor:" & sDevice), 0)
        sPacket &= csPack(2, 73)
        Dim sData As String = csPack(48, csPack(85, sRefId)) 'MonitorCancel(Monitor cross ref id, )
        sPacket = csPack(161, sPacket & sData)

        S5Send(sPacket)
        Return New dbResult("PENDING")

DealError:
        DealError(Err.Description & " @ Unmonitor")
        Resume Next
    End Function

    ''' <summary>
    ''' Translates one host command into one switch request. Connection and Consultation are
    ''' "device-number" strings: "201-17" gives device "201" and number 17, and "201" alone gives
    ''' number 0. Destination and RequestId are reduced to digits, and the RequestId digits become
    ''' the request tag. Every command, handled or not, returns PENDING except PICKUP.
    ''' </summary>
    Public Function ConnectionCommand(Packet As dbPacket) As dbResult Implements IEquipment.ConnectionCommand
        On Error GoTo DealError
        Dim sHead As String, sPacket As String, sData As String, sConsData As String
        Dim iConnId As Integer
        Dim sConnId As String          'Very confusing but equipment connection (depend on momemt)
        Dim iConsId As Integer
        Dim sConsId As String
        Dim iToDynamicId As Integer
        Dim xConnection As Connection

        Dim sTel As String = DigitsOnly(Packet.Value("Destination"))
        Dim sHandle As String = DigitsOnly(Packet.Value("RequestId"))

        Dim sItem As String = Packet.Value("Connection", "")
        iConnId = Val(Mid(sItem, InStr(sItem & "-", "-") + 1))
        sConnId = Left(sItem, InStr(sItem & "-", "-") - 1)

        sItem = Packet.Value("Consultation", "")
        iConsId = Val(Mid(sItem, InStr(sItem & "-", "-") + 1))
        sConsId = Left(sItem, InStr(sItem & "-", "-") - 1)

        ' For m_AlcatelOxo and m_AlcatelOxe, a connection known locally supplies its DynamicId;
        ' when it is above 0 the commands identify the call by number and dynamic id instead of
        ' number and device.
        If m_AlcatelOxo Or m_AlcatelOxe Then
            xConnection = GetConnection(sConnId, Packet.Value("Connection", ""))
            If xConnection IsNot Nothing Then iToDynamicId = xConnection.Value("DynamicId", 0)
        End If

        Select Case UCase(Packet.Value("Command"))
            Case "RESET"
                ' RESET changes only local state: every connection of the device is cleared and
                ' reported removed, and nothing is sent to the switch.
                PostConnectionEvent(Packet.Value("Device"), "*", "CLEARED")

            Case "ANSWER"
                sHead = csPack(2, NextInvokeId(sHandle), 0)
                sHead &= csPack(2, 2)
                ' The three connection encodings used by most commands: number plus dynamic id,
                ' the device alone for m_OpenCom, or number plus device otherwise.
                If iToDynamicId > 0 Then
                    sData = csPack(130, iConnId, m_ConnLength) & csPack(131, iToDynamicId)
                Else
                    If m_OpenCom Then
                        sData = csPack(128, sConnId)
                    Else
                        sData = csPack(130, iConnId, m_ConnLength) & csPack(128, sConnId)
                    End If
                End If
                sPacket = csPack(107, sData)
                sPacket = csPack(161, sHead & sPacket)
                S5Send(sPacket)

            Case "CONFERENCECOMPLETE"
                sHead = csPack(2, NextInvokeId(sHandle), 0)
                sHead &= csPack(2, 6)
                If iToDynamicId > 0 Then
                    sConsData = csPack(130, iConsId, m_ConnLength) & csPack(131, iToDynamicId)
                    sData = csPack(130, iConnId, m_ConnLength) & csPack(131, iToDynamicId)
                Else
                    If m_OpenCom Then
                        sData = csPack(128, sConnId)
                        sConsData = csPack(128, sConnId)
                    Else
                        sConsData = csPack(130, iConsId, m_ConnLength) & csPack(128, sConnId)
                        sData = csPack(130, iConnId, m_ConnLength) & csPack(128, sConnId)
                    End If
                End If
                ' Both connections go into one container, the consultation connection first.
                sPacket = csPack(107, sConsData) & csPack(107, sData)
                sPacket = csPack(162, sPacket)                  'Conference 13/07/2010
                sPacket = csPack(161, sHead & sPacket)
                S5Send(sPacket)

            Case "DEFLECT"
                sHead = csPack(2, NextInvokeId(sHandle), 0)
                sHead &= csPack(2, 8)
                If iToDynamicId > 0 Then
                    sData = csPack(130, iConnId, m_ConnLength) & csPack(131, iToDynamicId)
                Else
                    If m_OpenCom Then
                        sData = csPack(128, sConnId)
                    Else
                        sData = csPack(130, iConnId, m_ConnLength) & csPack(128, sConnId)
                    End If
                End If
                sPacket = csPack(107, sData) & csPack(98, csPack(128, sTel))
                sPacket = csPack(48, csPack(160, sPacket))
                sPacket = csPack(161, sHead & sPacket)
                S5Send(sPacket)

            Case "HANGUP"
                sHead = csPack(2, NextInvokeId(sHandle), 0)
                sHead &= csPack(2, 5)
                If iToDynamicId > 0 Then
                    sData = csPack(130, iConnId, m_ConnLength) & csPack(131, iToDynamicId)
                Else
                    ' HANGUP has no m_OpenCom branch, so that variant also sends number plus
                    ' device.
                    sData = csPack(130, iConnId, m_ConnLength) & csPack(128, sConnId)
                End If
                sPacket = csPack(107, sData)         'ClearConnection(ConnectionId,,,)
                sPacket = csPack(161, sHead & sPacket)
                S5Send(sPacket)

            Case "HOLD"
                sHead = csPack(2, NextInvokeId(sHandle), 0)
                sHead &= csPack(2, 9)
                If iToDynamicId > 0 Then
                    sData = csPack(130, iConnId, m_ConnLength) & csPack(131, iToDynamicId)
                Else
                    If m_OpenCom Then
                        sData = csPack(128, sConnId)
                    Else
                        sData = csPack(130, iConnId, m_ConnLength) & csPack(128, sConnId)
                    End If
                End If
                sPacket = csPack(107, sData)
                sPacket = csPack(48, csPack(107, sData))
                sPacket = csPack(161, sHead & sPacket)
                S5Send(sPacket)

            Case "MAKECALL", "FEATURE"
                sHead = csPack(2, NextInvokeId(sHandle), 0)
                sHead &= csPack(2, 10)
                ' MAKECALL and FEATURE send the same request: the calling device from Device and
                ' the digits of Destination; m_AlcatelOxe adds a fixed private-data block.
                sConsData = csPack(128, Packet.Value("Device"))
                sData = csPack(&H62, csPack(128, sTel))
                If m_AlcatelOxe Then sData &= csPack(126, csPack(&HA1, csPack(48, csPack(6, "+" & ChrW(&HC) & ChrW(&H89) & ChrW(&H36) & ChrW(&H83) & ChrW(&H77)) & csPack(3, ChrW(&H0) & ChrW(&H10)))))   'private tel etu dial
                sPacket = csPack(48, sConsData & sData)
                sPacket = csPack(161, sHead & sPacket)
                S5Send(sPacket)

            Case "PICKUP"  'Pick up
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

            Case "TRANSFERCANCEL"
                sHead = csPack(2, NextInvokeId(sHandle), 0)
                sHead &= csPack(2, 13)        'InitiateTransferCall,
                If iToDynamicId > 0 Then
                    sConsData = csPack(130, iConsId, m_ConnLength) & csPack(131, iToDynamicId)
                    sData = csPack(130, iConnId, m_ConnLength) & csPack(131, iToDynamicId)
                Else
                    If m_OpenCom Then
                        sConsData = csPack(128, sConnId)
                        sData = csPack(128, sConnId)
                    Else
                        sConsData = csPack(130, iConsId, m_ConnLength) & csPack(128, sConnId)
                        sData = csPack(130, iConnId, m_ConnLength) & csPack(128, sConnId)
                    End If
                End If
                ' TRANSFERCANCEL orders the pair the other way round from CONFERENCECOMPLETE: main
                ' connection first, consultation second.
                sPacket = csPack(107, sData) & csPack(107, sConsData)
                sPacket = csPack(162, sPacket)
                sPacket = csPack(161, sHead & sPacket)
                S5Send(sPacket)

            Case "SETUPTRANSFER"
                sHead = csPack(2, NextInvokeId(sHandle), 0)
                sHead &= csPack(2, 7)
                If iToDynamicId > 0 Then
                    sData = csPack(130, iConnId, m_ConnLength) & csPack(131, iToDynamicId)
                Else
                    If m_OpenCom Then
                        sData = csPack(128, sConnId)
                    Else
                        sData = csPack(130, iConnId, m_ConnLength) & csPack(128, sConnId)
                    End If
                End If
                sPacket = csPack(107, sData) & csPack(98, csPack(128, sTel))
                sPacket = csPack(48, sPacket)
                sPacket = csPack(161, sHead & sPacket)
                S5Send(sPacket)

            Case "UNHOLD"
                sHead = csPack(2, NextInvokeId(sHandle), 0)
                sHead &= csPack(2, 14)
                If iToDynamicId > 0 Then
                    sData = csPack(130, iConnId, m_ConnLength) & csPack(131, iToDynamicId)
                Else
                    If m_OpenCom Then
                        sData = csPack(128, sConnId)
                    Else
                        sData = csPack(130, iConnId, m_ConnLength) & csPack(128, sConnId)
                    End If
                End If
                sPacket = csPack(107, sData)         'RetrieveCall(ConnectionId,)
                sPacket = csPack(161, sHead & sPacket)
                S5Send(sPacket)

            Case "SENDMESSAGE"
                sHead = csPack(2, NextInvokeId(sHandle), 0)
                sHead &= csPack(2, 274)
                sPacket = csPack(128, Packet.Value("Device")) & csPack(4, Packet.Value("Text"))
                sPacket = csPack(48, sPacket)
                sPacket = csPack(161, sHead & sPacket)
                S5Send(sPacket)

            Case "SENDDTMF"
                ' SENDDTMF uses the fixed invoke id 1 and registers no request tag.
                sHead = csPack(2, 1)
                sHead &= csPack(2, 19)        'GenerateDigits,
                If iToDynamicId > 0 Then
                    sData = csPack(130, iConnId, m_ConnLength) & csPack(131, iToDynamicId)
                Else
                    If m_OpenCom Then
                        sData = csPack(128, sConnId)
                    Else
                        sData = csPack(130, iConnId, m_ConnLength) & csPack(128, sConnId)
                    End If
                End If
                sPacket = csPack(107, sData) & csPack(22, Packet.Value("DTMF"))   'Nb: Only works for 1 digit @ a time
                sPacket = csPack(48, sPacket)
                sPacket = csPack(161, sHead & sPacket)
                S5Send(sPacket)

            Case "TRANSFERBLIND"
                ' For m_AlcatelOxe and m_AlcatelOxo a blind transfer takes two steps: this request
                ' is tagged "BLIND:<Connection>", and when its CONSULT reply comes back
                ' ProcessResponse sends TransferComplete with the original connection and the new
                ' consultation connection.
                If m_AlcatelOxe Or m_AlcatelOxo Then
                    sHead = csPack(2, NextInvokeId("BLIND:" & Packet.Value("Connection")), 0)
                    sHead &= csPack(2, 7)        'BlindTransferCall,
                    If iToDynamicId > 0 Then
                        sData = csPack(130, iConnId, m_ConnLength) & csPack(131, iToDynamicId)
                    Else
                        If m_OpenCom Then
                            sData = csPack(128, sConnId)
                        Else
                            sData = csPack(130, iConnId, m_ConnLength) & csPack(128, sConnId)
                        End If
                    End If
                    sPacket = csPack(107, sData) & csPack(98, csPack(128, sTel))
                    sPacket = csPack(48, sPacket)
                    sPacket = csPack(161, sHead & sPacket)
                    S5Send(sPacket)
                Else
                    ' Other variants send a single request with the fixed invoke id 1, no tag, and
                    ' the destination digits placed directly after the connection.
                    sHead = csPack(2, 1)
                    sHead &= csPack(2, 50)        'CompleteTransferCall,
                    If iToDynamicId > 0 Then
                        sData = csPack(130, iConnId, m_ConnLength) & csPack(131, iToDynamicId)
                    Else
                        If m_OpenCom Then
                            sData = csPack(128, sConnId)
                        Else
                            sData = csPack(130, iConnId, m_ConnLength) & csPack(128, sConnId)
                        End If
                    End If
                    sPacket = csPack(107, sData) & csPack(128, sTel)
                    sPacket = csPack(48, sPacket)
                    sPacket = csPack(161, sHead & sPacket)
                    S5Send(sPacket)
                End If

            Case "TRANSFERCOMPLETE"
                sHead = csPack(2, NextInvokeId(sHandle), 0)
                sHead &= csPack(2, 16)        'CompleteTransferCall,
                If iToDynamicId > 0 Then
                    sConsData = csPack(130, iConsId, m_ConnLength) & csPack(131, iToDynamicId)
                    sData = csPack(130, iConnId, m_ConnLength) & csPack(131, iToDynamicId)
                Else
                    If m_OpenCom Then
                        sData = csPack(128, sConnId)
                        sConsData = csPack(128, sConnId)
                    Else
                        sConsData = csPack(130, iConsId, m_ConnLength) & csPack(128, sConnId)
                        sData = csPack(130, iConnId, m_ConnLength) & csPack(128, sConnId)
                    End If
                End If
                ' Main connection first, then the consultation.
                sPacket = csPack(107, sData) & csPack(107, sConsData)
                sPacket = csPack(162, sPacket)
                sPacket = csPack(161, sHead & sPacket)
                S5Send(sPacket)

            Case Else
                'Could be command intended for agent or supervisor
        End Select

        Return New dbResult("PENDING")

DealError:
        DealError(Err.Description & " @ ConnectionCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' CONNECTED starts the variant's login through S5Start; failure and disconnection are reported
    ''' as state DISCONNECTED and set m_Quit to end the keep-alive loop.
    ''' </summary>
    Private Sub m_Session_AsyncEvent(sEventCategory As String, sEvent As String, xPacket As dbPacket) Handles m_Session.AsyncEvent
        On Error GoTo DealError

        Select Case UCase(sEvent)
            Case "CONNECTED"
                S5Start()                           'Ic
                m_Quit = False
            Case "CONNECTIONFAILED"
                PostEquipmentInformation("Connection failed")
                PostEquipmentState("DISCONNECTED")
                m_Quit = False
                m_Quit = True ' stop thread
            Case "DISCONNECTED"
                PostEquipmentInformation("Disconnected")
                PostEquipmentState("DISCONNECTED")
                m_Quit = True ' stop thread
        End Select

        Exit Sub
DealError:
        DealError(Err.Description & " @ m_Session_AsyncEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Request results from the session are not acted on.
    ''' </summary>
    Private Sub m_Session_AsyncResponse(sRequestId As String, xResult As dbResult) Handles m_Session.AsyncResponse
        On Error GoTo DealError
        'Some return codes may be of interest
        Exit Sub
DealError:
        DealError(Err.Description & " @ m_Session_AsyncResponse")
        Resume Next
    End Sub

    ''' <summary>
    ''' Collects session bytes and splits them into messages for CstaReceived. The four
    ''' length-prefixed variants start each message with a two-byte big-endian length; the default
    ''' variant starts with byte 32, the same byte S5Send puts in front of outgoing messages, then a
    ''' command byte and a length byte. Partial messages stay in m_Buffer for the next call.
    ''' </summary>
    Private Sub m_Session_AsyncData(Bytes() As Byte) Handles m_Session.AsyncData
        On Error GoTo DealError
        Dim iX As Integer, iOffset As Integer, iCmd As Integer, iLen As Integer
        Dim arDiscard() As Byte
        Dim arPacket() As Byte
        Dim sPacket As String = ""

        ' A lone byte 80 from m_AlcatelOxo or m_AlcatelOxe is answered with a fixed session-setup
        ' packet and is not buffered; for other variants it is buffered like any data.
        If Bytes.Length = 1 AndAlso Bytes(0) = 80 Then
            If m_AlcatelOxo Then
                Dim sData As String = csPack(40, csPack(6, "SME_CSTA_PrivateData_Encoding_Type") & _
                                                                   csPack(7, "TLD") & _
                                                                   csPack(&H81, ""))
                Dim sData2 As String = csPack(40, csPack(6, "DriverVersion") & _
                                                                   csPack(7, "5.0.125.1") & _
                                                                   csPack(&H81, ""))
                Dim sData1 As String = csPack(&H80, ChrW(7) & ChrW(&H80)) & _
                                                    csPack(&HA1, csPack(6, "+" & ChrW(12) & ChrW(0) & ChrW(&H81) & ChrW(52) & ChrW(1)))
                sData2 = csPack(&H60, sData1 & csPack(167, csPack(4, "TAPI_SPI_3")) & csPack(190, sData2 & sData))
                S5Send(sData2)
                Exit Sub
            ElseIf m_AlcatelOxe Then
                Dim sHandle As String = csPack(128, ChrW(3) & ChrW(231) & ChrW(231) & ChrW(232))
                sHandle &= csPack(129, ChrW(2) & ChrW(127) & ChrW(253) & ChrW(227) & ChrW(255) & ChrW(160))
                sHandle &= csPack(131, ChrW(6) & ChrW(64))
                sHandle &= csPack(132, ChrW(3) & ChrW(240))
                sHandle = csPack(48, sHandle) & csPack(48, csPack(131, ChrW(6) & ChrW(64)))
                Dim sData2 As String = csPack(6, "+" & ChrW(12) & ChrW(0) & ChrW(129) & ChrW(90) & ChrW(129) & ChrW(72))
                sData2 = csPack(40, sData2 & csPack(160, csPack(48, csPack(3, ChrW(3) & ChrW(64)) & sHandle)))                '.Content.GetProviders12Response.Data.GetProviders12Data.CstaInfo
                Dim sData1 As String = csPack(&H80, ChrW(7) & ChrW(&H80)) & _
                                                   csPack(&HA1, csPack(6, "+" & ChrW(12) & ChrW(0) & ChrW(129) & ChrW(52)))
                sData2 = csPack(&H60, sData1 & csPack(190, sData2))                   '.Content.(GetProviders2)
                S5Send(sData2)
                Exit Sub
            End If
        End If

        ' Grows the buffer to hold the old valid bytes plus the new ones, so 5 buffered and 10
        ' arriving give 15 elements.
        ReDim Preserve m_Buffer(UBound(Bytes) + m_BufferLen)
        Bytes.CopyTo(m_Buffer, m_BufferLen)
        m_BufferLen += Bytes.Length

        ' Handles up to 50000 complete messages per call and stops when 3 bytes or fewer remain.
        For iPorcesses As Integer = 1 To 50000
            If m_BufferLen <= 3 Then
                Exit Sub
            End If

            iOffset = 0
            If m_Intelbras Or m_AlcatelOxo Or m_AlcatelOxe Or m_Realitis Then
                ' Example: 00 0C followed by 12 bytes gives length 12, data from offset 2, and as
                ' command the first data byte. A length over 4096 throws the buffer away.
                iLen = m_Buffer(0) * 256 + m_Buffer(1)
                iOffset = 2
                iCmd = m_Buffer(2)

                If iLen > 4096 Then
                    ReDim m_Buffer(0)
                    Exit Sub
                End If
            Else
                ' Skips to the first byte 32; if fewer than 3 bytes follow it, waits for more
                ' data.
                For iOffset = 0 To UBound(m_Buffer)
                    If m_Buffer(iOffset) = 32 Then Exit For
                Next
                If iOffset > UBound(m_Buffer) - 2 Then Exit Sub

                iCmd = m_Buffer(iOffset + 1)
                iLen = m_Buffer(iOffset + 2)
                iOffset += 3
                ' 129 means the real length is the next byte and 130 the next two, big-endian; 32,
                ' 1, 130, 1, 4 gives command 1, length 260 and data from offset 5.
                If iLen = 129 Then
                    iLen = m_Buffer(iOffset)
                    iOffset += 1
                ElseIf iLen = 130 Then
                    iLen = m_Buffer(iOffset) * 256 + m_Buffer(iOffset + 1)
                    iOffset += 2
                End If
                If m_BufferLen - iOffset < iLen Then
                    iLen = iLen
                End If
            End If

            'Grab the Csta message body
            ReDim arPacket(iLen - 1)
            ' Math.Min bounds the copy when the message has not fully arrived; in that case the
            ' check below returns and leaves the buffer untouched for the next call, and this copy
            ' is discarded.
            Array.Copy(m_Buffer, iOffset, arPacket, 0, Math.Min(m_Buffer.Length - iOffset, iLen))

            'Calculate remaining buffer
            If m_BufferLen - iLen - iOffset < 0 Then
                Exit Sub    'Use continuation byte
            ElseIf m_BufferLen <= 0 Or iLen = 0 Then
                ReDim arDiscard(0)
                m_BufferLen = 0
            Else
                m_BufferLen = m_BufferLen - iLen - iOffset
                ' ReDim n gives n+1 elements, so the kept array is one element longer than
                ' m_BufferLen; m_BufferLen stays the count that matters.
                ReDim arDiscard(Math.Max(0, m_BufferLen)) 'Protect against anomalies
                Array.Copy(m_Buffer, iLen + iOffset, arDiscard, 0, m_BufferLen)
            End If
            m_Buffer = arDiscard

            ' Dispatch happens after the buffer has been trimmed to the bytes that follow this
            ' message.
            CstaReceived(iCmd, arPacket)
        Next

        Exit Sub
DealError:
        DealError(Err.Description & " @ m_Session_AsyncData")
        Resume Next
    End Sub

    ''' <summary>
    ''' Adds the outer framing: the four length-prefixed variants pass the message on unchanged, and
    ''' the default variant puts byte 32 and a csPack(3, ...) wrapper round it. S2Send then adds any
    ''' length prefix.
    ''' </summary>
    Public Sub S5Send(ByVal s7 As String)
        On Error GoTo DealError

        If m_Intelbras Or m_AlcatelOxo Or m_AlcatelOxe Or m_Realitis Then
            S2Send(s7)
        Else
            S2Send(" " & csPack(3, (s7)))
        End If
        Exit Sub
DealError:
        DealError(Err.Description & " @ S5Send")
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens the switch session once TCP is connected: m_Intelbras sends a login carrying User and
    ''' Password from the configuration, m_AlcatelOxo and m_AlcatelOxe send the single character "A"
    ''' or "B", m_Realitis sends nothing, and the default variant sends byte 32 with an empty
    ''' csPack(0, "") body.
    ''' </summary>
    Public Sub S5Start()
        On Error GoTo DealError
        Dim sHead As String, sPacket As String

        If m_Intelbras Then
            sHead = csPack(6, "+" & ChrW(12) & ChrW(0) & ChrW(129) & ChrW(90) & ChrW(129) & ChrW(72))          'Application context
            sHead = csPack(128, ChrW(7) & ChrW(128)) & csPack(161, sHead) & csPack(138, ChrW(6) & ChrW(128))
            sPacket = csPack(2, 1)
            sPacket &= csPack(4, m_Config.Value("User"))
            sPacket &= csPack(4, m_Config.Value("Password"))
            sPacket = csPack(160, csPack(48, sPacket))
            sPacket = csPack(172, csPack(162, sPacket))
            sPacket = csPack(&H60, sHead & sPacket)
        Else
            If m_AlcatelOxo Then
                sPacket = "A"
            ElseIf m_AlcatelOxe Then
                sPacket = "B"
            ElseIf m_Realitis Then
                ' With nothing sent, an m_Realitis session is reported CONNECTED either by a
                ' SYSTEMLOGIN event or by the SYSTEMSTATUS reply path in ProcessCsta.
                Exit Sub
            Else
                sPacket = ""
                sPacket = " " & csPack(0, sPacket)              'g1
            End If
        End If

        S2Send(sPacket)

        Exit Sub
DealError:
        DealError(Err.Description & "  @  S5Start")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sends a fixed stop message for the default variant and m_Realitis; the other three send
    ''' nothing.
    ''' </summary>
    Public Sub S5Stop()
        On Error GoTo DealError

        If m_Intelbras Or m_AlcatelOxo Or m_AlcatelOxe Then Exit Sub
        S2Send(" " & ChrW(&H2) & ChrW(&H0))              'g1
        Exit Sub
DealError:
        DealError(Err.Description & "  @  S5Stop")
        Resume Next
    End Sub

    ''' <summary>
    ''' Puts a two-byte big-endian length in front for m_Realitis and m_Intelbras, and for
    ''' m_AlcatelOxo and m_AlcatelOxe when the packet is longer than one character, so their
    ''' single-character start codes go out bare. Example: a 300-character packet gets characters 1
    ''' and 44 in front (1*256 + 44). Every packet is logged in hex first.
    ''' </summary>
    Public Sub S2Send(ByVal Packet As String)
        On Error GoTo DealError
        Dim iLen As Integer = Len(Packet)

        If m_Realitis Or m_Intelbras OrElse ((m_AlcatelOxo Or m_AlcatelOxe) And Len(Packet) > 1) Then
            DiagnosticsOutput("Out:" & GetHex(ChrW(Int(iLen / &H100)) & ChrW(iLen Mod &H100) & Packet))
            m_Session.Send(ChrW(Int(iLen / &H100)) & ChrW(iLen Mod &H100) & Packet)
        Else
            DiagnosticsOutput("Out:" & GetHex(Packet))
            m_Session.Send(Packet)
        End If

        Exit Sub
DealError:
        DealError(Err.Description & "  @  S2Send")
        Resume Next
    End Sub


    ''' <summary>
    ''' Each byte becomes one character with the same code so ParseCsta can work on a string; the
    ''' parsed packet then goes to ProcessCsta while EventSynch is held.
    ''' </summary>
    Public Sub CstaReceived(iCmd As Integer, Bytes() As Byte)
        On Error GoTo DealError

        DiagnosticsOutput("In:" & GetHex(Bytes))

        Dim EventSb As New StringBuilder
        Dim xPacket As dbPacket
        For iX As Integer = 0 To UBound(Bytes)
            EventSb.Append(ChrW(Bytes(iX)))
        Next

        xPacket = ParseCsta(iCmd, EventSb.ToString)
        DiagnosticsOutput(xPacket.DebugOutput)

        'Events need to be synced, otherwise conference will be dropped on a clearconnection event before the conferenced event has been processed
        SyncLock EventSynch
            ProcessCsta(xPacket)
        End SyncLock

        Exit Sub
DealError:
        DealError(Err.Description & "  @  Bytes")
        Resume Next
    End Sub

    ''' <summary>
    ''' Turns one parsed switch message into host events. It cleans the numbers, finds the device
    ''' from the monitor cross-reference, then acts per event type; cases that do not exit fall out
    ''' of the Select to the common code at EventTypeSet, which posts a connection event for
    ''' "device-connectionId" or, without a connection id, a device event. Replies go to
    ''' ProcessResponse.
    ''' </summary>
    Public Sub ProcessCsta(ByVal Packet As dbPacket)
        On Error GoTo DealError

        Dim Vars As dbPacket = New dbPacket("Packet")
        Dim bFound As Boolean = False
        Dim iMonitor As Integer
        Dim sDevice As String, sTrunk As String

        Dim sConnId As String = CStr(Packet.Value("ConnectionId"))
        Dim sTel As String = ""
        Dim sEvent As String = UCase(Packet.Value("Event"))

        Vars.Value("CallerTel") = Packet.Value("CallerTel")
        Vars.Value("CalledTel") = Packet.Value("CalledTel")

        iMonitor = Packet.Value("Monitor", -1)
        sTrunk = Packet.Value("CallerTel")
        ' "****" as caller means no number and becomes empty. With prefix removal on, a leading
        ' TrunkAccess is cut off: with TrunkAccess "0", caller "0612" becomes "612".
        If sTrunk = "****" Then sTrunk = ""
        If m_RemoveTrunkIn Then If Left(sTrunk, Len(TrunkAccess)) = TrunkAccess Then sTrunk = Mid(sTrunk, Len(TrunkAccess) + 1)
        Vars.Value("CallerTel") = sTrunk
        sTrunk = Packet.Value("CalledTel")
        If m_RemoveTrunkOut Then If Left(sTrunk, Len(TrunkAccess)) = TrunkAccess Then sTrunk = Mid(sTrunk, Len(TrunkAccess) + 1)
        Vars.Value("CalledTel") = sTrunk

        SyncLock Monitors
            ' A monitor id not in Monitors leaves sDevice unset, which counts as an empty device
            ' later, so no connection event is posted for it.
            If Monitors.ContainsKey(iMonitor) Then sDevice = Monitors(iMonitor)
        End SyncLock

        ' These three variants may carry the event name under AEvent instead of Event.
        If (m_AlcatelOxo Or m_AlcatelOxe Or m_Realitis) AndAlso Len(sEvent) = 0 Then sEvent = Packet.Value("AEvent", "")
        ' m_AlcatelOxo private data fills the Private values and Trunk in Vars before the event
        ' cases run.
        If m_AlcatelOxo AndAlso Packet.HasValue("PrivateValue") Then ProcessPrivate(Packet.Value("PrivateValue"), Vars)

        Select Case sEvent 'event type
            Case "RESPONSE"
                ProcessResponse(Packet)
                Exit Sub
            Case "SYSTEMLOGIN"
                PostEquipmentInformation("Connected")
                If m_AlcatelOxo Then
                ElseIf m_AlcatelOxe Then
                    PostEquipmentInformation("Model: " & Packet.Value("28.Id"))
                    PostEquipmentInformation("Version: " & Packet.Value("28.28.Tel"))
                ElseIf m_OpenCom Then
                    PostEquipmentInformation("Model: " & Packet.Value("rose2"))
                    PostEquipmentInformation("Version: " & Packet.Value("rose3"))
                Else
                    PostEquipmentInformation("Model: " & Packet.Value("Rose2"))
                    PostEquipmentInformation("Version: " & Packet.Value("Rose3"))
                End If
                PostEquipmentState("CONNECTED")
                Exit Sub
            Case "SYSTEMLOGOUT"
                PostEquipmentInformation("Disconnected")
                PostEquipmentState("DISCONNECTED")
                PostEquipmentEvent("Update", Vars)
                Exit Sub
            ' An empty Case leaves the Select, so the message continues to the common posting
            ' code.
            Case "SYSTEMSTATUS"
            Case "CONFERENCED"
                GoTo EventTypeSet
            Case "CLEARED"
                ' bFound makes the common code post even when SubjectTel names another device.
                bFound = True
            Case "RINGING"
                ' When the ringing subject is another device, the monitored device is the caller,
                ' so the event is reported as RINGBACK.
                If sDevice <> Packet.Value("SubjectTel", sDevice) Then sEvent = "RINGBACK" : bFound = True
            Case "DIVERTED"
                ' DIVERTED is posted as CLEARED but, with bFound left False, only when it names
                ' this device.
                sEvent = "CLEARED"
            Case "CONNECTED"
                ' For called number "*0#" the numbers are swapped, the connection's own number
                ' becomes the caller, and the existing connection is cleared first, so the common
                ' code then posts CONNECTED under the same id as a newly created connection.
                If Packet.Value("CalledTel") = "*0#" Then
                    sTel = Packet.Value("ConnectionTel")
                    If m_RemoveTrunkOut Then
                        If Left(sTel, Len(TrunkAccess)) = TrunkAccess Then
                            sTel = Mid(sTel, Len(TrunkAccess) + 1)
                        End If
                    End If
                    Vars.Value("CalledTel") = Vars.Value("CallerTel")
                    Vars.Value("CallerTel") = sTel
                    PostConnectionEvent(sDevice, sDevice & "-" & sConnId, "CLEARED")
                ElseIf Vars.Value("CallerTel") = Vars.Value("CalledTel") Then
                    ' When caller and called are equal, a caller equal to the monitored device is
                    ' blanked.
                    If Vars.Value("CallerTel") = sDevice Then Vars.Value("CallerTel") = ""
                End If
                bFound = True
            Case "DISCONNECTED", "HELD"    'clearcall
            Case "NETWORK"
                ' Naming the monitored device as subject lets NETWORK pass the subject check
                ' below.
                Packet.Value("SubjectTel") = sDevice
            Case "DIALING"
            Case "QUEUED"
                sEvent = "RINGING"
                Vars.Value("Cause") = "Queued"
            Case "RETRIEVED"
                sEvent = "CONNECTED"       'Not really in the php logs
                Vars.Value("Cause") = "Retrieved"
            Case "DIALTONE"
                Vars.Value("CallerTel") = sDevice
            Case "TRANSFERRED"
                'NB: Source connection will be not be raised as either the endpoint or the intermediary connection is the source
                If m_AlcatelOxo Or m_AlcatelOxe Then        'NB: If both alcatels then we wouldn't be here, these are defined differently for Alcatel
                    ' The role comes from which subject the monitored device matches: the
                    ' transferring device (SubjectTel) clears both its connections, the second one
                    ' a second later through Delay; the transferred-to device (SubjectTel2) clears
                    ' its old connection and posts the new one with the calls' numbers; any other
                    ' device has its connection renamed to the new id through PreviousConnection.
                    If sDevice = Packet.Value("SubjectTel", "x") Then
                        'Primary endpoint transferring device
                        PostConnectionEvent(sDevice, sDevice & "-" & Packet.Value("ConnectionId2"), "CLEARED")
                        Vars.Value("Delay") = "1000"
                        PostConnectionEvent(sDevice, sDevice & "-" & sConnId, "CLEARED", Vars)
                    ElseIf sDevice = Packet.Value("SubjectTel2", "x") Then
                        'y redirected to by x
                        sTel = Packet.Value("CallsTel", Packet.Value("Tel"))
                        If m_RemoveTrunkIn AndAlso Left(sTel, Len(TrunkAccess)) = TrunkAccess Then sTel = Mid(sTel, Len(TrunkAccess) + 1)
                        Vars.Value("CalledTel") = sTel
                        sTel = Packet.Value("CallsTel2", Packet.Value("Tel2"))
                        If m_RemoveTrunkIn AndAlso Left(sTel, Len(TrunkAccess)) = TrunkAccess Then sTel = Mid(sTel, Len(TrunkAccess) + 1)
                        Vars.Value("CallerTel") = sTel
                        PostConnectionEvent(sDevice, sDevice & "-" & sConnId, "CLEARED")
                        Vars.Value("DynamicId") = Packet.Value("ConnectionDynamicId")
                        ' The new connection id is CallsConnectionId2, else ConnectionId2, else
                        ' the current id.
                        sConnId = Packet.Value("CallsConnectionId2", Packet.Value("ConnectionId2", sConnId))
                        Vars.Value("Call") = IIf(m_AlcatelOxo, Vars.Value("Trunk"), sConnId)
                        PostConnectionEvent(sDevice, sDevice & "-" & sConnId, UCase(Packet.Value("ConnectionState", "UPDATE")), Vars)
                    Else
                        'Already connected connection being redirected by x
                        sTel = Packet.Value("SubjectTel2")
                        If m_RemoveTrunkIn Then
                            If Left(sTel, Len(TrunkAccess)) = TrunkAccess Then
                                sTel = Mid(sTel, Len(TrunkAccess) + 1)
                            End If
                        End If
                        Vars.Value("DynamicId") = Packet.Value("ConnectionDynamicId")
                        Vars.Value("PreviousConnection") = sDevice & "-" & sConnId      'For locating on dynamic id, when connection different but guid is the same
                        sConnId = Packet.Value("CallsConnectionId2", Packet.Value("ConnectionId2", sConnId))
                        Vars.Value("Call") = IIf(m_AlcatelOxo, Vars.Value("Trunk"), sConnId)
                        PostConnectionEvent(sDevice, sDevice & "-" & sConnId, UCase(Packet.Value("ConnectionState", "UPDATE")), Vars)
                    End If
                    Exit Sub
                End If

                ' Same three roles for the other variants: the transferring device clears the
                ' second connection (ConnectionId2) with Vars and then the primary one; the other
                ' two parties re-address their connection to the id under 6C.ConnectionId through
                ' PreviousConnection and post it CONNECTED.
                If sDevice = Packet.Value("SubjectTel", "x") Then
                    If m_Realitis Then
                        Dim Conn As Connection = GetConnection(sDevice, sDevice & "-" & sConnId)
                        If Conn IsNot Nothing Then
                            'Save connectionid2 / device pair for locating later on
                            m_TransferData.Value("c" & Packet.Value("ConnectionId2")) = Conn.Value("CallerTel")
                        End If
                    End If
                    PostConnectionEvent(sDevice, sDevice & "-" & Packet.Value("ConnectionId2"), "CLEARED", Vars)
                    PostConnectionEvent(sDevice, sDevice & "-" & sConnId, "CLEARED")

                ElseIf sDevice = Packet.Value("SubjectTel2", "x") Then
                    Vars.Value("PreviousConnection") = sDevice & "-" & sConnId      'For locating on dynamic id, when connection different but guid is the same
                    sTel = Packet.Value("SubjectTel2")
                    If m_Realitis Then
                        ' Takes the caller saved by the transferring side's event under this
                        ' connection id and blanks the entry; when nothing was saved, SubjectTel2
                        ' is kept.
                        sTel = m_TransferData.Value("c" & sConnId, sTel)              'When caller is external need to locate connection # via other means
                        m_TransferData.Value("c" & sConnId) = ""
                    End If
                    sConnId = Packet.Value("6C.ConnectionId")                 'The redirected connection
                    Vars.Value("Call") = sConnId
                    If m_RemoveTrunkIn Then
                        If Left(sTel, Len(TrunkAccess)) = TrunkAccess Then sTel = Mid(sTel, Len(TrunkAccess) + 1)
                    End If
                    Vars.Value("CallerTel") = sTel
                    Vars.Value("CalledTel") = Packet.Value("Subject", Packet.Value("ConnectionTel"))
                    Vars.Value("DynamicId") = Packet.Value("ConnectionDynamicId")
                    PostConnectionEvent(sDevice, sDevice & "-" & sConnId, "CONNECTED", Vars)

                Else
                    Vars.Value("PreviousConnection") = sDevice & "-" & sConnId      'For locating on dynamic id, when connection different but guid is the same
                    sConnId = Packet.Value("6C.ConnectionId")                 'The redirected connection
                    Vars.Value("Call") = sConnId
                    sTel = Packet.Value("SubjectTel2")
                    If m_RemoveTrunkIn Then
                        If Left(sTel, Len(TrunkAccess)) = TrunkAccess Then sTel = Mid(sTel, Len(TrunkAccess) + 1)
                    End If
                    Vars.Value("CallerTel") = sTel
                    Vars.Value("CalledTel") = Packet.Value("Subject", Packet.Value("ConnectionTel"))
                    Vars.Value("DynamicId") = Packet.Value("ConnectionDynamicId")
                    PostConnectionEvent(sDevice, sDevice & "-" & sConnId, "CONNECTED", Vars)
                End If
                Exit Sub
            Case "CALLINFO"
                Exit Sub
            ' INSERVICE and OUTSERVICE post the device state and then also continue to the common
            ' posting code.
            Case "INSERVICE"
                PostDeviceEvent("Update", sDevice, New dbValues("State=ONLINE"))
            Case "OUTSERVICE"
                PostDeviceEvent("Update", sDevice, New dbValues("State=OFFLINE"))
            Case "IGNORE"
                Exit Sub
            Case "DIRECTORY"
                ' Only a directory record with this definition and value is used, and one carrying
                ' a monitor id is ignored. The short name is 16 characters from position 94 and
                ' the name 25 characters from position 119 of the private value, trimmed with
                ' Common.ZTrim; a Directory event with that one extension is posted only when
                ' AutoCreate is true.
                If Packet.Value("Definition") = "2b 0c 89 36 8b 5b" And Packet.Value("Value") = ChrW(3) & ChrW(232) Then
                    If Val(Packet.Value("Monitor")) Then Exit Sub   'NB: Shouldn't happen
                    Dim sText As String = Packet.Value("PrivateValue")
                    Dim sShortName As String = Common.ZTrim(Mid(sText, 94, 16))
                    Dim sName As String = Common.ZTrim(Mid(sText, 119, 25))
                    If IsTrue(m_Config.Value("AutoCreate")) And Len(sShortName) > 0 Then
                        Dim xDirectory As New dbPacket("Directory")
                        Dim xExts As dbPacket = xDirectory.SubPacket("Extensions", True)
                        Dim xPacket As New dbPacket("Extension")
                        xPacket.Value("ShortName") = sShortName
                        xPacket.Value("Name") = sName
                        xExts.Append(xPacket)           'xPacket becomes child
                        PostEquipmentEvent("Directory", xDirectory)
                    End If
                End If

            ' The agent defaults to the device when the message names none.
            Case "LOGGEDON"
                Dim sAgent As String = Packet.Value("Agent", sDevice)
                Dim xValues As New dbPacket
                xValues.Value("Agent") = sAgent
                xValues.Value("Group") = Packet.Value("Group")
                PostDeviceEvent("AgentLogin", sDevice, xValues)
            Case "LOGGEDOFF"
                Dim sAgent As String = Packet.Value("Agent", sDevice)
                Dim xValues As New dbPacket
                xValues.Value("Agent") = sAgent
                xValues.Value("Group") = Packet.Value("Group")
                PostDeviceEvent("AgentLogout", sDevice, xValues)
            ' READY and NOTREADY post the agent state with the agent id itself as the device.
            Case "READY"
                Dim sAgent As String = Packet.Value("Agent", sDevice)
                Dim xValues As New dbPacket
                xValues.Value("AgentState") = "AVAILABLE"
                PostDeviceEvent("Update", sAgent, xValues)
            Case "NOTREADY"
                Dim sAgent As String = Packet.Value("Agent", sDevice)
                Dim xValues As New dbPacket
                xValues.Value("AgentState") = "BREAK"
                PostDeviceEvent("Update", sAgent, xValues)

            Case Else
                ' Messages whose Function is SYSTEMSTATUS are answered with the same IncidentNo;
                ' for m_Realitis one with Monitor 2 also marks the equipment CONNECTED. Every
                ' other unknown event is dropped.
                If UCase(Packet.Value("Function")) = "SYSTEMSTATUS" Then
                    Dim sPacket As String = csPack(&HA2, _
                                            csPack(2, CInt(Packet.Value("IncidentNo"))) & _
                                            csPack(&H30, _
                                                csPack(2, 52) & _
                                                csPack(5, "") & _
                                                 ""))
                    S5Send(sPacket)
                    If m_Realitis AndAlso Val(Packet.Value("Monitor")) = 2 Then
                        PostEquipmentInformation("Connected")
                        PostEquipmentState("CONNECTED")
                    End If
                End If

                Exit Sub

        End Select

EventTypeSet:
        ' Keeps the low 12 bits of the trunk number, so 4101 (0x1005) becomes 5; PrivateTrunk wins
        ' over ConnectionMonitor when both are present.
        If m_Realitis AndAlso Packet.HasValue("ConnectionMonitor") Then Vars.Value("Trunk") = Val(Packet.Value("ConnectionMonitor")) And &HFFF    'For Tel Migration
        If m_Realitis AndAlso Packet.HasValue("PrivateTrunk") Then Vars.Value("Trunk") = Val(Packet.Value("PrivateTrunk")) And &HFFF    'For Tel Migration
        ' Events naming a different subject are dropped unless bFound is set; a missing SubjectTel
        ' defaults to the device and passes.
        If sDevice <> Packet.Value("SubjectTel", sDevice) And bFound = False Then Exit Sub

        If Len(sDevice) > 0 And Len(sConnId) > 0 And Len(sEvent) > 0 Then
            ' Call is the private trunk value for m_AlcatelOxo, otherwise the connection id.
            Vars.Value("Call") = IIf(m_AlcatelOxo, Vars.Value("Trunk"), sConnId)
            Vars.Value("DynamicId") = Packet.Value("ConnectionDynamicId")
            PostConnectionEvent(sDevice, sDevice & "-" & sConnId, sEvent, Vars)
        ElseIf Len(sDevice) > 0 Then
            PostDeviceEvent(Packet.Value("Event"), sDevice, Packet)
        End If

        Exit Sub
DealError:
        DealError(Err.Description & "  @  ProcessCsta")
        Resume Next
    End Sub

    ''' <summary>
    ''' Walks the private value as records that start with character 3 followed by a type character:
    ''' types 1 and 5 carry a length and text, both stored as Private05; type 2 carries one byte
    ''' stored as Private02; any other type carries a 16-bit big-endian number stored as "Private"
    ''' plus two hex digits. After each record it resyncs on the next character 3, and any other
    ''' first character stops the walk. Example: chr(3) chr(4) chr(0) chr(7) gives Private04 = 7 and
    ''' so Trunk "7".
    ''' </summary>
    Public Sub ProcessPrivate(sValue As String, ByRef Vars As dbPacket)
        On Error GoTo dealerror

        Do While Len(sValue) > 0
            If AscW(sValue) <> 3 Then Exit Do
            Dim iType As Integer, iLen As Integer = 2
            iType = AscW(Mid(sValue, 2, 1))
            Select Case iType
                Case 1 : iLen = AscW(Mid(sValue, 4 + 1, 1)) + 3 : Vars.Value("Private05") = Mid(sValue, 5 + 1, iLen - 3)
                Case 2 : iLen = 1 : Vars.Value("Private02") = AscW(Mid(sValue, 3, 1))
                Case 5 : iLen = AscW(Mid(sValue, 3 + 1, 1)) + 2 : Vars.Value("Private05") = Mid(sValue, 4 + 1, iLen - 2)
                Case Else : Vars.Value("Private" & Right("0" & Hex(iType), 2)) = (AscW(Mid(sValue, 2 + 1, 1)) * 256) + AscW(Mid(sValue, 3 + 1, 1))
            End Select
            sValue = Mid(sValue, iLen + 3)
            sValue = Mid(sValue, InStr(sValue & Chr(&H3), Chr(&H3)))
        Loop

        Vars.Value("Trunk") = Vars.Value("Private04") & ""

        Exit Sub
dealerror:
        DealError(Err.Description & "  @  ProcessPrivate")
        Resume Next
    End Sub

    ''' <summary>
    ''' Matches a reply to its request by invoke id and removes the tag, so a repeated id is
    ''' ignored, as is any reply without a tag. The tag is split at the first colon: "Monitor:201"
    ''' gives kind Monitor and device 201, and "BLIND:201-17" gives device "201-17". The branch
    ''' comes from Function, or from Outcome when Function is absent.
    ''' </summary>
    Public Sub ProcessResponse(ByVal Packet As dbPacket)
        On Error GoTo DealError

        Dim iInvokeId = CInt(Packet.Value("InvokeId")), sRequestId As String = ""
        SyncLock Requests
            If Requests.ContainsKey(iInvokeId) Then sRequestId = Requests(iInvokeId) : Requests.Remove(iInvokeId)
        End SyncLock
        If Len(sRequestId) = 0 Then
            Exit Sub
        End If

        Dim sDevice As String = Mid(sRequestId, InStr(sRequestId & ":", ":") + 1)
        sRequestId = Left(sRequestId, InStr(sRequestId & ":", ":") - 1)
        Dim s7Event As String

        Select Case UCase(Packet.Value("Function", Packet.Value("Outcome")))
            Case "FAILURE"
                'Nb: This is the prototype but a generic routine for handling the return codes for different commands will suffice. Just need to know the next action, depending on the hold/resume mode, ...
                Select Case UCase(sRequestId)
                    ' A failed Monitor is FAILED when the reply carries Tel and MISSING otherwise;
                    ' either way the next queued monitor is started.
                    Case "MONITOR"
                        If Packet.HasValue("Tel") Then       'invalidparameter, does not reveal reason
                            PostDeviceEvent("Update", sDevice, New dbValues("State=FAILED"))
                            PostEquipmentInformation("No resource: " & sDevice)
                        Else
                            PostDeviceEvent("Update", sDevice, New dbValues("State=MISSING"))
                            PostEquipmentInformation("No device: " & sDevice & ", Reason=" & Packet.Value("Reason"))
                        End If
                        Monitor("#Next", "", "")
                        Exit Sub
                    ' A failed Snapshot marks the device MISSING and starts the next queued
                    ' snapshot. Failures of other requests are ignored.
                    Case "SNAPSHOT"
                        PostDeviceEvent("Update", sDevice, New dbValues("State=MISSING"))
                        Snapshot("#Next")
                        Exit Sub
                End Select

            Case "MONITORSTART"
                Select Case UCase(Packet.Value("Outcome"))
                    Case "SUCCESS"
                        PostEquipmentInformation("Monitor success: " & sDevice)
                        ' The reply's Monitor value is the cross-reference id that later events
                        ' carry; an earlier entry with the same id is replaced.
                        iInvokeId = Packet.Value("Monitor", -1)
                        If iInvokeId = -1 Then Exit Sub
                        SyncLock Monitors
                            If Monitors.ContainsKey(iInvokeId) Then Monitors.Remove(iInvokeId)
                            Monitors.Add(iInvokeId, sDevice)
                        End SyncLock
                        If m_Intelbras Then
                            PostDeviceEvent("Update", sDevice, New dbValues("State=ONHOOK"))
                        Else
                            PostDeviceEvent("Update", sDevice, New dbValues("State=ONLINE"))
                        End If

                    Case Else
                        PostDeviceEvent("Update", sDevice, New dbValues("State=OFFLINE"))

                End Select
                ' Runs after success and after any other outcome, so the queue moves on either
                ' way.
                Monitor("#Next", "", "")

            Case "MONITORSTOP"                               'Unmonitor notification
                iInvokeId = Packet.Value("Monitor", -1)
                If iInvokeId = -1 Then Exit Sub
                SyncLock Monitors
                    If Monitors.ContainsKey(iInvokeId) Then
                        Monitors.Remove(iInvokeId)
                    End If
                End SyncLock
                PostDeviceEvent("Update", sDevice, New dbValues("State=OFFLINE"))       'Not sure of this

            Case "SNAPSHOT"
                ' With a connection id above 0, CallEvent picks the state of the call found: 4
                ' gives HELD, 2 RINGING, anything else CONNECTED; without one the device is
                ' ONHOOK. Any ConnectionState other than IDLE reports OFFHOOK with Connection
                ' "tel-id".
                Select Case UCase(Packet.Value("ConnectionState", "IDLE"))
                    Case "IDLE"
                        If Val(Packet.Value("ConnectionId")) > 0 Then
                            s7Event = IIf(Packet.Value("CallEvent", 0) = 4, "HELD", IIf(Packet.Value("CallEvent", 0) = 2, "RINGING", "CONNECTED"))
                            Dim Vars As New dbPacket
                            Vars.Value("Call") = IIf(m_AlcatelOxo, Packet.Value("Trunk"), Packet.Value("ConnectionId"))
                            Vars.Value("DynamicId") = Packet.Value("ConnectionDynamicId")
                            PostConnectionEvent(sDevice, sDevice & "-" & Packet.Value("ConnectionId"), s7Event, Vars)
                        Else
                            PostDeviceEvent("Update", sDevice, New dbValues("State=ONHOOK"))
                        End If
                    Case Else
                        PostDeviceEvent("Update", sDevice, New dbValues("State=OFFHOOK,Connection=" & Packet.Value("ConnectionTel") & "-" & Packet.Value("ConnectionId")))
                End Select
                Snapshot("#Next")
            Case "QUERY"
                ' Tags are compared case-sensitively with those set in Monitor: GetDnd maps
                ' Monitor to ON or OFF, GetForward reports Cause2 when Cause is ActiveMonitor and
                ' OFF otherwise, and GetAgent posts a login for "A" plus PrivateTel only when
                ' PrivateTel is not empty.
                Select Case sRequestId
                    Case "GetDnd"
                        PostDeviceEvent("Update", sDevice, New dbValues("DndState=" & IIf(IsTrue(Packet.Value("Monitor")), "ON", "OFF")))
                    Case "GetForward"
                        s7Event = IIf(Packet.Value("Cause") = "ActiveMonitor", Packet.Value("Cause2"), "OFF")
                        If Len(s7Event) = 0 Then s7Event = "OFF"
                        PostDeviceEvent("Update", sDevice, New dbValues("ForwardState=" & s7Event))
                    Case "GetAgent"
                        Dim sAgent As String = "A" & Packet.Value("PrivateTel")
                        Dim Values As New dbPacket
                        Values.Value("Agent") = sAgent
                        Values.Value("Group") = Packet.Value("Group")
                        If Len(sAgent) > 1 Then PostDeviceEvent("AgentLogin", sDevice, Values)
                End Select
            Case "CONSULT"
                If sRequestId = "BLIND" Then    'Blind transfer string call creation
                    Dim xPacket As New dbPacket
                    xPacket.Value("Command") = "TransferComplete"
                    xPacket.Value("Connection") = sDevice
                    ' Example: tag "BLIND:201-17" and reply ConnectionId 18 give Connection
                    ' "201-17" and Consultation "201-18".
                    xPacket.Value("Consultation") = Left(sDevice, InStr(sDevice & "-", "-") - 1) & "-" & Packet.Value("ConnectionId")
                    ConnectionCommand(xPacket)
                End If

            Case "ESCAPE"
                Select Case UCase(Packet.Value("PrivateData"))
                    ' Only this escape private-data identifier triggers directory parsing.
                    Case "2B 06 01 04 01 81 CC 1A" : ProcessDirectory(Packet)
                End Select

        End Select

        Exit Sub
DealError:
        DealError(Err.Description & "  @  ProcessResponse")
        Resume Next
    End Sub

    ''' <summary>
    ''' Reads up to 500 entries from the reply, the first under unsuffixed names (PrivateDirActive,
    ''' PrivateDirDevice, PrivateDirType) and the rest with 2 to 500 appended; inactive entries are
    ''' skipped, the listed types go to Trunks or are dropped, and all others become extensions. One
    ''' Directory event is posted for all of them.
    ''' </summary>
    Public Sub ProcessDirectory(Packet As dbPacket)
        On Error GoTo DealError
        Dim xPacket As dbPacket, xConn As dbPacket

        Dim xDirectory As New dbPacket("Directory")
        Dim xExts As dbPacket = xDirectory.SubPacket("Extensions", True)
        Dim xTrunks As dbPacket = xDirectory.SubPacket("Trunks", True)

        Dim iX As Integer = 0
        Do While iX < 500
            iX += 1
            xConn = New dbPacket
            If IsFalse(Packet.Value("PrivateDirActive" & IIf(iX = 1, "", iX))) Then Continue Do
            xConn.Value("ShortName") = Packet.Value("PrivateDirDevice" & IIf(iX = 1, "", iX))
            Select Case Packet.Value("PrivateDirType" & IIf(iX = 1, "", iX), 0)
                Case 4, 5, 8, 10, 12, 14, 15, 16      'Nb: Is loaded on local connectivity and include HUNTS, spurious entries
                Case 1, 2, 6, 13 : xTrunks.Append(xConn)
                Case Else : xExts.Append(xConn)
            End Select
        Loop

        PostEquipmentEvent("Directory", xDirectory)
        Exit Sub
DealError:
        DealError(Err.Description & "  @  ProcessDirectory")
        Resume Next
    End Sub

    ''' <summary>
    ''' The counter is Static per instance and rises before use, so the first id is 2; after 100 it
    ''' wraps to 1, so at most 100 ids are in use and a new tag overwrites an older one with the
    ''' same id. Only a non-empty tag is recorded, under the Requests lock.
    ''' </summary>
    Public Function NextInvokeId(Optional ByVal sRequestId As String = "") As Integer
        On Error GoTo DealError
        Static InvokeId As Integer = 1

        SyncLock Requests
            InvokeId += 1
            If InvokeId > 100 Then InvokeId = 1
            If Len(sRequestId) > 0 Then Requests(InvokeId) = sRequestId
        End SyncLock
        Return InvokeId

DealError:
        DealError(Err.Description & "  @  NextInvokeId")
        Resume Next
    End Function

    ''' <summary>
    ''' Agent commands are always refused.
    ''' </summary>
    Public Function AgentCommand(Packet As dbPacket) As dbResult Implements Interfaces.IEquipment.AgentCommand
        Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
    End Function

End Class
