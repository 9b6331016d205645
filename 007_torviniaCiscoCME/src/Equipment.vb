' Implements the host-facing equipment driver. The host calls Initialize, Connect, Monitor,
' Snapshot and the command methods, while telephony callbacks and a telnet directory session feed
' changes back through the Post…Event methods. Each notification is a dbPacket stamped with Event,
' Entity and a rolling EventNo, then raised as EquipmentEvent on a thread-pool worker or inline.
' Call state lives in the Connections table under ConnSynch, and devices live in the Devices
' dictionary keyed by address. DirSynch gates Monitor_Worker and GetDirectory until a directory
' download has finished, and a 60-second timer refreshes the directory and restarts offline or
' failed devices.
Imports System.Runtime.InteropServices
Imports UCClient.TcpSession
Imports System.IO
Imports System.Threading

Public Class Equipment
    Implements UCClient.Interfaces.IEquipment

    ''' <summary>
    ''' Element 0 stays Nothing: the index loops run from 1, and the For Each in PostConnectionEvent
    ''' skips Nothing entries. The table grows one slot at a time through ReDim Preserve, and a slot
    ''' whose Id is empty is free for reuse.
    ''' </summary>
    Public Connections(0) As Connection
    ''' <summary>
    ''' Shared sequence number for all three Post…Event methods, changed only under ConnSynch; it
    ''' counts 1 to 100000 and then wraps back to 1.
    ''' </summary>
    Dim EventNo As Integer = 0
    ''' <summary>
    ''' Lock object around the connection table and EventNo.
    ''' </summary>
    Private ConnSynch As New Object
    Protected m_Id As String = ""
    ''' <summary>
    ''' Debug level: above 0 enables diagnostics output, 3 or more writes per-device log files, and
    ''' above 4 also writes per-connection logs and raw telnet text.
    ''' </summary>
    Public m_Debug As Integer = 0
    Public m_DebugDir As String = ""
    Friend m_Config As New UCClient.dbPacket
    ''' <summary>
    ''' MonitorWait is true while one monitor request is being handled; MonitorTodo queues later
    ''' requests as "device,classtype;" entries until MonitorWaitCheck pops them with "#Next".
    ''' </summary>
    Dim MonitorWait As Boolean = False
    Dim MonitorTodo As String = ""
    ''' <summary>
    ''' Same gate as MonitorWait/MonitorTodo for snapshots, with entries of the form "device;".
    ''' </summary>
    Dim SnapshotWait As Boolean = False
    Dim SnapshotTodo As String = ""
    Dim m_Disconnect As Boolean = False
    ''' <summary>
    ''' When false, connection events are raised synchronously on the thread that called
    ''' PostConnectionEvent.
    ''' </summary>
    Dim m_EventPool As Boolean = False
    Public Event EquipmentEvent(ByVal Packet As UCClient.dbPacket) Implements UCClient.Interfaces.IEquipment.EquipmentEvent

    ''' <summary>
    ''' Keyed by device address. The dictionary itself is also the lock object for any access to it.
    ''' </summary>
    Private Devices As New Dictionary(Of String, CiscoDevice)
    ''' <summary>
    ''' Reset when a directory download starts and set once the end marker arrives, so waiters block
    ''' until fresh extension data is in m_Exts.
    ''' </summary>
    Private DirSynch As New ManualResetEvent(False)
    ''' <summary>
    ''' Used only as the lock that serialises incoming telnet text into m_Buffer.
    ''' </summary>
    Private EventSynch As New ManualResetEvent(False)
    Friend m_Ip As String = ""
    ''' <summary>
    ''' Standard telnet port, used when the configured address carries no port.
    ''' </summary>
    Friend m_Port As Integer = 23
    ''' <summary>
    ''' Minutes between timer-driven directory refreshes, read from DirectoryTimer in Connect.
    ''' </summary>
    Private m_DirCheck As Integer = 60
    ''' <summary>
    ''' Starts at DateTime.MinValue, so the first timer tick and the first GetDirectory both trigger
    ''' a fetch.
    ''' </summary>
    Private LastDir As DateTime
    ''' <summary>
    ''' Non-Nothing only while a directory download is in progress; FetchDirectory will not open a
    ''' second session.
    ''' </summary>
    Private WithEvents m_Session As UCClient.ClientTcpSession
    ''' <summary>
    ''' Parsed directory: one subpacket per phone named "Ext" plus its ShortName, holding Index,
    ''' MAC, IP, Model, User, Password and Deceased.
    ''' </summary>
    Friend m_Exts As New UCClient.dbPacket("Extensions")

    Public Sub PostEquipmentInformation(ByVal sText As String)
        ' The handler logs the error and resumes at the next statement, so a failing step is
        ' skipped rather than ending the method; every method here uses this pattern.
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ PostEquipmentInformation")
        Resume Next
Block1:

        Dim xPacket As New UCClient.dbPacket

        xPacket.Value("Values\Text") = sText

        If m_Debug > 0 Then
            Common.DiagnosticsOutput(sText)
        End If

        DebugOutput("All", "Info: " + sText)
        PostEquipmentEvent("Information", xPacket)
    End Sub
    Public Sub PostEquipmentError(ByVal sText As String)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ PostEquipmentError")
        Resume Next
Block1:

        Dim xPacket As New UCClient.dbPacket

        xPacket.Value("Values\Text") = sText
        ' Only error notifications carry Translate=1; information text is sent without it.
        xPacket.Value("Translate") = "1"

        DebugOutput("Error", sText)
        PostEquipmentEvent("Error", xPacket)
    End Sub
    Public Sub PostEquipmentState(ByVal sState As String)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ PostEquipmentState")
        Resume Next
Block1:

        Dim xPacket As New UCClient.dbPacket

        xPacket.Value("Values\State") = sState

        DebugOutput("All", "State: " + sState)
        ' A state change reaches the host as an equipment Update event whose Values\State holds
        ' the new state.
        PostEquipmentEvent("Update", xPacket)
    End Sub
    Public Sub PostEquipmentEvent(ByVal sEvent As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ PostEquipmentEvent")
        Resume Next
Block1:

        ' The packet is cloned because it is raised later on a pool thread, so the caller can keep
        ' changing its own copy.
        If Vars Is Nothing Then
            Vars = New UCClient.dbPacket
        Else
            Vars = Vars.Clone
        End If

        SyncLock ConnSynch
            ' Wraps at the top, for example 99999 becomes 100000 and 100000 becomes 1.
            EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
            Vars.Value("EventNo") = EventNo
        End SyncLock
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "EQUIPMENT"

        DebugOutput("Event", sEvent + ": " + Vars.OuterXml)

        ' Raised on a pool thread, so handlers never run on the caller's thread, and two queued
        ' events are not guaranteed to arrive in posting order.
        ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
    End Sub
    Public Sub PostDeviceEvent(ByVal sEvent As String, ByVal sDevice As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ PostDeviceEvent")
        Resume Next
Block1:

        ' Unlike PostEquipmentEvent, the caller's packet is not cloned, so EventNo, Event, Entity
        ' and Device are written into the caller's own object.
        If Vars Is Nothing Then Vars = New UCClient.dbPacket
        ' An empty device name silently drops the event.
        If Len(sDevice) = 0 Then Exit Sub

        SyncLock ConnSynch
            EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
            Vars.Value("EventNo") = EventNo
        End SyncLock
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "DEVICE"
        Vars.Value("Device") = sDevice

        DebugOutput(sDevice, sEvent + ": " + Vars.OuterXml)

        ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
    End Sub
    Public Sub PostConnectionEvent(ByVal sDevice As String, ByVal ConnId As String, ByVal sState As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ PostConnectionEvent")
        Resume Next
Block1:

        ' Both names are required; "*" is a valid value for either and is used for wildcard
        ' clearing below.
        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Exit Sub

        If Vars Is Nothing OrElse Not Vars.Valid Then
            Vars = New UCClient.dbPacket
        Else
            Vars = Vars.Clone
        End If

        ' The state becomes the event type. CLEARED becomes Remove; a leading underscore becomes a
        ' Private event with the rest in Private\State (for example "_X" gives "X"); anything else
        ' becomes Update, with State set unless it is the pseudo-state UPDATE.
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

        ' Everything up to End SyncLock reads or changes Connections. Recursive calls below
        ' re-enter the lock, which a thread that already holds a SyncLock can do.
        SyncLock ConnSynch
        Dim i As Integer
        Dim ii As Integer
        ' PreviousConnection lets a caller rename an existing entry. It holds either the old id or
        ' "#STATE", meaning the first connection on this device whose State equals STATE.
        Dim sPrevId As String = Vars.Value("PreviousConnection")

        If Len(ConnId) > 0 Then
            i = 0
            ' The scan stops at an exact id match or at a PreviousConnection match, and meanwhile
            ' records the first free slot in i. If it runs to the end, ii is UBound plus 1, which
            ' means "not found".
            For ii = 1 To UBound(Connections)
                If Connections(ii).Id = ConnId Then Exit For
                If Len(sPrevId) > 0 Then
                    ' An empty branch here means the slot matches PreviousConnection and falls
                    ' through to the rename below.
                    If Connections(ii).Id = sPrevId Then
                    ElseIf Left(sPrevId, 1) = "#" Then
                        If Connections(ii).Value("Device") = sDevice AndAlso Connections(ii).Value("State") = Mid(sPrevId, 2) Then
                        Else
                            GoTo NoPrev
                        End If
                    Else
                        GoTo NoPrev
                    End If

                    ' The matched slot takes the new id. For example, PreviousConnection
                    ' "#RINGING" on device 12 renames the first ringing call on 12 to ConnId.
                    Connections(ii).Value("Id") = ConnId
                    Exit For
                End If
NoPrev:
                ' Wildcard clear: ConnId "*" clears every live connection on sDevice, or on every
                ' device when sDevice is also "*". Each one is cleared by a recursive call, and i
                ' = -1 records that the wildcard was handled.
                If UCase(sState) = "CLEARED" Then
                    If ConnId = "*" And Len(Connections(ii).Id) > 0 Then
                        If sDevice = "*" Or Connections(ii).Value("Device") = sDevice Then
                            PostConnectionEvent(Connections(ii).Value("Device"), Connections(ii).Id, "CLEARED")
                            i = -1
                        End If
                    End If
                End If
                ' Remembers the first free slot, but only while no free slot or wildcard has been
                ' recorded yet.
                If i = 0 AndAlso Len(Connections(ii).Id) = 0 Then i = ii
            Next

            If i = -1 Then Exit Sub

            ' No existing entry. _NoCreate suppresses creation, and a bare UPDATE for an unknown
            ' call is dropped. An UPDATE carrying an unmatched PreviousConnection is instead
            ' created with the state CREATED.
            If ii > UBound(Connections) Then
                If IsTrue(Vars.Value("_NoCreate")) Then Exit Sub

                If UCase(sState) = "UPDATE" Then
                    If Len(sPrevId) = 0 Then
                        Exit Sub
                    Else
                        sState = "CREATED"
                    End If
                End If

                If i > 0 Then
                    ii = i
                Else
                    ' Grows the table by one: if UBound was 3, ii is 4 and the array becomes 0..4
                    ' with a fresh Connection at 4.
                    ReDim Preserve Connections(ii)
                    Connections(ii) = New Connection
                End If

                ' DynamicId is taken from the caller's packet only when the entry is created;
                ' later events reuse the stored value (see below).
                Connections(ii).Value("DynamicId") = Vars.Value("DynamicId")
                Connections(ii).Value("Id") = ConnId
                Connections(ii).Value("Start") = Now
                Connections(ii).Value("Device") = sDevice
                Connections(ii).Created = Now
            End If
        End If


        ' A HIDDEN connection ignores everything except the exact state CLEARED.
        If sState <> "CLEARED" AndAlso Connections(ii).Value("State") = "HIDDEN" Then
            Exit Sub
        End If

        ' Dialled digits build up in DialedDigits while the call is not CONNECTED, or always with
        ' Force. No event is raised here; SendDialedDigit reports the number after a pause.
        If UCase(sState) = "DIALEDDIGIT" Then
            Dim bForce As Boolean = IsTrue(Vars.Value("Force"))
            If bForce Or UCase(Connections(ii).Value("State")) <> "CONNECTED" Then
                Connections(ii).Value("DialedDigits") &= Vars.Value("Digit")
                Connections(ii).Value("_DigitXfer") = "1"
            End If

            ThreadPool.QueueUserWorkItem(AddressOf SendDialedDigit, Connections(ii))
            Exit Sub
        End If

        ' ACTIVE is reported as UPDATE. Every other CONNECTED call on the same device is moved to
        ' HELDXFER by recursion, and if this call was HELD or HELDXFER its State is set to
        ' CONNECTED for the merge below.
        If UCase(sState) = "ACTIVE" Then
            sState = "UPDATE"
            Vars.Value("State") = sState
            Dim xConn As Connection

            For Each xConn In Connections
                If xConn Is Nothing Then
                ElseIf xConn.Value("Device") = sDevice And _
                        xConn.Value("State") = "CONNECTED" And _
                        xConn.Id <> ConnId Then
                    PostConnectionEvent(sDevice, xConn.Id, "HELDXFER")
                ElseIf xConn.Value("Device") = sDevice And _
                        (xConn.Value("State") = "HELD" Or xConn.Value("State") = "HELDXFER") And _
                        xConn.Id = ConnId Then
                    Vars.Value("State") = "CONNECTED"
                End If
            Next
        ElseIf UCase(sState) = "CONNECTED" Then
            ' On answer, buffered digits become CalledTel and the buffer is emptied, so a later
            ' call on the slot starts clean.
            Dim DialedTel As String = Connections(ii).Value("DialedDigits")

            If Len(DialedTel) > 0 Then
                Vars.Value("CalledTel") = DialedTel
                Connections(ii).Value("DialedDigits") = ""
            End If
        End If

        ' The packet is keyed by Device and Connection rather than Id, and it carries the stored
        ' DynamicId, so the host sees the id assigned at creation.
        Vars.Value("Id") = ""
        Vars.Value("Device") = sDevice
        Vars.Value("DynamicId") = Connections(ii).Value("DynamicId")

        Connections(ii).Merge(Vars)

        ' A real state (non-empty and not UPDATE) is stored on the connection; otherwise the
        ' packet reports the stored state. For example, a call-info UPDATE on a ringing call goes
        ' out with State RINGING.
        If Len(sState) > 0 And Not UCase(sState) = "UPDATE" Then
            Connections(ii).Value("State") = sState
        Else
            Vars.Value("State") = Connections(ii).Value("State")
        End If

        ' CLEARED frees the slot by replacing it with an empty Connection. HIDDEN stays in the
        ' table but is announced to the host as a Remove.
        If UCase(sState) = "CLEARED" Then
            Connections(ii) = New Connection
        ElseIf UCase(sState) = "HIDDEN" Then
            Vars.Value("Event") = "Remove"
        End If

        ' Numbered while ConnSynch is still held, so it shares the single sequence with the other
        ' Post methods.
        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Entity") = "CONNECTION"
        Vars.Value("Connection") = ConnId
        End SyncLock

        ' Per-connection trace above debug level 4. The characters / : * < > become "_", so "12-7"
        ' is logged to Conn12-7.txt.
        If m_Debug > 4 And ConnId <> "*" Then
            My.Computer.FileSystem.WriteAllText(m_DebugDir + "Conn" + Replace(Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_"), "*", "_"), "<", "_"), ">", "_") + ".txt", Now.ToLongTimeString + "." + CStr(Now.Millisecond) + ": " + Vars.OuterXml + vbCrLf, True)
        End If

        ' DontSend updates the table but raises nothing.
        If IsTrue(Vars.Value("DontSend")) Then
            Exit Sub
        End If

        ' Delay is in milliseconds; RaiseDelayEvent sleeps that long on a pool thread before
        ' raising.
        If Val(Vars.Value("Delay")) > 0 Then
            ThreadPool.QueueUserWorkItem(AddressOf RaiseDelayEvent, Vars)
            Exit Sub
        End If

        If m_EventPool Then
            ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Else
            RaisePoolEvent(Vars)
        End If
    End Sub
    ''' <summary>
    ''' With ConnId "#STATE" (and a device not starting with "#") it returns the first live
    ''' connection on sDevice in that state; otherwise it needs an exact id match. It returns
    ''' Nothing for empty arguments or no match.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal ConnId As String) As Connection
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ GetConnection")
        Resume Next
Block1:

        If Len(sDevice) = 0 OrElse Len(ConnId) = 0 Then Return Nothing

        For i = 1 To UBound(Connections)
            If Connections(i) Is Nothing Then Continue For
            If Len(Connections(i).Id) = 0 Then Continue For
            If Connections(i).Value("Device") <> sDevice Then Continue For

            If Left(ConnId, 1) = "#" AndAlso Left(sDevice, 1) <> "#" Then
                If Connections(i).Value("State") = Mid(ConnId, 2) Then
                    Return Connections(i)
                End If
            Else
                If Connections(i).Id = ConnId Then Return Connections(i)
            End If
        Next

        Return Nothing

    End Function
    ''' <summary>
    ''' Matches a live connection on sDevice whose Id has a leading numeric value, as read by Val,
    ''' equal to hDevice. A zero handle returns Nothing.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal hDevice As UInt32) As Connection
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ GetConnection")
        Resume Next
Block1:

        If Len(sDevice) = 0 OrElse hDevice = 0 Then Return Nothing

        For i = 1 To UBound(Connections)
            If Connections(i) Is Nothing Then Continue For
            If Len(Connections(i).Id) = 0 Then Continue For
            If Connections(i).Value("Device") <> sDevice Then Continue For

            If Val(Connections(i).Id & "") = hDevice Then Return Connections(i)
        Next

        Return Nothing

    End Function
    ''' <summary>
    ''' WaitCallback target; state must be the dbPacket to raise.
    ''' </summary>
    Public Sub RaisePoolEvent(ByVal state As Object)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + "  @  RaisePoolEvent")
        Resume Next
Block1:
        Dim Vars As UCClient.dbPacket = CType(state, UCClient.dbPacket)
        RaiseEvent EquipmentEvent(Vars)
    End Sub
    Public Sub RaiseDelayEvent(ByVal state As Object)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + "  @  RaiseDelayEvent")
        Resume Next
Block1:
        Dim Vars As UCClient.dbPacket = CType(state, UCClient.dbPacket)

        ' Blocks the pool thread for Delay milliseconds.
        Threading.Thread.Sleep(Vars.Value("Delay"))

        RaiseEvent EquipmentEvent(Vars)
    End Sub
    Public Sub RaiseDelayCommand(ByVal state As Object)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + "  @  RaiseDelayCommand")
        Resume Next
Block1:

        Dim Vars As UCClient.dbPacket = CType(state, UCClient.dbPacket)

        Threading.Thread.Sleep(Vars.Value("Delay"))

        ' Runs the command only after the sleep, with the same packet.
        ConnectionCommand(Vars)
    End Sub
    Public Sub SendDialedDigit(ByVal state As Object)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + "  @  SendDialedDigit")
        Resume Next
Block1:

        Dim xConn As Connection = CType(state, Connection)
        Dim DialedTel As String = xConn.Value("DialedDigits")

        If Len(DialedTel) = 0 Then Exit Sub

        ' Nothing ever sets this event, so WaitOne acts as a plain 3-second pause.
        Dim mre As New ManualResetEvent(False)

        mre.WaitOne(3000, False)

        If UCase(xConn.Value("Values\State")) = "CONNECTED" Then Exit Sub
        ' If another digit arrived during the pause, the buffer length changed, and this worker
        ' leaves the report to the worker queued for the newer digit. For example, it saved "55"
        ' but the buffer now holds "551".
        If Len(DialedTel) <> Len(xConn.Value("DialedDigits")) Then Exit Sub

        ' Re-posts the current state with CalledTel set to the digits collected so far.
        PostConnectionEvent(xConn.Value("Device"), xConn.Id, xConn.Value("State"), New UCClient.dbValues("CalledTel=" + DialedTel))
    End Sub
    ''' <summary>
    ''' Keeps 0-9, * and #. With AllowSpace it also keeps . ( ) + when the next non-blank character
    ''' is a digit, and it turns runs of spaces into one, never at the start. For example, "(01)
    ''' 23-45" gives "(01) 2345" with AllowSpace and "012345" without it.
    ''' </summary>
    Protected Function DigitsOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + "  @  basGlobal.DigitsOnly")
        Resume Next
Block1:

        Dim sPhoneDigit1 As String = ""

        Do While Len(Txt)
            If InStr("0123456789*#", Left(Txt, 1)) <> 0 Then sPhoneDigit1 = sPhoneDigit1 & Left(Txt, 1)

            ' The "x" appended to the lookahead keeps an empty remainder from counting as a digit.
            If (AllowSpace And InStr(".()+", Left(Txt, 1))) And (InStr("0123456789", Left(Trim(Mid(Txt, 2, 10)) & "x", 1)) > 0) Then
                sPhoneDigit1 = sPhoneDigit1 & Left(Txt, 1)
            End If

            ' Right(" " & result) treats an empty result as ending in a space, so no leading space
            ' is ever added.
            If AllowSpace And Left(Txt, 1) = " " And Not Right(" " & sPhoneDigit1, 1) = " " Then
                sPhoneDigit1 = sPhoneDigit1 & " "
            End If

            Txt = Mid(Txt, 2)
        Loop

        Return sPhoneDigit1
    End Function
    ''' <summary>
    ''' Keeps ASCII letters in either case; AllowSpace turns runs of spaces into one, as in
    ''' DigitsOnly.
    ''' </summary>
    Protected Function AlphaOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + "  @  basGlobal.AlphaOnly")
        Resume Next
Block1:

        Dim sPhoneDigit1 As String = ""

        Do While Len(Txt) > 0
            If InStr("abcdefghijklmnopqrstuvwxyz", Left(Txt, 1), CompareMethod.Text) Then
                sPhoneDigit1 = sPhoneDigit1 & Left(Txt, 1)
            End If

            If AllowSpace And Left(Txt, 1) = " " And Not Right(" " & sPhoneDigit1, 1) = " " Then
                sPhoneDigit1 = sPhoneDigit1 & " "
            End If

            Txt = Mid(Txt, 2)
        Loop

        Return sPhoneDigit1
    End Function
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> ' The host's calls and the event thread's "#Next" share the queue
    Public Function MonitorWaitCheck(ByRef sDevice As String, ByRef sClassType As String) As Boolean
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ Equipment.MonitorWaitCheck")
        Resume Next
Block1:

        If sDevice = "#Next" Then
            sDevice = Left(MonitorTodo, InStr(MonitorTodo + ";", ";") - 1)
            MonitorTodo = Mid(MonitorTodo, InStr(MonitorTodo + ";", ";") + 1)

            sClassType = Mid(sDevice, InStr(sDevice + ",", ",") + 1)
            sDevice = Left(sDevice, InStr(sDevice + ",", ",") - 1)

            ' An empty pop means the queue is drained, so the gate reopens.
            If Len(sDevice) = 0 Then
                MonitorWait = False
                Return True
            End If
        Else
            If MonitorWait Then
                MonitorTodo &= sDevice & "," & sClassType & ";"
                Return True
            End If
        End If

        MonitorWait = True
        Return False
    End Function
    ''' <summary>
    ''' Same gate as MonitorWaitCheck for a queue of device names, but without the Synchronized
    ''' attribute.
    ''' </summary>
    Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ Equipment.SnapshotWaitCheck")
        Resume Next
Block1:

        If sDevice = "#Next" Then
            sDevice = Left(SnapshotTodo, InStr(SnapshotTodo + ";", ";") - 1)
            SnapshotTodo = Mid(SnapshotTodo, InStr(SnapshotTodo + ";", ";") + 1)

            If Len(sDevice) = 0 Then
                SnapshotWait = False
                Return True
            End If
        Else
            If SnapshotWait Then
                SnapshotTodo &= sDevice & ";"
                Return True
            End If
        End If

        SnapshotWait = True
        Return False
    End Function
    Public Sub DebugOutput(ByVal sDevice As String, ByVal sText As String)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ Equipment.DebugOutput")
        Resume Next
Block1:

        ' Level 3 or higher only; file errors below are ignored.
        If m_Debug < 3 Then Exit Sub
        On Error Resume Next

        ' One file per device under the log folder, with "/" becoming "_", "*" becoming "-", ":"
        ' becoming "." and "@" becoming "_"; "All", "Error" and "Event" are also used as names.
        Dim sFile As String = m_DebugDir + "Dev" + Replace(Replace(Replace(sDevice, "/", "_"), "*", "-"), ":", ".") + ".txt"

        sFile = Replace(sFile, "@", "_")

        ' A log over 10,000,000 bytes is deleted, and the new line starts a fresh file.
        If File.Exists(sFile) AndAlso FileLen(sFile) > 10000000 Then
            Kill(sFile)
        End If

        My.Computer.FileSystem.WriteAllText(sFile, Now.ToString + "  " + sText + vbCrLf, True)
    End Sub
    Public Property DebugMode() As Integer Implements UCClient.Interfaces.IEquipment.DebugMode
        Get
            Return m_Debug
        End Get
        Set(ByVal value As Integer)
            m_Debug = value

            ' Setting any level also fixes the log folder under the application directory and
            ' creates it if missing.
            m_DebugDir = My.Application.Info.DirectoryPath + "\Log\"
            On Error Resume Next
            If Not My.Computer.FileSystem.DirectoryExists(m_DebugDir) Then
                MkDir(m_DebugDir)
            End If
        End Set
    End Property

    Public Function Configure(ByVal Config As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Configure
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ Configure")
        Resume Next
Block1:

        Dim ConfigWindow = New frmConfig

        ' ConfigTemp is shared with the dialog; the result carries whatever it holds once the
        ' dialog closes.
        ConfigTemp = Config

        ConfigWindow.ShowDialog()
        ConfigWindow.Dispose()

        Return New UCClient.dbResult("SUCCESS", ConfigTemp)
    End Function
    Public Function Connect() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Connect
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ Connect")
        Resume Next
Block1:
        Dim sConnect As String

        ' The Ip setting is "host" or "host:port". For example, "host:2323" gives port 2323, and
        ' "host" leaves the port text empty, so Val gives 0 and 23 is used.
        sConnect = m_Config.Value("Ip", "192.168.10.1")
        m_Port = Val(Mid(sConnect, InStr(sConnect & ":", ":") + 1))
        m_Ip = Left(sConnect, InStr(sConnect & ":", ":") - 1)
        If m_Port = 0 Then m_Port = 23

        m_DirCheck = Val(m_Config.Value("DirectoryTimer", "60"))

        ' Publishes this instance globally; other code reaches m_Exts and m_Debug through
        ' gEquipment.
        gEquipment = Me
        FirstConnect = True

        PostEquipmentInformation("Connecting to " & m_Ip)

        ' Prefix that LineEvent strips from called numbers.
        m_Trunk = m_Config.Value("TrunkAccess")

        FetchDirectory()

        If Not Timer60 Is Nothing Then Timer60.Dispose()
        Timer60 = New System.Threading.Timer(AddressOf Timer60_Timer, Nothing, 60000, 60000)

        ' Only pending: the CONNECTED state is posted once the directory text has been fully
        ' received.
        Return New UCClient.dbResult("PENDING")
    End Function
    Public Sub FetchDirectory()
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ FetchDirectory")
        Resume Next
Block1:

        If Not m_Session Is Nothing Then Exit Sub

        ' Waiters on DirSynch block from here until the new download completes; the login itself
        ' happens in the session's CONNECTED event.
        DirSynch.Reset()

        m_Session = New UCClient.ClientTcpSession(m_Ip, m_Port, "Connect", UCClient.TcpSession.ClientSessionType.Persistent, False)
    End Sub

    Public Sub Timer60_Timer(ByVal state As Object)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + "  @  Timer60_Timer")
        Resume Next
Block1:
        ' The timer is paused during the tick and re-armed at the end, so ticks never overlap even
        ' though device restarts below run synchronously.
        Timer60.Change(Timeout.Infinite, Timeout.Infinite)

        ' Refreshes the directory every m_DirCheck minutes, 60 by default.
        If DateDiff(DateInterval.Minute, LastDir, Now) >= m_DirCheck Then
            LastDir = Now
            FetchDirectory()
        End If

        Dim xDev As CiscoDevice
        Dim xDevs As List(Of CiscoDevice)
        SyncLock Devices
            ' A copy is taken under the lock, so the slow restarts below do not hold Devices.
            xDevs = New List(Of CiscoDevice)(Devices.Values)
        End SyncLock
        For Each xDev In xDevs
            ' OFFLINE or UNKNOWN devices restart only if the directory lists a user for them;
            ' FAILED devices always restart. Each restart sleeps at least 10 s, so the next tick
            ' is delayed accordingly.
            If xDev.State = "OFFLINE" Or xDev.State = "UNKNOWN" Then
                If Len(gEquipment.m_Exts.Value("Ext" + xDev.Address + "\User")) > 0 Then
                    DiagnosticsOutput("RestartD", xDev.Address)
                    RestartDevice_Worker(xDev.Address)
                End If
            ElseIf xDev.State = "FAILED" Then
                DiagnosticsOutput("RestartE", xDev.Address)
                RestartDevice_Worker(xDev.Address)
            End If
        Next

        Timer60.Change(60000, 60000)
    End Sub

    Public Function Disconnect() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Disconnect
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ Disconnect")
        Resume Next
Block1:

        PostEquipmentInformation("Disconnecting")

        ' The timer goes first so no restart starts during shutdown.
        If Not Timer60 Is Nothing Then
            Timer60.Dispose()
            Timer60 = Nothing
        End If

        SyncLock Devices
            Dim xDev As CiscoDevice
            For Each xDev In Devices.Values
                xDev.Close()
            Next
        End SyncLock

        PostEquipmentInformation("Disconnected")
        PostEquipmentState("DISCONNECTED")

        If Not m_Session Is Nothing Then
            m_Session.Close()
            m_Session = Nothing
        End If

        Return New UCClient.dbResult("SUCCESS")
    End Function
    Public Function FeatureCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.FeatureCommand
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ FeatureCommand")
        Resume Next
Block1:

        If UCase(Packet.Value("Feature")) <> "USERSTATE" Then
            PostEquipmentInformation("Could not perform feature. Command not supported.")
        End If

        ' Every feature fails as not supported; USERSTATE only skips the information message.
        Return New UCClient.dbResult("FAILURE", "COMMANDNOTSUPPORTED")
    End Function
    Public Function GetProperty(ByVal sProperty As String) As Object Implements UCClient.Interfaces.IEquipment.GetProperty
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ GetProperty")
        Resume Next
Block1:

        ' Unknown names return Nothing.
        Select Case UCase(sProperty)
            Case "EXCLUSIVESTART"
                Return True
            Case "CONFIGURATION"
                Return m_Config
            Case "CAPABILITIES"
                Return New UCClient.dbPacket("Capabilities", _
                                             "Agent=No," & _
                                             "BlindTransfer=Yes," & _
                                             "ClearHold=Yes," & _
                                             "Conference=Yes," & _
                                             "Deflect=No," & _
                                             "Pickup=No," & _
                                             "VoiceMail=No," & _
                                             "Volume=No")
        End Select

        Return Nothing

    End Function

    Public Sub SetProperty(ByVal sProperty As String, ByVal oValue As Object) Implements UCClient.Interfaces.IEquipment.SetProperty
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ GetProperty")
        Resume Next
Block1:

    End Sub

    Public Function Initialize(ByVal Config As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Initialize
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ Initialize")
        Resume Next
Block1:

        ' Stores the caller's packet itself; Connect reads its settings later.
        m_Config = Config

        Return New UCClient.dbResult("SUCCESS")
    End Function
    Public Function GetDirectory() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.GetDirectory
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ GetDirectory")
        Resume Next
Block1:

        Dim Dir As New UCClient.dbPacket("Directory")
        Dim Exts As UCClient.dbPacket = Dir.SubPacket("Extensions", True)
        Dim Trunks As UCClient.dbPacket = Dir.SubPacket("Trunks", True)

        ' Downloads again if the last completed download is older than 60 s.
        If DateDiff(DateInterval.Second, LastDir, Now) > 60 Then
            FetchDirectory()
        End If

        ' Waits up to 15 s for the download; on timeout the host gets FAILURE/TIMEOUT.
        If Not DirSynch.WaitOne(15000, False) Then
            PostEquipmentInformation("Could not download directory. Command timed out.")
            Return New UCClient.dbResult("FAILURE", "TIMEOUT")
        End If

        Dim sName As String

        SyncLock Devices
            Dim xExt As UCClient.dbPacket
            For Each xExt In m_Exts.SubPackets
                ' Phones flagged deceased or unregistered are left out of the host's directory.
                If IsTrue(xExt.Value("Deceased")) Then Continue For

                Dim xInfo As New UCClient.dbPacket("Extension")

                xInfo.Value("ShortName") = xExt.Value("ShortName")

                ' The display name is the proper-cased user, or "Ext <ShortName>" when there is no
                ' user.
                sName = Proper(xExt.Value("User"))
                If Len(sName) = 0 Then sName = "Ext " & xExt.Value("ShortName")

                xInfo.Value("Name") = sName

                Exts.Append(xInfo)
            Next
        End SyncLock

        Return New UCClient.dbResult("SUCCESS", Dir)
    End Function
    Public Function Monitor(ByVal sDevice As String, ByVal sClassType As String, ByVal sUserId As String) As UCClient.dbResult _
      Implements UCClient.Interfaces.IEquipment.Monitor
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ Monitor")
        Resume Next
Block1:
        ' The host's request always runs the open on a pool thread and returns PENDING.
        Return Monitor(sDevice, sClassType, True)
    End Function
    Private Function Monitor(ByVal sDevice As String, ByVal sClassType As String, ByVal bAsync As Boolean) As UCClient.dbResult
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ Monitor")
        Resume Next
Block1:

        ' Creates the device entry on first use, so later Snapshot, Unmonitor and commands can
        ' find it.
        Dim xDevice As CiscoDevice = GetDevice(sDevice, True)

        If xDevice Is Nothing Then
            PostEquipmentInformation("Could not monitor " & sDevice)
            PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
            Return New UCClient.dbResult("FAILURE", "UNKNOWN")
        ElseIf Len(gEquipment.m_Exts.Value("Ext" + sDevice + "\User")) = 0 Then
            PostEquipmentInformation("Could not locate " & sDevice)
            xDevice.State = "OFFLINE"
            PostDeviceEvent("Update", xDevice.Address, New UCClient.dbValues("State=OFFLINE"))
            Return New UCClient.dbResult("FAILURE", "NOTAVAILABLE")
        End If

        If bAsync Then
            ThreadPool.QueueUserWorkItem(AddressOf Monitor_Worker, xDevice)
        Else
            Monitor_Worker(xDevice)
        End If

        Return New UCClient.dbResult("PENDING")
    End Function
    Public Sub Monitor_Worker(ByVal state As Object)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ Monitor_Worker")
        Resume Next
Block1:

        Dim xDevice As CiscoDevice = CType(state, CiscoDevice)
        Dim xResult As New UCClient.dbResult

        If xDevice Is Nothing Then Exit Sub

        ' Waits up to 60 s for directory data. If none arrives, the device is marked FAILED below
        ' without an open.
        If DirSynch.WaitOne(60000, False) Then
            ' Opens are serialised on mrMonitor with a 10 ms gap, so only one device opens at a
            ' time.
            SyncLock mrMonitor
                xResult = xDevice.Open
                Thread.Sleep(10)
            End SyncLock

            If xResult.Success Then
                If gEquipment.m_Debug > 2 Then
                    DiagnosticsOutput("Open addr: ", xDevice.Address)
                    ' Logs two registry values of the telephony provider's first line to help
                    ' diagnose opens.
                    DiagnosticsOutput("Open user: ", My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Cisco Systems\ccCMETSP\SetupInfo\Line1", "LineUserName", ""))
                    DiagnosticsOutput("Open ext:  ", My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Cisco Systems\ccCMETSP\SetupInfo\Line1\Configuration", "Number1", ""))
                End If
                PostEquipmentInformation("Monitor succeeded: " & xDevice.Address)
                xDevice.State = "ONLINE"
                PostDeviceEvent("Update", xDevice.Address, New UCClient.dbValues("State=ONLINE"))
                xDevice.Online = True
                Exit Sub
            End If
        End If

        PostEquipmentInformation("Monitor failed: " & xDevice.Address & " - " & xResult.ErrorText)
        xDevice.State = "FAILED"
        PostDeviceEvent("Update", xDevice.Address, New UCClient.dbValues("State=FAILED"))
        xDevice.Online = False

        ' After a failure, reports which directory fields the phone is missing.
        Dim xExt As UCClient.dbPacket = m_Exts.SubPacket("Ext" + xDevice.Address)

        If Len(xExt.Value("User")) = 0 Then PostEquipmentInformation("No user: " & xDevice.Address)
        If Len(xExt.Value("Password")) = 0 Then PostEquipmentInformation("No password: " & xDevice.Address)
        If Len(xExt.Value("MAC")) = 0 Then PostEquipmentInformation("No MAC: " & xDevice.Address)
    End Sub
    Public Function Snapshot(ByVal sDevice As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Snapshot
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ Snapshot")
        Resume Next
Block1:

        Dim xDevice As CiscoDevice = GetDevice(sDevice)

        If xDevice Is Nothing Then
            Return New UCClient.dbResult("FAILURE", "UNKNOWN")
        End If

        ThreadPool.QueueUserWorkItem(AddressOf Snapshot_Worker, xDevice)

        Return New UCClient.dbResult("PENDING")
    End Function
    Public Sub Snapshot_Worker(ByVal state As Object)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ Snapshot_Worker")
        Resume Next
Block1:

        Dim xDevice As CiscoDevice = CType(state, CiscoDevice)
        Dim xResult As UCClient.dbResult

        If xDevice Is Nothing Then Exit Sub

        xResult = xDevice.Snapshot

        ' The snapshot's State is applied only when present; otherwise the device keeps its
        ' current state.
        DiagnosticsOutput("Snapshot", xDevice.Address, xResult.DebugOutput)
        If Len(xResult.Packet.Value("State")) > 0 Then
            xDevice.State = xResult.Packet.Value("State")
            PostDeviceEvent("Update", xDevice.Address, New UCClient.dbValues("State=" & xResult.Packet.Value("State")))
        End If

    End Sub
    Public Function Unmonitor(ByVal sDevice As String, ByVal sUserId As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Unmonitor
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ Unmonitor")
        Resume Next
Block1:

        Dim xDevice As CiscoDevice = GetDevice(sDevice)

        If xDevice Is Nothing Then
            Return New UCClient.dbResult("FAILURE", "NOENTITY")
        End If

        PostEquipmentInformation("Unmonitoring " & xDevice.Address)
        ' The host sees NOMONITOR before the device is closed; the result is Close's own.
        xDevice.State = "NOMONITOR"
        PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=NOMONITOR"))

        Return xDevice.Close
    End Function
    Public Function AgentCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult _
      Implements UCClient.Interfaces.IEquipment.AgentCommand
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ AgentCommand")
        Resume Next
Block1:
        Return New UCClient.dbResult("FAILURE", "COMMANDNOTSUPPORTED")
    End Function
    Public Function ConnectionCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult _
      Implements UCClient.Interfaces.IEquipment.ConnectionCommand
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ ConnectionCommand")
        Resume Next
Block1:

        Dim xDevice = GetDevice(Packet.Value("Device"))

        If xDevice Is Nothing Then
            Return New UCClient.dbResult("FAILURE", "NOENTITY")
        End If

        ' RESET queues a full device restart and still passes the command on to the device.
        If UCase(Packet.Value("Command")) = "RESET" Then
            DiagnosticsOutput("RestartF", Packet.Value("Device"))
            ThreadPool.QueueUserWorkItem(AddressOf RestartDevice_Worker, Packet.Value("Device"))
        End If

        Dim xResult = xDevice.ConnectionCommand(Packet)

        ' When the device reports the call gone, the call is cleared locally using the numeric
        ' value of the Connection field.
        If xResult.ErrorCode = "NOTAVAILABLE" Then
            PostConnectionEvent(Packet.Value("Device"), Val(Packet.Value("Connection", "")) & "", "CLEARED")
        End If

        Return xResult
    End Function
    ''' <summary>
    ''' Looks up a device under the Devices lock. With bCreate, a missing address gets a new device
    ''' whose Address is set; otherwise the result is Nothing.
    ''' </summary>
    Public Function GetDevice(ByVal sAddr As String, Optional ByVal bCreate As Boolean = False) As CiscoDevice
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ GetDevice")
        Resume Next
Block1:

        SyncLock Devices
            If Devices.ContainsKey(sAddr) Then
                Return Devices(sAddr)
            End If

            If bCreate Then
                Dim xDevice As New CiscoDevice
                xDevice.Address = sAddr
                Devices.Add(sAddr, xDevice)
                Return xDevice
            End If
        End SyncLock

        Return Nothing
    End Function
End Class
