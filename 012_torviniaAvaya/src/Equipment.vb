' Drives a telephony switch through the TSAPI client library and republishes what it reports as
' dbPacket events through the IEquipment EquipmentEvent. Connect prepares the client files and
' starts Connect_Worker, which opens the stream and polls it. ProcessTsapi decodes each raw event:
' it matches confirmations to their requests through the invoke ids that NextInvokeId records in
' Requests, and routes monitor events through Monitors to tsapiCallEvent. Call state lives in the
' Connections array, which PostConnectionEvent maintains, numbers and publishes. Host commands
' mostly just send requests and return at once; their outcomes arrive later as events. A terminal
' session can also download the directory screen by screen into ProcessDirectory.
Imports System.Threading
Imports System.IO
Imports System.Text
Imports torviniaAvaya.Common
Imports torviniaAvaya.EquipmentGlobal
Imports UCClient
Public Class Equipment
    Implements UCClient.Interfaces.IEquipment
    Public Event EquipmentEvent(ByVal Packet As UCClient.dbPacket) Implements UCClient.Interfaces.IEquipment.EquipmentEvent
    ''' <summary>
    ''' Connection slots. Index 0 is never filled and every lookup starts at 1. The array only
    ''' grows, by ReDim Preserve in PostConnectionEvent. A slot whose Id is empty is free and is
    ''' reused before the array is grown.
    ''' </summary>
    Public Connections(0) As Connection
    ''' <summary>
    ''' Counter stamped on every posted packet as EventNo. It runs from 1 to 100000 and then wraps
    ''' back to 1.
    ''' </summary>
    Private EventNo As Integer = 0
    ''' <summary>
    ''' Guards EventNo and the Connections array. PostConnectionEvent holds it for its whole table
    ''' update, including its recursive calls, which re-enter the lock on the same thread.
    ''' </summary>
    Private ConnSynch As New Object
    Protected m_Id As String = ""
    Public m_Debug As Integer = 0
    Public m_DebugDir As String = ""
    ''' <summary>
    ''' Settings read by Connect, Connect_Worker and the directory login. Initialize replaces this
    ''' reference.
    ''' </summary>
    Friend m_Config As New dbPacket
    ''' <summary>
    ''' Serializes monitor setup. While MonitorWait is True, further Monitor requests are appended
    ''' to MonitorTodo as 'device,classtype;' and replayed one at a time through Monitor('#Next').
    ''' </summary>
    Private MonitorWait As Boolean = False
    Private MonitorTodo As String = ""
    Private MonitorSynch As New Object
    ''' <summary>
    ''' Same queueing scheme for snapshots, with entries of the form 'device;'.
    ''' </summary>
    Private SnapshotWait As Boolean = False
    Private SnapshotTodo As String = ""
    Private m_Disconnect As Boolean = False
    ''' <summary>
    ''' When False, connection events without a Delay are raised on the thread that called
    ''' PostConnectionEvent. Equipment and device events are always queued to the thread pool
    ''' whatever this holds.
    ''' </summary>
    Private m_EventPool As Boolean = False
    ''' <summary>
    ''' Publishes a free-text Information event. At any debug level above zero the text also goes to
    ''' the diagnostics output, and from level 3 it is written to the 'All' log file.
    ''' </summary>
    Public Sub PostEquipmentInformation(ByVal sText As String)
        On Error GoTo N
        Dim rPacket As New UCClient.dbPacket
        rPacket.Value("Values\Text") = sText
        If m_Debug > 0 Then Common.DiagnosticsOutput(sText)
        DebugOutput("All", "Info: " & sText)
        PostEquipmentEvent("Information", rPacket)
        Exit Sub
' Every routine in this class uses this handler pattern: the error goes to Common.DealError and
' Resume Next continues with the following statement, so no failure propagates to the caller.
N:      Common.DealError(Err.Description & " @ PostEquipmentInformation")
        Resume Next
    End Sub
    ''' <summary>
    ''' Error events carry Translate=1 besides the text and are logged to the 'Error' file from
    ''' debug level 3.
    ''' </summary>
    Public Sub PostEquipmentError(ByVal sText As String)
        On Error GoTo N
        Dim rPacket As New UCClient.dbPacket
        rPacket.Value("Values\Text") = sText
        rPacket.Value("Translate") = "1"
        DebugOutput("Error", sText)
        PostEquipmentEvent("Error", rPacket)
        Exit Sub
N:      Common.DealError(Err.Description & " @ PostEquipmentError")
        Resume Next
    End Sub
    ''' <summary>
    ''' Equipment-wide states such as CONNECTED, RESTARTING and DISCONNECTED go out as Update events
    ''' carrying Values\State.
    ''' </summary>
    Public Sub PostEquipmentState(ByVal sState As String)
        On Error GoTo N
        Dim rPacket As New dbPacket
        rPacket.Value("Values\State") = sState
        DebugOutput("All", "State: " & sState)
        PostEquipmentEvent("Update", rPacket)
        Exit Sub
N:      Common.DealError(Err.Description & " @ PostEquipmentState")
        Resume Next
    End Sub
    ''' <summary>
    ''' Stamps Event, Entity=EQUIPMENT and the next EventNo on a copy of Vars and raises it from a
    ''' thread-pool thread. The caller returns before any handler runs and may keep reusing its own
    ''' packet.
    ''' </summary>
    Public Sub PostEquipmentEvent(ByVal sEvent As String, Optional ByVal Vars As dbPacket = Nothing)
        On Error GoTo N
        If Vars Is Nothing Then
            Vars = New dbPacket
        Else
            ' Cloned so that the stamped fields never leak back into the caller's packet.
            Vars = Vars.Clone("")
        End If
        SyncLock ConnSynch
            ' Example: 99999 becomes 100000, and the next call restarts at 1.
            EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
            Vars.Value("EventNo") = EventNo
        End SyncLock
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "EQUIPMENT"
        DebugOutput("Event", sEvent & ": " & Vars.OuterXml)
        ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Exit Sub
N:      Common.DealError(Err.Description & " @ PostEquipmentEvent")
        Resume Next
    End Sub
    ''' <summary>
    ''' Unlike PostEquipmentEvent, this does not copy Vars. EventNo, Event, Entity and Device are
    ''' written into the caller's packet, and that same object goes to the pool thread, so a caller
    ''' must not alter it afterwards. An empty device name drops the event with no output.
    ''' </summary>
    Public Sub PostDeviceEvent(ByVal sEvent As String, ByVal sDevice As String, Optional ByVal Vars As dbPacket = Nothing)
        On Error GoTo N
        If Vars Is Nothing Then Vars = New dbPacket
        If Len(sDevice) = 0 Then Exit Sub
        SyncLock ConnSynch
            EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
            Vars.Value("EventNo") = EventNo
        End SyncLock
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "DEVICE"
        Vars.Value("Device") = sDevice
        DebugOutput(sDevice, sEvent & ": " & Vars.OuterXml)
        ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Exit Sub
N:      Common.DealError(Err.Description & " @ PostDeviceEvent")
        Resume Next
    End Sub
    ''' <summary>
    ''' Keeps the Connections table in step with a call-state report and raises a CONNECTION event
    ''' for it. sState picks the event: CLEARED gives Remove, and a leading underscore gives Private
    ''' with the rest as Private\State. UPDATE refreshes fields without changing the stored state;
    ''' any other value is stored as the new state. The slot is found by ConnId, by renaming the
    ''' slot named in PreviousConnection, or by taking a free or new slot. A valid Vars is copied
    ''' first.
    ''' </summary>
    Public Sub PostConnectionEvent(ByVal sDevice As String, ByVal ConnId As String, ByVal sState As String, Optional ByVal Vars As dbPacket = Nothing)
        On Error GoTo N
        ' The lock is held across the whole table update. The Exit Sub statements inside leave
        ' through SyncLock, which releases it.
        SyncLock ConnSynch
        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Exit Sub
        If Vars Is Nothing OrElse Vars.Valid = False Then Vars = New dbPacket Else Vars = Vars.Clone("")

        If UCase(sState) = "CLEARED" Then
            Vars.Value("Event") = "Remove"
        ElseIf Left(sState, 1) = "_" Then
            Vars.Value("Event") = "Private"
            Vars.Value("Private\State") = Mid(sState, 2)
        Else
            Vars.Value("Event") = "Update"
            If UCase(sState) = "UPDATE" Then
            Else
                Vars.Value("State") = sState
            End If
        End If
        Vars.Value("Device") = sDevice
        ' Locate an existing connection

        Dim lConn As Integer
        Dim i As Integer
        ' PreviousConnection lets a report take over an existing slot instead of creating one. It
        ' holds either an exact old id, or '#STATE', meaning a slot on the same device whose State
        ' equals STATE.
        Dim previousConn As String = Vars.Value("PreviousConnection")
        Dim conn As Connection
        Dim sDigits As String
        If Len(ConnId) > 0 Then
            lConn = 0
            ' On leaving the loop, i is the matching slot, or UBound+1 when nothing matched. lConn
            ' holds the first free slot, or -1 once a wildcard clear has run.
            For i = 1 To UBound(Connections)
                If Connections(i).Id = ConnId Then Exit For
                ' Update connection id
                If Len(previousConn) > 0 Then
                    ' Example: PreviousConnection '#HELD' on device 201 adopts the first slot on
                    ' 201 in state HELD and gives it the new ConnId.
                    If Connections(i).Id = previousConn Then
                    ElseIf Left(previousConn, 1) = "#" AndAlso Connections(i).Value("Device") = sDevice AndAlso Connections(i).Value("State") = Mid(previousConn, 2) Then
                    Else
                        GoTo NotUseConnection
                    End If
                    Connections(i).Value("Id") = ConnId
                    Exit For
                End If
NotUseConnection:
                ' Remove all connections
                If UCase(sState) = "CLEARED" Then
                    ' ConnId '*' with CLEARED removes every live slot on sDevice, or on all
                    ' devices when sDevice is also '*'. Each removal is its own recursive call and
                    ' emits its own Remove event; once any slot is cleared, this call ends without
                    ' an event of its own.
                    If ConnId = "*" And Len(Connections(i).Id) > 0 Then
                        If sDevice = "*" Or Connections(i).Value("Device") = sDevice Then
                            PostConnectionEvent(Connections(i).Value("Device"), Connections(i).Id, "CLEARED")
                            lConn = -1
                        End If
                    End If
                End If
                ' Remembers the first empty slot for reuse when no id matches.
                If lConn = 0 AndAlso Len(Connections(i).Id) = 0 Then lConn = i
            Next
            If lConn = -1 Then Exit Sub
            ' No slot matched. A new connection is created unless the packet carries _NoCreate, or
            ' the report is an UPDATE with no PreviousConnection, which has nothing to refresh. An
            ' UPDATE that does carry PreviousConnection is stored as CREATED.
            If i > UBound(Connections) Then
                If IsTrue(Vars.Value("_NoCreate")) Then Exit Sub
                If UCase(sState) = "UPDATE" Then
                    If Len(previousConn) = 0 Then Exit Sub
                    sState = "CREATED"
                End If
                If lConn > 0 Then
                    i = lConn
                Else
                    ' i equals the old UBound+1 here, so the array grows by exactly one and the
                    ' new slot is the last element.
                    ReDim Preserve Connections(i)
                    Connections(i) = New Connection
                End If
                Connections(i).Value("DynamicId") = Vars.Value("DynamicId")
                Connections(i).Value("Id") = ConnId
                Connections(i).Value("Start") = Now
                Connections(i).Value("Device") = sDevice
                Connections(i).Created = Now
            End If
        End If
        ' A HIDDEN connection swallows every later report except CLEARED.
        If sState <> "CLEARED" AndAlso Connections(i).Value("State") = "HIDDEN" Then Exit Sub

        ' Digits are added to the connection while it is not CONNECTED, or always when Force is
        ' set. No event is raised now; SendDialedDigit reports the digits after a quiet period.
        If UCase(sState) = "DIALEDDIGIT" Then
            If IsTrue(Vars.Value("Force")) Or UCase(Connections(i).Value("State")) <> "CONNECTED" Then
                Connections(i).Value("DialedDigits") = Connections(i).Value("DialedDigits") & Vars.Value("Digit")
                Connections(i).Value("_DigitXfer") = "1"
            End If
            ' Queued even when no digit was appended; SendDialedDigit then returns at once if the
            ' connection holds no digits.
            Threading.ThreadPool.QueueUserWorkItem(AddressOf SendDialedDigit, Connections(i))
            Exit Sub
        ElseIf UCase(sState) = "ACTIVE" Then
            ' Migrates to an Update event
            sState = "UPDATE"
            ' ACTIVE is treated as an UPDATE. Every other CONNECTED call on the same device moves
            ' to HELDXFER through a recursive call. If this call was HELD or HELDXFER, the packet
            ' sets it back to CONNECTED.
            Vars.Value("State") = sState
            ' Process held calls
            For Each conn In Connections
                ' Slot 0 is Nothing, so the enumeration must skip it.
                If conn Is Nothing Then
                ElseIf conn.Value("Device") = sDevice And conn.Value("State") = "CONNECTED" And conn.Id <> ConnId Then
                    PostConnectionEvent(sDevice, conn.Id, "HELDXFER")
                ElseIf conn.Value("Device") = sDevice And (conn.Value("State") = "HELD" Or conn.Value("State") = "HELDXFER") And conn.Id = ConnId Then
                    Vars.Value("State") = "CONNECTED"
                End If
            Next
        ElseIf UCase(sState) = "CONNECTED" Then
            ' On connect, digits collected while dialing become CalledTel and are cleared so they
            ' are not reported twice.
            sDigits = Connections(i).Value("DialedDigits")
            If Len(sDigits) > 0 Then
                Vars.Value("CalledTel") = sDigits
                Connections(i).Value("DialedDigits") = ""
            End If
        End If

        ' The packet's Id is blanked before Merge; the connection id is published as Connection
        ' instead, while Device and DynamicId are taken from the slot.
        Vars.Value("Id") = ""
        Vars.Value("Device") = sDevice
        Vars.Value("DynamicId") = Connections(i).Value("DynamicId")
        Connections(i).Merge(Vars)
        ' A real state is written to the slot. For UPDATE or an empty state, the packet reports
        ' the stored state instead, so receivers always see a current State.
        If Len(sState) > 0 And UCase(sState) <> "UPDATE" Then
            Connections(i).Value("State") = sState
        Else
            Vars.Value("State") = Connections(i).Value("State")
        End If
        ' Clearing replaces the slot with a fresh Connection whose Id is empty, so the slot
        ' becomes free for reuse. HIDDEN keeps the slot so the hidden check above keeps filtering
        ' it, but tells receivers to drop it.
        If UCase(sState) = "CLEARED" Then
            Connections(i) = New Connection
        ElseIf UCase(sState) = "HIDDEN" Then
            Vars.Value("Event") = "Remove"
        End If

        ' Numbered inside the lock, so EventNo order matches the order of table updates.
        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Entity") = "CONNECTION"
        Vars.Value("Connection") = ConnId
        End SyncLock
        ' From debug level 5, each connection also gets its own log file. Characters that are not
        ' allowed in file names are replaced by underscores.
        If m_Debug > 4 And ConnId <> "*" Then
            My.Computer.FileSystem.WriteAllText(m_DebugDir & "Conn" & Replace(Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_"), "*", "_"), "<", "_"), ">", "_") & ".txt", Now.ToLongTimeString & "." & Now.Millisecond & ": " & Vars.OuterXml & vbCrLf, True)
        End If
        ' DontSend updates the table without publishing. A Delay in milliseconds defers the raise
        ' to RaiseDelayEvent on a pool thread. Otherwise the event is raised inline unless
        ' m_EventPool is set.
        If IsTrue(Vars.Value("DontSend")) Then Exit Sub
        If Val(Vars.Value("Delay")) > 0 Then
            Threading.ThreadPool.QueueUserWorkItem(AddressOf RaiseDelayEvent, Vars)
        Else
            If m_EventPool Then
                Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
            Else
                RaisePoolEvent(Vars)
            End If
        End If
        Exit Sub
N:      Common.DealError(Err.Description & " @ PostConnectionEvent")
        Resume Next
    End Sub
    ''' <summary>
    ''' Finds a live slot on sDevice. A ConnId of '#STATE', when the device does not itself start
    ''' with '#', matches the first slot in that state rather than by id. Empty arguments or no
    ''' match return Nothing.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal ConnId As String) As Connection
        On Error GoTo N
        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Exit Function
        For i As Integer = 1 To UBound(Connections)
            If Not Connections(i) Is Nothing Then
                If Len(Connections(i).Id) = 0 Then Continue For
                If Not Connections(i).Value("Device") = sDevice Then Continue For
                If Left(ConnId, 1) = "#" AndAlso Left(sDevice, 1) <> "#" Then
                    If Connections(i).Value("State") = Mid(ConnId, 2) Then Return Connections(i)
                ElseIf Connections(i).Id = ConnId Then
                    Return Connections(i)
                End If
            End If
        Next
        Return Nothing
N:      Common.DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function
    ''' <summary>
    ''' Matches by the numeric value of the stored id. Val reads only the leading number, so for
    ''' '201-17' it yields 201. A zero handle returns Nothing.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal hDevice As UInt32) As Connection
        On Error GoTo N
        If Len(sDevice) = 0 OrElse hDevice = 0 Then Exit Function
        For i As Integer = 1 To UBound(Connections)
            If Not Connections(i) Is Nothing Then
                If Len(Connections(i).Id) = 0 Then Continue For
                If Not Connections(i).Value("Device") = sDevice Then Continue For
                If Val(Connections(i).Id & "") = hDevice Then Return Connections(i)
            End If
        Next
        Return Nothing
N:      Common.DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function
    ''' <summary>
    ''' Thread-pool callback; state must be the dbPacket to raise.
    ''' </summary>
    Public Sub RaisePoolEvent(ByVal state As Object)
        On Error GoTo N
        Dim Packet As dbPacket = state
        RaiseEvent EquipmentEvent(Packet)
        Exit Sub
N:      Common.DealError(Err.Description & "  @  RaisePoolEvent")
        Resume Next
    End Sub
    ''' <summary>
    ''' Waits Delay milliseconds on the pool thread and then raises the packet, so a deferred event
    ''' never blocks the poll loop.
    ''' </summary>
    Public Sub RaiseDelayEvent(ByVal state As Object)
        On Error GoTo N
        Dim Packet As dbPacket = state
        System.Threading.Thread.Sleep(Packet.Value("Delay"))
        RaiseEvent EquipmentEvent(Packet)
        Exit Sub
N:      Common.DealError(Err.Description & "  @  RaiseDelayEvent")
        Resume Next
    End Sub
    ''' <summary>
    ''' Same delay, but the packet is then replayed as a ConnectionCommand.
    ''' </summary>
    Public Sub RaiseDelayCommand(ByVal state As Object)
        On Error GoTo N
        Dim Packet As dbPacket = state
        System.Threading.Thread.Sleep(Packet.Value("Delay"))
        ConnectionCommand(Packet)
        Exit Sub
N:      Common.DealError(Err.Description & "  @  RaiseDelayCommand")
        Resume Next
    End Sub
    ''' <summary>
    ''' Runs on a pool thread after each dialed digit. After three seconds it reports the collected
    ''' digits as CalledTel, but only if the connection is still not connected and no further digit
    ''' has arrived. Example: with '5' and then '51' within three seconds, the first worker sees the
    ''' length change and exits, and the second posts CalledTel=51.
    ''' </summary>
    Public Sub SendDialedDigit(ByVal state As Object)
        On Error GoTo N
        Dim conn As Connection = state
        Dim sDigits As String = conn.Value("DialedDigits")
        If Len(sDigits) = 0 Then Exit Sub
        ' Nothing sets this event, so WaitOne is a plain three-second wait.
        Dim wait As New Threading.ManualResetEvent(False)
        wait.WaitOne(3000, False)
        wait.Close()
        If UCase(conn.Value("Values\State")) = "CONNECTED" Then Exit Sub
        If Len(sDigits) <> Len(conn.Value("DialedDigits")) Then Exit Sub ' Additional digit added
        ' Re-posts the stored state, so the event carries the digits without changing the state.
        PostConnectionEvent(conn.Value("Device"), conn.Id, conn.Value("State"), New dbValues("CalledTel=" & sDigits))
        Exit Sub
N:      Common.DealError(Err.Description & "  @  SendDialedDigit")
        Resume Next
    End Sub
    ''' <summary>
    ''' Keeps only 0-9, '*' and '#'. With AllowSpace it also keeps '.', '(', ')' and '+' when the
    ''' next non-blank character is a digit, and collapses runs of spaces into one, never a leading
    ''' space. Example: '(555) 123' stays '(555) 123' with AllowSpace and becomes '555123' without
    ''' it.
    ''' </summary>
    Protected Function DigitsOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo N
        Dim Res As String = ""
        While Len(Txt)
            If InStr("0123456789*#", Left(Txt, 1)) Then Res = Res & Left(Txt, 1)
            If AllowSpace And InStr(".()+", Left(Txt, 1)) And InStr("0123456789", Left(Trim(Mid(Txt, 2, 10)) & "x", 1)) > 0 Then Res = Res & Left(Txt, 1)
            If AllowSpace And Left(Txt, 1) = " " And Right(" " & Res, 1) <> " " Then Res = Res & " "
            Txt = Mid(Txt, 2)
        End While
        Return Res
N:      Common.DealError(Err.Description & "  @  basGlobal.DigitsOnly")
        Resume Next
    End Function
    ''' <summary>
    ''' Keeps the letters a-z of either case, using text comparison, with the same single-space rule
    ''' as DigitsOnly.
    ''' </summary>
    Protected Function AlphaOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo N
        Dim Res As String = ""
        While Len(Txt) > 0
            If InStr("abcdefghijklmnopqrstuvwxyz", Left(Txt, 1), CompareMethod.Text) Then Res = Res & Left(Txt, 1)
            If AllowSpace And Left(Txt, 1) = " " And Right(" " & Res, 1) <> " " Then Res = Res & " "
            Txt = Mid(Txt, 2)
        End While
        Return Res
N:      Common.DealError(Err.Description & "  @  basGlobal.AlphaOnly")
        Resume Next
    End Function
    ''' <summary>
    ''' Returns True when the caller must not issue a monitor now. The first call marks the pipeline
    ''' busy and proceeds; calls made while it is busy are queued. '#Next' pops the oldest entry
    ''' into sDevice and sClassType and proceeds with it. When the queue is empty, it clears the
    ''' busy flag and returns True. Example: queue '201,DE;202,;' yields 201 with DE and leaves
    ''' '202,;'.
    ''' </summary>
    Public Function MonitorWaitCheck(ByRef sDevice As String, ByRef sClassType As String) As Boolean
        On Error GoTo N
        SyncLock MonitorSynch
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
        End SyncLock
N:      Common.DealError(Err.Description & " @ Equipment.MonitorWaitCheck")
        Resume Next
    End Function
    ''' <summary>
    ''' Same protocol as MonitorWaitCheck for snapshots, with 'device;' entries and no lock around
    ''' the queue.
    ''' </summary>
    Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean
        On Error GoTo N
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
N:      Common.DealError(Err.Description & " @ Equipment.SnapshotWaitCheck")
        Resume Next
    End Function
    ''' <summary>
    ''' From debug level 3, appends a timestamped line to Dev&lt;device&gt;.txt in the debug folder.
    ''' A file over 10,000,000 bytes is deleted first, so each log restarts once it reaches that
    ''' size. Errors after the level check are ignored.
    ''' </summary>
    Public Sub DebugOutput(ByVal sDevice As String, ByVal sText As String)
        On Error GoTo N
        If m_Debug < 3 Then Exit Sub
        On Error Resume Next
        ' Characters that cannot appear in file names are replaced, so device names such as '*'
        ' still map to a log file.
        Dim sLogFile As String = m_DebugDir & "Dev" & Replace(Replace(Replace(sDevice, "/", "_"), "*", "-"), ":", ".") & ".txt"
        sLogFile = Replace(sLogFile, "@", "_")
        If System.IO.File.Exists(sLogFile) AndAlso FileLen(sLogFile) > 10000000 Then Kill(sLogFile)
        My.Computer.FileSystem.WriteAllText(sLogFile, Now.ToString & "  " & sText & vbCrLf, True)
        Exit Sub
N:      Common.DealError(Err.Description & " @ Equipment.DebugOutput")
        Resume Next
    End Sub
    ''' <summary>
    ''' Setting the level also sets the log folder to Log under the application directory and
    ''' creates it if it is missing.
    ''' </summary>
    Public Property DebugMode() As Integer Implements UCClient.Interfaces.IEquipment.DebugMode
        Get
            Return m_Debug
        End Get
        Set(ByVal value As Integer)
            m_Debug = value
            m_DebugDir = My.Application.Info.DirectoryPath & "\Log\"
            On Error Resume Next
            If My.Computer.FileSystem.DirectoryExists(m_DebugDir) = False Then MkDir(m_DebugDir)
        End Set
    End Property
    Private WithEvents m_DirSession As ClientTcpSession

    ''' <summary>
    ''' Shows the configuration form modally with the given packet placed in ConfigTemp. Returns
    ''' SUCCESS with whatever ConfigTemp holds after the form closes.
    ''' </summary>
    Public Function Configure(ByVal Config As dbPacket) As dbResult Implements UCClient.Interfaces.IEquipment.Configure
        On Error GoTo N
        Dim f As New frmConfig
        ConfigTemp = Config
        f.ShowDialog()
        f.Dispose()
        Return New dbResult("SUCCESS", ConfigTemp)
N:      Common.DealError(Err.Description & " @ Configure")
        Resume Next
    End Function
    ''' <summary>
    ''' Milliseconds by which a clear, and the update that replaces it, are deferred when a call's
    ''' id is taken over. Connect overwrites it from ClearDelay.
    ''' </summary>
    Dim m_ClearDelay As Integer = 1000
    ''' <summary>
    ''' Prefix added to caller numbers longer than six characters that do not already begin with it.
    ''' </summary>
    Dim m_CallerStd As String = ""
    Private Function MaskedConfig() As dbPacket
        ' Copy of the configuration without passwords, for diagnostics
        Dim Masked As dbPacket = m_Config.Clone("")
        If Len(Masked.Value("TsapiPassword") & "") > 0 Then Masked.Value("TsapiPassword") = "****"
        If Len(Masked.Value("Password") & "") > 0 Then Masked.Value("Password") = "****"
        Return Masked
    End Function
    ''' <summary>
    ''' Prepares the TSAPI client and starts the worker, returning PENDING at once; success or
    ''' failure arrives later as Information and Update events. Requests and Monitors are replaced
    ''' with empty dictionaries, so confirmations for earlier requests no longer find a tag.
    ''' </summary>
    Public Function Connect() As dbResult Implements UCClient.Interfaces.IEquipment.Connect
        On Error GoTo N
        If m_Debug > 0 Then Common.DiagnosticsOutput("Equipment start", MaskedConfig().DebugOutput)
        m_ClearDelay = m_Config.Value("ClearDelay", 1000)
        m_Trunk = m_Config.Value("TrunkAccess")
        m_CallerStd = m_Config.Value("CallerStd")
        m_Custom = m_Config.Value("Custom")
        Me.Requests = New Dictionary(Of Integer, String)
        Me.Monitors = New Dictionary(Of Integer, String)
        ' Points the client library at the application folder, where tslib.ini is written next.
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Avaya\TSAPI Client\3.1\IniDirectory", "", My.Application.Info.DirectoryPath & "\")
        Dim bytes() As Byte
        Dim fs As FileStream
        Dim strFile As String = My.Application.Info.DirectoryPath & "\tslib.ini"
        ' Lists the configured server, loopback by default, under the servers section. The file is
        ' rewritten on every connect.
        bytes = System.Text.Encoding.UTF8.GetBytes("[Telephony Servers]" & vbCrLf & m_Config.Value("TsapiServer", "127.0.0.1") & "=450")
        My.Computer.FileSystem.WriteAllBytes(strFile, bytes, False)
        ' Each client library is copied from the embedded resources into the system folder only
        ' when it is missing; an existing file is left untouched.
        strFile = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\csta32.dll"
        If Exist(strFile) = False Then
            bytes = My.Resources.Csta32
            fs = New FileStream(strFile, FileMode.OpenOrCreate)
            fs.Write(bytes, 0, bytes.Length)
            fs.Close()
        End If

        strFile = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\attprv32.dll"
        If Exist(strFile) = False Then
            bytes = My.Resources.ATTPRV32
            fs = New FileStream(strFile, FileMode.OpenOrCreate)
            fs.Write(bytes, 0, bytes.Length)
            fs.Close()
        End If

        strFile = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\aes-libeay32.dll"
        If Exist(strFile) = False Then
            bytes = My.Resources.aes_libeay32
            fs = New FileStream(strFile, FileMode.OpenOrCreate)
            fs.Write(bytes, 0, bytes.Length)
            fs.Close()
        End If

        strFile = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\aes-ssleay32.dll"
        If Exist(strFile) = False Then
            bytes = My.Resources.aes_ssleay32
            fs = New FileStream(strFile, FileMode.OpenOrCreate)
            fs.Write(bytes, 0, bytes.Length)
            fs.Close()
        End If

        ' The stream is opened and polled on a pool thread, so Connect never blocks the host.
        Threading.ThreadPool.QueueUserWorkItem(AddressOf Connect_Worker, Nothing)
        Return New dbResult("PENDING")
N:      Common.DealError(Err.Description & " @ Connect")
        Resume Next
    End Function
    ''' <summary>
    ''' Opens the TSAPI stream, starts the trunk monitor, then polls for events until Disconnect
    ''' sets m_Quit or a newer worker changes m_Generation. Every event goes to ProcessTsapi on this
    ''' thread, so events are handled one after another.
    ''' </summary>
    Public Sub Connect_Worker(ByVal state As Object)
        On Error GoTo N

        Dim Packet As New dbPacket
        DebugOutput("All", "Connect: " & MaskedConfig().OuterXml)


        ' A non-zero handle means a stream is open or opening (it is -1 during the open), so a
        ' second worker stops here. Disconnect and a failed open both reset it to 0.
        If m_hPbx Then Exit Sub
        m_DndOn = m_Config.Value("DndOn")
        m_DndOff = m_Config.Value("DndOff")
        m_Sleep = m_Config.Value("Sleep", 1)
        m_PbxIp = m_Config.Value("Ip", "192.168.0.1")
        Dim sServer As String = m_Config.Value("TsapiServer", "TSAPISVR")
        MonitorTodo = ""
        MonitorWait = False

        ' If the server already looks like a stream signature then use it as is.  Otherwise, build the signature from the server name.
        If InStr(sServer, "#") = 0 And Val(sServer) = 0 Then sServer = "AVAYA#AVAYA_ECS#CSTA#" & sServer
        ' If Stream has not been configured, set here to Server name.
        m_Ip = m_Config.Value("TsapiStream")
        If Len(m_Ip) = 0 Then m_Ip = sServer

        ' Both trunk-prefix options default to on when the settings are absent.
        If IsTrue(m_Config.Value("RemoveTrunkIn", "1")) Then m_RemoveTrunkIn = True
        If IsTrue(m_Config.Value("RemoveTrunkOut", "1")) Then m_RemoveTrunkOut = True

        ' Initialize the private data version structure.
        Dim sPass As String = "VERSION" & New String(ChrW(0), 25) & ChrW(8) & ChrW(0) & ChrW(0) & "ECS#2-9" & New String(ChrW(0), 32)

        ' Initialize CTI connection
        Dim rc As Integer
        ' Each worker takes a new generation number, and the loop below runs only while it is
        ' still current. A stale worker therefore stops even after a newer one has reset m_Quit.
        Dim iGeneration As Integer = Interlocked.Increment(m_Generation)
        m_hPbx = -1
        m_Quit = False
        PostEquipmentInformation("Connecting to TSAPI: " & m_Ip)

        ' m_hPbx is passed in and should come back as the stream handle. If it is still -1, the
        ' open failed and rc is turned into text for the host.
        rc = Tsapi.acsOpenStream(m_hPbx, 0, NextInvokeId("OpenStream"), 1, m_Ip, m_Config.Value("TsapiUser", "Administrator"), m_Config.Value("TsapiPassword", "password"), "UC Server", 1, "TS1-2", 0, 0, 0, 0, sPass)
        If m_hPbx = -1 Then
            DebugOutput("All", "Fail")
            PostEquipmentInformation("Error: " & Tsapi.tsapiGetText("ACS", rc))
            PostEquipmentState("DISCONNECTED")
            m_hPbx = 0
            Exit Sub
        End If

        ' Raw receive buffers, cleared before every poll.
        Dim Data(4000) As Byte, Priv(4036) As Byte
        Dim lDataLen As Integer, lPrivLen As Integer
        Dim i As Integer
        Dim local As Object = New Object
        ' Monitors all trunks under the tag MonTrunks. Its confirmation registers an empty device
        ' name, so monitor events for it are dropped by the device lookup in ProcessTsapi.
        rc = Tsapi.cstaMonitorDevice(m_hPbx, NextInvokeId("MonTrunks"), "T#", New String(ChrW(0), 20), 0)
        PostEquipmentInformation("Monitor trunks: " & CStr(rc))
        PostEquipmentInformation("Connected to TSAPI server")
        Dim sBuff As String, sPriv As String
        While Not m_Quit AndAlso iGeneration = m_Generation
            ' Poll for an event from TSAPI.
            Array.Clear(Data, 0, 4000)
            Array.Clear(Priv, 0, 4036)
            ' Array.Clear also wipes these two header bytes of the private-data buffer, so they
            ' are restored before each poll.
            Priv(32) = &HA0 : Priv(33) = &HF

            sBuff = ""
            sPriv = ""
            lPrivLen = 4000
            ' On rc -8 the loop runs the periodic agent check and sleeps 500 ms. Any other
            ' negative code is logged and retried after 2.5 s. A non-negative code carries an
            ' event.
            rc = Tsapi.acsGetEventPoll(m_hPbx, Data, lPrivLen, Priv, lDataLen)
            If rc = -8 Then ' &HFFF8&
                CheckAgentState()
                Thread.Sleep(500)
            ElseIf rc < 0 Then
                If m_Debug >= 1 Then Common.DiagnosticsOutput("EventPoll error: " & CStr(rc))
                Thread.Sleep(2500)
            Else
                ' The count returned in lPrivLen decides how many bytes of Data become sBuff, one
                ' character per byte. The private buffer is converted whole.
                For i = 0 To lPrivLen - 1
                    sBuff = sBuff & ChrW(Data(i))
                Next
                sPriv = Tsapi.Bytes.GetString(Priv)
                ' local is created per worker, so this lock only orders calls made from this loop.
                SyncLock local
                    ProcessTsapi(sBuff, sPriv)
                End SyncLock
                Thread.Sleep(1)
            End If
        End While
        Exit Sub
N:      Common.DealError(Err.Description & " @ Connect_Worker")
        Resume Next
    End Sub
    ''' <summary>
    ''' Queries the state of each agent in m_Agents at most once every 10 seconds. LastCheck starts
    ''' at the first call's time, so the first queries go out 10 seconds after polling begins.
    ''' Example: ',5001,5002,' splits into two empty entries, which are skipped, and two queries.
    ''' </summary>
    Public Sub CheckAgentState()
        On Error GoTo N
        Static LastCheck As Date = Now
        If DateDiff(DateInterval.Second, LastCheck, Now) < 10 Then Exit Sub
        LastCheck = Now
        For Each sAgent As String In m_Agents.Split(",")
            If Len(sAgent) = 0 Then Continue For
            Dim ErrCode As Integer = Tsapi.cstaQueryAgentState(m_hPbx, Me.NextInvokeId("AgentState:" & sAgent), sAgent, 0)
        Next
        Exit Sub
N:      Common.DealError(Err.Description & " @ CheckAgentState")
        Resume Next
    End Sub
    Public Sub DebugTsapi(ByVal bData() As Byte, ByVal bPriv() As Byte)
        ' This is a test procedure to enable a developer's access to a TSAPI event to support testing of the ProcessTsapi function.
        On Error GoTo N
        ' Each byte becomes one character exactly as in the poll loop, so captured bytes replay
        ' identically.
        Dim Buff As New System.Text.StringBuilder
        For i As Integer = 0 To UBound(bData)
            Buff.Append(ChrW(bData(i)))
        Next
        Dim Priv As New System.Text.StringBuilder
        For i As Integer = 0 To UBound(bPriv)
            Priv.Append(ChrW(bPriv(i)))
        Next
        ProcessTsapi(Buff.ToString, Priv.ToString)
        Exit Sub
N:      Common.DealError(Err.Description & " @ DebugTsapi")
        Resume Next
    End Sub
    ''' <summary>
    ''' Decodes one raw event, held as a string of byte-valued characters and read with 1-based Mid
    ''' offsets. The character at position 5 selects the family: 1 and 2 are stream messages, 5
    ''' confirmations of requests and 4 monitor events. The character at position 7 selects the
    ''' event within the family. Confirmations are tied to their request by the invoke id at
    ''' positions 9-10 and the tag stored by NextInvokeId. Monitor events are tied to a device by
    ''' the id saved in Monitors.
    ''' </summary>
    Public Sub ProcessTsapi(ByVal sBuff As String, ByVal sPriv As String)
        On Error GoTo N
        Dim Packet As New dbPacket
        Dim lCallId As Long, lDevice As Long, lInvokeId As Long, lEventClass As Long, lPosition As Long
        Dim lCode As Long, rc As Integer
        Dim Vars As New dbPacket("Values")
        Dim sValue As String, sTemp As String, sExt As String

        lEventClass = AscW(Mid(sBuff, 7, 1))
        If lEventClass = 32 Then Exit Sub
        If m_Debug > 0 Then
            sValue = Trim(Common.GetHex(sBuff))
            ' Trailing zero bytes are trimmed from the hex dump, and a dump of three characters or
            ' fewer is not logged.
            While Right("  " & sValue, 3) = " 00"
                sValue = Left(sValue, Len(sValue) - 3)
            End While
            If m_Debug >= 1 Then If Len(sValue) > 3 Then Common.DiagnosticsOutput("Event:  " & sValue)
            sValue = Trim(Common.GetHex(sPriv))
            While Right(sValue, 3) = " 00"
                sValue = Left(sValue, Len(sValue) - 3)
            End While
            If m_Debug >= 2 Then If Len(sValue) > 3 Then Common.DiagnosticsOutput("Priv:  " & sValue)
        End If


        ' Handle events
        Dim sKey2 As String, ConnId As String
        Dim l As Long

        ' Map the request id to a device.
        lInvokeId = Tsapi.tsapiGetNum(Mid(sBuff, 9, 2))
        sExt = ""
        ' A confirmation with invoke id 0 has no request to match and is ignored.
        If lInvokeId = 0 AndAlso AscW(Mid(sBuff, 5, 1)) = 5 Then Exit Sub
        ' Each tag is used once; removing it means a later reuse of the same id starts clean.
        SyncLock Me.Requests
            If Me.Requests.ContainsKey(lInvokeId) Then
                sExt = Me.Requests(lInvokeId)
                Me.Requests.Remove(lInvokeId)
            End If
        End SyncLock
        ' Splits the tag at the first colon. 'Monitor:201' gives sExt 'MONITOR' and sTemp '201'; a
        ' tag with no colon, such as 'GetDirectory', leaves sTemp empty.
        sTemp = Mid(sExt, InStr(sExt & ":", ":") + 1)
        sExt = UCase(Left(sExt, InStr(sExt & ":", ":") - 1))

        If m_Debug > 1 AndAlso Len(sExt) Then
            Common.DiagnosticsOutput("Response (" & lInvokeId & "): " & sExt & "," & sTemp)
        ElseIf m_Debug > 0 Then
            Common.DiagnosticsOutput("Unknown response: " & lInvokeId)
        End If

        Select Case AscW(Mid(sBuff, 5, 1))
            Case 1, 2
                Select Case lEventClass
                    Case 2 ' Stream opened
                        PostEquipmentInformation("API version: " & ZTrim(Mid(sBuff, 13, 15)))
                        PostEquipmentInformation("Library version: " & ZTrim(Mid(sBuff, 34, 15)))
                        PostEquipmentInformation("TSAPI server version: " & ZTrim(Mid(sBuff, 55, 15)))
                        PostEquipmentInformation("Driver version: " & ZTrim(Mid(sBuff, 76, 15)))
                        PostEquipmentInformation("Connection completed")
                        PostEquipmentState("CONNECTED")
                    Case 3
                    Case 4
                        PostEquipmentState("RESTARTING")
                    Case 5 ' Session aborted
                        PostEquipmentInformation("Session aborted")
                        Packet.Value("Event") = "Private"
                        Packet.Value("Private\Event") = "SessionAbort"
                    Case 6 ' Failure confirmation
                        Packet.Value("Event") = "Private"
                        Packet.Value("Private\Event") = "FailureConf"
                        l = 0
                        ' A failure confirmation for a monitor request takes the monitor-failure
                        ' path with cause 0.
                        If sExt = "MONITOR" Then GoTo MonitorFailure
                        Exit Sub
                    Case 7 ' Universal failure
                        PostEquipmentInformation("Universal failure")
                        PostEquipmentState("RESTARTING")
                End Select
                Exit Sub
            Case 5
                Select Case lEventClass
                    Case 53 ' Failure
                        lCode = Tsapi.tsapiGetNum(Mid(sBuff, 7, 2))
                        l = Tsapi.tsapiGetNum(Mid(sBuff, 13, 2))
                        ' Failed QUERY and MONITOR requests mark the device FAILED, or MISSING for
                        ' cause 41 or NOLICENSE for cause 14, and release the next queued monitor.
                        ' Other failures are only logged.
                        If sExt = "QUERY" Or sExt = "MONITOR" Then
MonitorFailure:
                            Vars.Value("State") = "FAILED"
                            If m_Debug > 0 Then Common.DiagnosticsOutput("Command failed: " & sTemp & ", Cause: " & Tsapi.tsapiGetText("Failure", l))
                            If l = 41 Then Vars.Value("State") = "MISSING"
                            PostEquipmentInformation("Monitor failed: " & sTemp & ", Cause: " & Tsapi.tsapiGetText("Failure", l))
                            If l = 14 Then
                                Vars.Value("State") = "NOLICENSE"
                                PostEquipmentInformation("License failed: " & sTemp)
                            End If
                            PostDeviceEvent("Update", sTemp, Vars)
                            If MonitorWait Then Monitor("#Next", "", "")
                        Else
                            If m_Debug > 0 Then Common.DiagnosticsOutput("Command failed: " & sTemp & ", Cause: " & Tsapi.tsapiGetText("Failure", l))
                        End If
                    Case 114 ' tsapiMonitorConfEvent
                        ' Id assigned to the new monitor. Monitor events carry it and are mapped
                        ' back to the device through Monitors.
                        l = Tsapi.tsapiGetNum(Mid(sBuff, 13, 4)) ' Monitor crossref id
                        Common.DiagnosticsOutput("Monitor debug:  " & Hex(l) & " = " & GetHex(Mid(sBuff, 13, 4)))
                        If sExt = "MONTRUNKS" Then
                            PostEquipmentInformation("Monitor success: Trunks")
                        ElseIf sExt = "MONITOR" Then
                            PostEquipmentInformation("Monitor success: " & sTemp & " = " & Hex(l) & "h")
                            Vars.Value("State") = "ONLINE"
                            PostDeviceEvent("Update", sTemp, Vars)
                        Else
                            PostEquipmentInformation("Monitor failed: Bad request")
                            If MonitorWait Then Monitor("#Next", "", "")
                            Exit Sub
                        End If
                        ' An older entry under the same id is replaced, so the newest device wins.
                        SyncLock Me.Monitors
                            If Me.Monitors.ContainsKey(l) Then Me.Monitors.Remove(l)
                            Me.Monitors.Add(l, sTemp)
                        End SyncLock
                        If MonitorWait Then Monitor("#Next", "", "")
                    Case 118 ' tsapiStopConfEvent
                        PostEquipmentInformation("Monitor stop: " & sTemp)
                        Vars.Value("State") = "OFFLINE"
                        PostDeviceEvent("Update", sTemp, Vars)
                    Case 30 ' tsapiDoNotDistConfEvent
                        ' When DND is set by dialing feature codes, FeatureCommand has already
                        ' published the state, so switch confirmations are ignored.
                        If Len(m_DndOn) > 0 Then Exit Sub
                        l = Tsapi.tsapiGetNum(Mid(sBuff, 13, 4))
                        If l = 1 Then Vars.Value("DndState") = "ON" Else Vars.Value("DndState") = "OFF"
                        PostDeviceEvent("Update", sTemp, Vars)
                    Case 28 ' tsapiSetMsgWaitConfEvent
                        l = Tsapi.tsapiGetNum(Mid(sBuff, 13, 4))
                        If l = 1 Then Vars.Value("MessageState") = "ON" Else Vars.Value("MessageState") = "OFF"
                        PostDeviceEvent("Update", sTemp, Vars)
                    Case 32 ' tsapiForwardingConfEvent
                        l = l
                    Case 34 ' tsapiAgentStateConfEvent
                        l = Tsapi.tsapiGetNum(Mid(sBuff, 13, 4))
                        Vars.Value("AgentState") = Tsapi.tsapiGetText("AgentState", l)
                        ' For agent state 0, a reason code is taken from the private data.
                        If l = 0 Then
                            Vars.Value("Reason") = AscW(Mid(sPriv, 49, 1))
                        Else
                            Vars.Value("Reason", True) = ""
                        End If
                        PostDeviceEvent("Update", sTemp, Vars)
                    Case 123 ' tsapiQueryHookswitchConfEvent
                        l = Tsapi.tsapiGetNum(Mid(sBuff, 13, 4))
                        If l = 0 Then
                            Vars.Value("State") = "ONHOOK"
                        Else
                            Vars.Value("State") = "OFFHOOK"
                            l = 0
                            ' The off-hook reply carries the active connection at one of two
                            ' offsets, chosen by whether the field at position 33 holds more than
                            ' two characters. The UPDATE only refreshes a known connection, since
                            ' an UPDATE without PreviousConnection never creates one.
                            If Len(ZTrim(Mid(sBuff, 33, 4))) > 2 Then
                                ConnId = Tsapi.tsapiGetConn(Mid(sBuff, 29, 72))
                            Else
                                ConnId = Tsapi.tsapiGetConn(Mid(sBuff, 37, 72))
                                l = 8
                            End If
                            PostConnectionEvent(sTemp, ConnId, "UPDATE")
                        End If
                        PostDeviceEvent("Update", sTemp, Vars)
                    Case 38 ' Device info
                        ' Device type from the private data. The following length-prefixed field
                        ' is skipped by adding its length byte plus 2; for example, a length byte
                        ' of 5 moves lPosition from 41 to 48.
                        l = AscW(Mid(sPriv, 43, 1) & Chr(0))
                        lPosition = 41
                        lPosition = lPosition + (AscW(Mid(sPriv, lPosition + 1, 1) & Chr(0)) + 2)
                        Select Case l
                            Case 1 ' eGroup
                                ' Groups are recorded for Snapshot, which answers for them without
                                ' asking the switch, and are monitored directly.
                                m_Groups = m_Groups & sTemp & ","
                                rc = Tsapi.cstaMonitorDevice(m_hPbx, NextInvokeId("Monitor:" & sTemp), sTemp, New String(ChrW(0), 20), 0)
                            Case 9 ' eAgent
                                ' Static, so the last workstation seen for each agent (key 'a'
                                ' plus agent id) survives between calls. It drives the login and
                                ' logout events below.
                                Static AgentState As New dbPacket
                                sKey2 = sTemp
                                ' Keeps the agent list unique: for agent 5001, ',5001,' first
                                ' shrinks to ',' and then becomes ',5001,' again.
                                m_Agents = Replace(m_Agents, "," & sKey2 & ",", ",") & sKey2 & ","

                                lPosition = lPosition + (AscW(Mid(sPriv, lPosition + 1, 1)) + 2)
                                l = AscW(Mid(sPriv, lPosition + 1, 1)) : sTemp = ZTrim(Mid(sPriv, lPosition + 2, l))
                                ' An empty workstation means the agent is not logged in. A logout
                                ' is posted only if a login was recorded.
                                If Len(sTemp) = 0 Then
                                    If Len(AgentState.Value("a" & sKey2)) > 0 Then
                                        Vars.Value("Agent") = sKey2
                                        PostEquipmentInformation("AgentLogout," & AgentState.Value("a" & sKey2) & "," & Vars.DebugOutput)
                                        PostDeviceEvent("AgentLogout", AgentState.Value("a" & sKey2), Vars)
                                        AgentState.Value("a" & sKey2) = ""
                                    End If
                                    Exit Sub
                                End If
                                ' Same workstation as last time, so nothing changed and no event
                                ' is sent.
                                If AgentState.Value("a" & sKey2) = sTemp Then Exit Sub
                                AgentState.Value("a" & sKey2) = sTemp ' Record work station login
                                Vars.Value("Agent") = sKey2
                                PostEquipmentInformation("AgentLogin," & sTemp & "," & Vars.DebugOutput)
                                PostDeviceEvent("AgentLogin", sTemp, Vars)
                                rc = Tsapi.cstaQueryAgentState(m_hPbx, Me.NextInvokeId("AgentState:" & sKey2), sKey2, 0)
                            Case 0
                            Case Else
                                ' Any other non-zero type is monitored, and its feature indicators
                                ' start as OFF until confirmations report otherwise.
                                If Len(sTemp) > 0 Then
                                    rc = Tsapi.cstaMonitorDevice(m_hPbx, NextInvokeId("Monitor:" & sTemp), sTemp, New String(ChrW(0), 20), 0)
                                    Vars.Value("DndState") = "OFF" : Vars.Value("ForwardState") = "OFF" : Vars.Value("MessageState") = "OFF"
                                    PostDeviceEvent("Update", sTemp, Vars)
                                End If
                        End Select
                        ' A device-info reply ends this Monitor step, so the next queued request
                        ' is released.
                        If MonitorWait Then Monitor("#Next", "", "")
                    Case 90 ' tsapiInfoConfEvent
                        ' The name follows two length-prefixed fields in the private data.
                        lPosition = 44 + AscW(Mid(sPriv, 42, 1))
                        lPosition = lPosition + (2 + AscW(Mid(sPriv, lPosition, 1)))
                        l = AscW(Mid(sPriv, lPosition, 1))
                        Vars.Value("Name") = ZTrim(Mid(sPriv, lPosition + 1, l))
                        PostDeviceEvent("Update", sTemp, Vars)
                    Case 14 ' Consultation confirmation
                        Dim itIn As Tsapi.avConnection = Nothing
                        Dim itOut As Tsapi.avConnection = Nothing
                        ' Second half of a blind transfer. ConnectionCommand tagged the
                        ' consultation request with the original call id, so sTemp holds it, and
                        ' the transfer is completed between the original and the new call.
                        If sExt = "TRANSFERBLIND" Then
                            lCallId = Tsapi.tsapiGetNum(Mid(sBuff, 13, 4))
                            lDevice = ZTrim(Mid(sBuff, 17, 16))
                            itIn.callId = Val(sTemp)
                            itIn.Device = lDevice & ""
                            itOut.callId = lCallId
                            itOut.Device = lDevice & ""
                            lCode = Tsapi.cstaTransferCall(m_hPbx, Me.NextInvokeId("TransferCompleteX:" & CStr(itIn.callId)), itIn, itOut, 0)
                        End If
                    Case 127
                        Dim DirPacket As New dbPacket("Directory")
                        Dim Extensions As dbPacket = DirPacket.SubPacket("Extensions", True)
                        Dim Ext As dbPacket
                        Dim iPages As Integer
                        ' A device-list page. iPages is the continuation value for the next
                        ' request and iPos the entry count. Entries start at position 27 and take
                        ' 64 characters each, with the name in the first 25.
                        iPages = Tsapi.tsapiGetNum(Mid(sBuff, 21, 2)) : Dim iPos As Integer = Tsapi.tsapiGetNum(Mid(sBuff, 25, 2)) : sBuff = Mid(sBuff, 27)
                        For j As Integer = 1 To iPos
                            sTemp = Trim(ZTrim(Left(sBuff, 25)))
                            ' The trunk pseudo-device is skipped, but its 64 characters are still
                            ' consumed.
                            If sTemp = "T#" Then
                                sBuff = Mid(sBuff, 65)
                                Continue For
                            End If
                            sBuff = Mid(sBuff, 65)
                            Ext = New dbPacket("Extension")
                            Ext.Value("ShortName") = sTemp
                            Extensions.Append(Ext)
                        Next
                        If Extensions.Count > 0 Then PostEquipmentEvent("Directory", DirPacket)
                        ' The next page is requested until the continuation value reads 65535;
                        ' each page is posted as its own Directory event.
                        If iPages <> 65535 Then rc = Tsapi.cstaGetDeviceList(m_hPbx, NextInvokeId("GetDirectory"), iPages, 3)
                    Case 24 ' tsapiGenericConfirmation
                    Case Else
                        If m_Debug > 0 Then Common.DiagnosticsOutput("Generic confirmation: " & CStr(lEventClass))
                End Select

            Case 4 ' Event filtering on monitor id
                ' Extract device
                l = Tsapi.tsapiGetNum(Mid(sBuff, 9, 4))
                sTemp = ""
                SyncLock Me.Monitors
                    If Me.Monitors.ContainsKey(l) Then
                        sTemp = Me.Monitors(l)
                    End If
                End SyncLock
                If Len(sTemp) = 0 Then Exit Sub

                Select Case lEventClass
                    Case 54
                    Case 55, 56, 57, 58, 59, 60
                        ' Call-state events reach tsapiCallEvent with the header removed, so its
                        ' offsets count from the event body.
                        tsapiCallEvent(sTemp, lEventClass, Mid(sBuff, 13), sPriv)
                    Case 61, 62, 63, 64, 65, 66, 67
                        tsapiCallEvent(sTemp, lEventClass, Mid(sBuff, 13), sPriv)
                    Case 68, 69, 70, 71
                    Case 72 ' Agent logged on
                        ' Device, agent and ACD group are read from fixed offsets of the body.
                        sTemp = ZTrim(Mid(sBuff, 13, 72)) : Vars.Value("Agent") = ZTrim(Mid(sBuff, 85, 72)) : Vars.Value("AcdGroup") = ZTrim(Mid(sBuff, 117, 72))
                        PostEquipmentInformation("AgentLogin: " & sTemp & "," & Vars.DebugOutput)
                        PostDeviceEvent("AgentLogin", sTemp, Vars)
                    Case 73 ' Agent logged off
                        sTemp = ZTrim(Mid(sBuff, 13, 72)) : Vars.Value("Agent") = ZTrim(Mid(sBuff, 85, 72)) : Vars.Value("AcdGroup") = ZTrim(Mid(sBuff, 117, 72))
                        PostEquipmentInformation("AgentLogout: " & sTemp & "," & Vars.DebugOutput)
                        PostDeviceEvent("AgentLogout", sTemp, Vars)
                    Case 74, 75, 76, 77
                        l = l ' Disabled event
                    Case 78 To 118
                    Case 119 ' Monitor ended
                        PostEquipmentInformation("Monitor ended: " & sTemp)
                        ' A monitor ending is reported to the host as an equipment restart.
                        PostEquipmentState("RESTARTING")
                End Select

            Case Else
                If m_Debug > 0 Then Common.DiagnosticsOutput("Event type: " & CStr(AscW(Mid(sBuff, 5, 1))))
        End Select
        Exit Sub
N:      Common.DealError(Err.Description & " @ ProcessTsapi")
        Resume Next
    End Sub
    ''' <summary>
    ''' Turns one call-state event for monitored device sExt into a PostConnectionEvent call. The
    ''' event number gives the default state text. Each case reads the fields its layout carries:
    ''' related device, caller, called and redirection numbers, and the offsets of the local-state
    ''' and cause bytes (iStart, iCause). Reports about another device's leg are mostly dropped, so
    ''' each device reports only its own leg. Connection ids take the form 'device-callid'.
    ''' </summary>
    Public Sub tsapiCallEvent(ByVal sExt As String, ByVal iEvent As Integer, ByVal sBuff As String, ByVal sPriv As String)
        On Error GoTo N
        Dim Packet As New dbPacket
        Dim bHasPriv As Boolean = False
        Dim iPos As Integer, iLen As Integer, lNumDigits As Integer
        Dim sDigits As String, sCustom As String = ""
        Dim iStart As Integer = 73, iCause As Integer = 77
        Dim relExt As String, sAction As String
        Dim cState As String, ConnId As String, PrevId As String = ""
        Dim sTemp As String

        relExt = sExt
        cState = Tsapi.tsapiGetText("ConnectionState", iEvent)
        ' The first 72 characters hold the connection the event is about.
        ConnId = Tsapi.tsapiGetConn(Left(sBuff, 72))

        Select Case iEvent
            Case 55
                PrevId = Tsapi.tsapiGetConn(Mid(sBuff, 73, 72))
                relExt = ZTrim(Mid(sBuff, 145, 72))
                sDigits = ZTrim(Mid(sBuff, 217, 72))
                iStart = 585
                iCause = 589
                If Len(ConnId) = 0 Then Exit Sub ' Why no original ConnId?
                ' In the id-change branches, ConnId keeps PrevId's call number but takes the
                ' monitored device: PrevId '300-17' with sExt '201' gives '201-17'.
                If sExt = relExt Then ' Avaya retained ConnId
                    If ConnId <> PrevId Then PostConnectionEvent(sExt, PrevId, "CLEARED")
                    ' PreviousConnection names the slot this report takes over, so the table
                    ' renames it instead of holding a second connection.
                    Packet.Value("PreviousConnection") = sExt & Mid(ConnId, InStr(ConnId, "-"))
                    ConnId = sExt & Mid(PrevId, InStr(PrevId, "-"))
                ElseIf sExt = sDigits Then ' Avaya changed ConnId
                    ConnId = sExt & Mid(PrevId, InStr(PrevId, "-"))
                    relExt = sExt
                Else ' New ConnId
                    If ConnId <> PrevId Then PostConnectionEvent(sExt, sExt & Mid(PrevId, InStr(PrevId, "-")), "CLEARED")
                    Packet.Value("PreviousConnection") = sExt & Mid(ConnId, InStr(ConnId, "-")) ' This new ConnId replaces the old ConnId
                    ConnId = sExt & Mid(PrevId, InStr(PrevId, "-"))
                    relExt = sExt
                End If
            Case 56
            Case 66
                Packet.Value("CallerTel") = sExt
            Case 57, 59, 64
                bHasPriv = True
                relExt = ZTrim(Mid(sBuff, 73, 72))
                ' Extract caller, dialed and redirection
                sDigits = ZTrim(Mid(sBuff, 145, 72))
                ' With RemoveTrunkIn, a caller number beginning with the trunk access code loses
                ' that prefix; called numbers use RemoveTrunkOut. Example: code '9' turns
                ' '95551234' into '5551234'.
                If m_RemoveTrunkIn AndAlso Left(sDigits, Len(m_Trunk)) = m_Trunk Then
                    sDigits = Mid(sDigits, Len(m_Trunk) + 1)
                End If
                Packet.Value("CallerTel") = sDigits
                sDigits = ZTrim(Mid(sBuff, 217, 72))
                If m_RemoveTrunkOut AndAlso Left(sDigits, Len(m_Trunk)) = m_Trunk Then
                    sDigits = Mid(sDigits, Len(m_Trunk) + 1)
                End If
                Packet.Value("CalledTel") = sDigits
                Packet.Value("RedirectionTel") = ZTrim(Mid(sBuff, 289, 72))
                iStart = 361
                iCause = 365
            Case 58, 63
                relExt = ZTrim(Mid(sBuff, 73, 72))
                ' Extract dialed
                sDigits = ZTrim(Mid(sBuff, 145, 72))
                If m_RemoveTrunkOut AndAlso Left(sDigits, Len(m_Trunk)) = m_Trunk Then
                    sDigits = Mid(sDigits, Len(m_Trunk) + 1)
                End If
                Packet.Value("CalledTel") = sDigits
                iStart = 217
                iCause = 221
            Case 60, 62
                relExt = sExt
                ' These events build the id from the monitored device and the call number at the
                ' start of the body. _NoCreate below means they only update connections already
                ' known.
                ConnId = sExt & "-" & Tsapi.tsapiGetNum(Left(sBuff, 4))
                Packet.Value("Trunk") = DigitsOnly(ZTrim(Mid(sBuff, 5, 68)))
                sDigits = ZTrim(Mid(sBuff, 145, 72))
                If m_RemoveTrunkOut AndAlso Left(sDigits, Len(m_Trunk)) = m_Trunk Then
                    sDigits = Mid(sDigits, Len(m_Trunk) + 1)
                End If
                Packet.Value("CalledTel") = sDigits
                iStart = 217
                iCause = 221
                ' A cause byte of 3 changes the state to BUSY.
                If AscW(Mid(sBuff, iCause)) = 3 Then cState = "BUSY"
                Packet.Value("_NoCreate") = "1"
            Case 61, 65
                relExt = ZTrim(Mid(sBuff, 73, 72))
                iStart = 145
                iCause = 149
            Case 67
                ' Extract connection ids
                PrevId = Tsapi.tsapiGetConn(Mid(sBuff, 73, 72))
                relExt = ZTrim(Mid(sBuff, 145, 72))
                sDigits = ZTrim(Mid(sBuff, 217, 72))
                iStart = 585
                iCause = 589
                ' When the monitored device is the related one, the old connection is cleared
                ' after m_ClearDelay, and this report is deferred by the same delay.
                If sExt = relExt Then
                    PostConnectionEvent(sExt, PrevId, "CLEARED", New dbValues("Delay=" & m_ClearDelay))
                    Packet.Value("Delay") = m_ClearDelay
                ElseIf sExt = sDigits Then
                    ' Otherwise the private data is read as length-prefixed fields from position
                    ' 44, skipping one extra field when the byte there is 10: caller, called,
                    ' trunk group and trunk member.
                    iPos = 44
                    iLen = AscW(Mid(sPriv, iPos + 1, 1))
                    If AscW(Mid(sPriv, iPos, 1)) = 10 Then iPos = iPos + 2 + iLen : iLen = AscW(Mid(sPriv, iPos + 1, 1))

                    ' Extract extensions
                    Dim sValue As String = Mid(sPriv, iPos + 2, iLen) : iPos = iPos + 2 + iLen
                    sValue = ZTrim(Mid(sValue, 3, AscW(Mid(sValue, 2, 1))))
                    If m_RemoveTrunkIn Then
                        If Left(sValue, Len(m_Trunk)) = m_Trunk Then sValue = Mid(sValue, Len(m_Trunk) + 1)
                    End If
                    Packet.Value("CallerTel") = sValue

                    iLen = AscW(Mid(sPriv, iPos + 1, 1))
                    sValue = Mid(sPriv, iPos + 2, iLen) : iPos = iPos + 2 + iLen
                    sValue = ZTrim(Mid(sValue, 3, AscW(Mid(sValue, 2, 1))))
                    If m_RemoveTrunkOut Then
                        If Left(sValue, Len(m_Trunk)) = m_Trunk Then sValue = Mid(sValue, Len(m_Trunk) + 1)
                    End If
                    Packet.Value("CalledTel") = sValue

                    ' Extract trunk-channel (trunk number is stored as extension)
                    iLen = AscW(Mid(sPriv, iPos + 1, 1))
                    sTemp = "" : sTemp = ZTrim(Mid(sPriv, iPos + 2, iLen)) : iPos = iPos + 2 + iLen ' Trunk group id
                    iLen = AscW(Mid(sPriv, iPos + 1, 1))
                    sTemp = sTemp & "-" & ZTrim(Mid(sPriv, iPos + 2, iLen))
                    If sTemp = "-" Then sTemp = ""
                    Packet.Value("Trunk") = DigitsOnly(sTemp)

                    ' Extract original connectionId
                    Packet.Value("Call") = Mid(ConnId, InStr(ConnId, "-") + 1)
                    ' Both ids keep the call number after the first '-', and the report becomes an
                    ' UPDATE that renames the old slot.
                    Packet.Value("PreviousConnection") = sExt & "-" & Mid(ConnId, InStr(ConnId & "-", "-") + 1)
                    ' Extract active extension connectionid
                    ConnId = sExt & "-" & Mid(PrevId, InStr(PrevId & "-", "-") + 1)

                    relExt = sDigits
                    cState = "UPDATE"
                Else
                    Packet.Value("PreviousConnection") = sExt & Mid(ConnId, InStr(ConnId, "-"))
                    ConnId = sExt & Mid(PrevId, InStr(PrevId, "-"))
                    relExt = sExt
                    cState = "UPDATE"
                End If
        End Select

        ' Extract device
        If bHasPriv AndAlso Len(sPriv) > 0 Then
            ' Trunk group and member from position 42 are joined with '-' and reduced to digits,
            ' so '12' and '3' give '123'. The ACD group number follows them.
            iPos = 42
            iLen = AscW(Mid(sPriv, iPos + 1, 1))
            If AscW(Mid(sPriv, iPos, 1)) = 10 Then iPos = iPos + 2 + iLen : iLen = AscW(Mid(sPriv, iPos + 1, 1))
            sTemp = ZTrim(Mid(sPriv, iPos + 2, iLen)) : iPos = iPos + 2 + iLen
            iLen = AscW(Mid(sPriv, iPos + 1, 1))
            sTemp = sTemp & "-" & ZTrim(Mid(sPriv, iPos + 2, iLen))
            If sTemp = "-" Then sTemp = ""
            Packet.Value("Trunk") = DigitsOnly(sTemp)
            iPos = iPos + 2 + iLen
            iLen = AscW(Mid(sPriv, iPos + 1, 1))
            Packet.Value("AcdGroupTel") = ZTrim(Mid(sPriv, iPos + 2, iLen))
        End If

        ' Extract custom information
        lNumDigits = Tsapi.tsapiGetNum(Mid(sPriv, 33, 2))
        ' Custom is normally the first lNumDigits characters from position 39 of the private data,
        ' reduced to digits; the two custom modes below replace it.
        sCustom = DigitsOnly(ZTrim(Mid(sPriv, 39, lNumDigits)))
        If m_Custom = "TALVOZO" Then
            ' Takes the 16 characters after the first '1A' in the private data, or nothing when it
            ' is absent.
            sCustom = Mid(sPriv, InStr(sPriv & "1A", "1A") + 2, 16)
        ElseIf m_Custom = "STAPLES" Then
            sCustom = ""
            ' Keeps the 16 characters that follow the last occurrence of the two-character marker,
            ' skipping one more character after it.
            Dim l As Integer = InStr(sPriv, Chr(22) & Chr(20))
            If l > 0 Then sCustom = sPriv
            While l > 0
                sCustom = Mid(sCustom, l + 3)
                l = InStr(sCustom, Chr(22) & Chr(20))
            End While
            sCustom = Left(sCustom, 16)
        End If
        Packet.Value("Custom") = sCustom

        ' Chr(0) is appended so AscW never sees an empty string when the offset lies past the end.
        sAction = Tsapi.tsapiGetText("QuickState", AscW(Mid(sBuff, iStart) & Chr(0)))
        If sExt <> relExt Then ' Filtering on device, so skip processing for other devices.
            ' The id is rewritten to this device's leg. A RINGING report whose local state is
            ' CONNECTED then becomes RINGBACK, and a CONNECTED report is kept as an update for
            ' this device. Any other report about another device is dropped.
            ConnId = sExt & Mid(ConnId, InStr(ConnId, "-"))
            If cState = "RINGING" And sAction = "CONNECTED" Then ' Private state used if caller was forwarded
                cState = "RINGBACK"
            ElseIf cState = "CONNECTED" Then ' Update device, but not state
                relExt = sExt
            Else
                Exit Sub
            End If
        End If
        If Len(cState) = 0 Then Exit Sub
        Packet.Value("Ext") = sExt
        Packet.Value("LocalState") = sAction


        ' Normalize the caller number and remove trunk access from the called number
        sTemp = Packet.Value("CallerTel")
        ' Caller values starting with 'T' are trunk names, not numbers, and are dropped.
        If Left(sTemp & "x", 1) = "T" Then sTemp = ""
        ' Example: with CallerStd '0', '3512345678' becomes '03512345678'. Numbers of six
        ' characters or fewer are left alone.
        If Len(m_CallerStd) > 0 AndAlso Len(sTemp) > 6 Then If Left(sTemp, Len(m_CallerStd)) <> m_CallerStd Then sTemp = m_CallerStd & sTemp
        Packet.Value("CallerTel") = sTemp
        sTemp = Packet.Value("CalledTel")
        If m_RemoveTrunkOut Then If Left(sTemp, Len(m_Trunk)) = m_Trunk Then Packet.Value("CalledTel") = Mid(sTemp, Len(m_Trunk) + 1)
        ' A local state of NONE reports anything but an UPDATE as CLEARED.
        If sAction = "NONE" AndAlso cState <> "UPDATE" Then cState = "CLEARED"
        Packet.Value("Cause") = Tsapi.tsapiGetText("Cause", AscW(Mid(sBuff, iCause) & Chr(0)))
        ' Call defaults to the part of ConnId after the first '-'.
        If Not Packet.HasValue("Call") Then Packet.Value("Call") = Mid(ConnId, InStr(ConnId, "-") + 1)
        If m_Debug > 0 Then Common.DiagnosticsOutput(sExt & "," & ConnId & "," & cState & ": " & Packet.DebugOutput)
        PostConnectionEvent(sExt, ConnId, cState, Packet)
        Exit Sub
N:      Common.DealError(Err.Description & " @ tsapiCallEvent")
        Resume Next
    End Sub
    ''' <summary>
    ''' Stops every registered monitor, tells the poll loop to quit and closes the stream. Resetting
    ''' the handle to 0 lets a later Connect start a new worker. The directory session is closed
    ''' too. Returns SUCCESS without waiting for the switch.
    ''' </summary>
    Public Function Disconnect() As dbResult Implements Interfaces.IEquipment.Disconnect
        On Error GoTo N
        Dim Packet As New dbPacket
        Dim ErrCode As Integer
        SyncLock Me.Monitors
            Dim Monitor As KeyValuePair(Of Integer, String)
            For Each Monitor In Me.Monitors
                ' Stop all monitors
                ErrCode = Tsapi.cstaMonitorStop(m_hPbx, Val(Monitor.Value), Monitor.Key, 0)
            Next
        End SyncLock
        m_Quit = True
        PostEquipmentInformation("Disconnecting")
        ErrCode = Tsapi.acsCloseStream(m_hPbx, NextInvokeId("CloseStream"), 0)
        m_hPbx = 0
        PostEquipmentInformation("Disconnected")
        PostEquipmentState("DISCONNECTED")
        If Not m_DirSession Is Nothing Then
            m_DirSession.Close()
            m_DirSession = Nothing
        End If
        Return New dbResult("SUCCESS")
N:      Common.DealError(Err.Description & " @ Disconnect")
        Resume Next
    End Function
    ''' <summary>
    ''' Feature codes dialed to switch DND on and off. When DndOn is set, DND is done by dialing
    ''' rather than by the switch's DND request.
    ''' </summary>
    Dim m_DndOn As String, m_DndOff As String
    ''' <summary>
    ''' Handles DND and FORWARD for a device: an empty or OFF state turns the feature off, and any
    ''' other forward state is the destination. Switch requests are followed by a query, whose
    ''' confirmation publishes the result; the dialing path publishes DndState at once. Returns
    ''' PENDING when the request was accepted.
    ''' </summary>
    Public Function FeatureCommand(ByVal Packet As dbPacket) As dbResult Implements Interfaces.IEquipment.FeatureCommand
        On Error GoTo N
        Dim ErrCode As Integer
        Select Case UCase(Packet.Value("Feature"))
            Case "DND"
                Dim sDevice As String = Packet.Value("Device")
                Dim sState As String = Packet.Value("State")
                If Len(m_DndOn) > 0 Then
                    Dim rPacket As New dbPacket
                    If Len(sState) = 0 Or UCase(sState) = "OFF" Then
                        Tsapi.cstaMakeCall(m_hPbx, NextInvokeId("ClearDnd:" & sDevice), sDevice, m_DndOff, 0)
                        rPacket.Value("DndState") = "OFF"
                    Else
                        Tsapi.cstaMakeCall(m_hPbx, NextInvokeId("SetDnd:" & sDevice), sDevice, m_DndOn, 0)
                        rPacket.Value("DndState") = "ON"
                    End If
                    PostDeviceEvent("Update", sDevice, rPacket)
                Else
                    If Len(sState) = 0 Or UCase(sState) = "OFF" Then
                        ErrCode = Tsapi.cstaSetDoNotDisturb(m_hPbx, NextInvokeId("ClearDnd:" & sDevice), Packet.Value("Device"), False, 0)
                    Else
                        ErrCode = Tsapi.cstaSetDoNotDisturb(m_hPbx, NextInvokeId("SetDnd:" & sDevice), Packet.Value("Device"), True, 0)
                    End If
                    Tsapi.cstaQueryDoNotDisturb(m_hPbx, NextInvokeId("GetDND:" & sDevice), sDevice, 0)
                End If
            Case "FORWARD"
                Dim sDevice As String = Packet.Value("Device")
                Dim sState As String = Packet.Value("State")
                If Len(sState) = 0 Or UCase(sState) = "OFF" Then
                    ErrCode = Tsapi.cstaSetForwarding(m_hPbx, NextInvokeId("ClearForward:" & sDevice), Packet.Value("Device"), 0, False, "", 0)
                Else
                    ErrCode = Tsapi.cstaSetForwarding(m_hPbx, NextInvokeId("SetForward:" & sDevice), Packet.Value("Device"), 0, True, Packet.Value("State"), 0)
                End If
                ' The forwarding query goes out only if the set request was accepted.
                If ErrCode = 0 Then ErrCode = Tsapi.cstaQueryForwarding(m_hPbx, Val(sDevice), sDevice, 0)
            Case Else
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        End Select
        If ErrCode = 0 Then
            Return New dbResult("PENDING")
        Else
            Return New dbResult("FAILURE", "UNDERLYING", Tsapi.tsapiGetText("ACS", ErrCode))
        End If
N:      Common.DealError(Err.Description & " @ FeatureCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' CONFIGURATION returns the live settings packet itself, not a copy. Any other name returns
    ''' Nothing.
    ''' </summary>
    Public Function GetProperty(ByVal sProperty As String) As Object Implements UCClient.Interfaces.IEquipment.GetProperty
        On Error GoTo N
        Select Case UCase(sProperty)
            Case "CONFIGURATION"
                Return m_Config
            Case "CAPABILITIES"
                Return New dbPacket("Capabilities", "Agent=Yes,AgentLogin=AgentId-AcdGroup-Pin,AgentLogout=AgentId-AcdGroup,BlindTransfer=Yes,ClearHold=Yes,Conference=Yes,Deflect=Yes,Pickup=Yes,VoiceMail=No,Volume=No")
        End Select
        Return Nothing
N:      Common.DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Function
    Public Sub SetProperty(ByVal sProperty As String, ByVal oValue As Object) Implements UCClient.Interfaces.IEquipment.SetProperty
        On Error GoTo N
        Exit Sub
N:      Common.DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Sub
    ''' <summary>
    ''' Stores the given packet as the settings by reference; Connect and the worker read from it
    ''' later.
    ''' </summary>
    Public Function Initialize(ByVal Config As dbPacket) As dbResult Implements UCClient.Interfaces.IEquipment.Initialize
        On Error GoTo N
        m_Config = Config
        Return New dbResult("SUCCESS")
N:      Common.DealError(Err.Description & " @ Initialize")
        Resume Next
    End Function
    ''' <summary>
    ''' Starts a device-list download. Pages come back as device-list confirmations in ProcessTsapi,
    ''' which posts each as a Directory event and requests the next.
    ''' </summary>
    Public Function GetDirectory() As dbResult Implements Interfaces.IEquipment.GetDirectory
        On Error GoTo N
        Dim rDevice As New dbPacket
        PostEquipmentInformation("Downloading directory")
        Dim ErrCode As Integer = Tsapi.cstaGetDeviceList(m_hPbx, Me.NextInvokeId("GetDirectory"), -1, 3)
        Return New dbResult("PENDING")
N:      Common.DealError(Err.Description & " @ GetDirectory")
        Resume Next
    End Function
    ''' <summary>
    ''' Starts monitoring a device in steps. It queries device information, whose reply in
    ''' ProcessTsapi issues the actual monitor, and sends a name request through the escape service.
    ''' Only one device is in this pipeline at a time; the rest wait in MonitorTodo. A class type
    ''' that is neither empty nor DE does not wait for a reply: the next queued device is released
    ''' at once.
    ''' </summary>
    Public Function Monitor(ByVal sDevice As String, ByVal sClassType As String, ByVal sUserId As String) As dbResult Implements Interfaces.IEquipment.Monitor
        On Error GoTo N
        If MonitorWaitCheck(sDevice, sClassType) Then Return New dbResult("PENDING")
        ' Pause of m_Sleep milliseconds between requests, set from Sleep in the settings.
        Threading.Thread.Sleep(m_Sleep)
        PostEquipmentInformation("Monitor start: " & sDevice)
        Dim ErrCode As Integer
        ErrCode = Tsapi.cstaQueryDeviceInfo(m_hPbx, Me.NextInvokeId("Query:" & sDevice), sDevice, 0)
        ' attQueryDeviceName fills this preallocated buffer, which is then sent through
        ' cstaEscapeService.
        Dim sName As String = Space(1100)
        ErrCode = Tsapi.attQueryDeviceName(sName, sDevice)
        If (ErrCode = 0) Then ErrCode = Tsapi.cstaEscapeService(m_hPbx, Me.NextInvokeId("Name:" & sDevice), sName)
        If Len(sClassType) > 0 AndAlso sClassType <> "DE" Then
            If MonitorWait Then Monitor("#Next", "", "")
        End If
        Return New dbResult("PENDING")
N:      Common.DealError(Err.Description & " @ Monitor")
        Resume Next
    End Function
    ''' <summary>
    ''' Issues the monitor and the DND, forwarding, message-waiting and device-info queries all at
    ''' once, outside the monitor queue, with the numeric device as invoke id.
    ''' </summary>
    Public Function Monitor_old(ByVal sDevice As String) As dbResult
        PostEquipmentInformation("Monitor start: " & sDevice)
        Dim ErrCode As Integer
        ErrCode = Tsapi.cstaMonitorDevice(m_hPbx, Val(sDevice), sDevice, New String(ChrW(0), 20), 0)
        ErrCode = Tsapi.cstaQueryDoNotDisturb(m_hPbx, Val(sDevice), sDevice, 0)
        ErrCode = Tsapi.cstaQueryForwarding(m_hPbx, Val(sDevice), sDevice, 0)
        ErrCode = Tsapi.cstaQueryMsgWaitingInd(m_hPbx, Val(sDevice), sDevice, 0)
        ErrCode = Tsapi.cstaQueryDeviceInfo(m_hPbx, Val(sDevice), sDevice, 0)
        Dim sName As String = Space(1100)
        ErrCode = Tsapi.attQueryDeviceName(sName, sDevice)
        If (ErrCode = 0) Then ErrCode = Tsapi.cstaEscapeService(m_hPbx, Val(sDevice), sName)
        Return New dbResult("PENDING")
    End Function
    ''' <summary>
    ''' Groups recorded in m_Groups are answered at once as ONHOOK. Other devices get a snapshot
    ''' request and a DND query, both answered later.
    ''' </summary>
    Public Function Snapshot(ByVal sDevice As String) As dbResult Implements Interfaces.IEquipment.Snapshot
        On Error GoTo N
        If InStr(m_Groups, "," & sDevice & ",") > 0 Then
            PostDeviceEvent("Update", sDevice, New dbValues("State=ONHOOK"))
            Return New dbResult("SUCCESS")
        Else
            Dim ErrCode As Integer = Tsapi.cstaSnapshotDeviceReq(m_hPbx, Me.NextInvokeId("Snapshot:" & sDevice), sDevice, 0)
            Tsapi.cstaQueryDoNotDisturb(m_hPbx, Me.NextInvokeId("GetDND:" & sDevice), sDevice, 0)
            Return New dbResult("PENDING")
        End If
N:      Common.DealError(Err.Description & " @ Snapshot")
        Resume Next
    End Function
    ''' <summary>
    ''' Finds the monitor id for the device, removes it from Monitors and asks the switch to stop
    ''' it. The device also leaves the agent list. Returns FAILURE when the device has no monitor.
    ''' </summary>
    Public Function Unmonitor(ByVal sDevice As String, ByVal sUserId As String) As dbResult Implements Interfaces.IEquipment.Unmonitor
        On Error GoTo N
        Dim lIndex As Integer = -1
        Dim i As Integer
        SyncLock Me.Monitors
            If Me.Monitors.ContainsValue(sDevice) Then
                Dim Monitor As KeyValuePair(Of Integer, String)
                For Each Monitor In Me.Monitors
                    If Monitor.Value = sDevice Then
                        lIndex = Monitor.Key
                        ' Leaving the loop right after Remove means the changed dictionary is
                        ' never enumerated further.
                        Me.Monitors.Remove(lIndex)
                        Exit For
                    Else
                        i += 1
                    End If
                Next
            End If
        End SyncLock
        m_Agents = Replace(m_Agents, "," & sDevice & ",", ",")
        If lIndex = -1 Then
            Return New dbResult("FAILURE")
        Else
            Dim ErrCode As Integer = Tsapi.cstaMonitorStop(m_hPbx, NextInvokeId("MonitorStop:" & sDevice), lIndex, 0)
        End If
        Return New dbResult("PENDING")
N:      Common.DealError(Err.Description & " @ Unmonitor")
        Resume Next
    End Function
    ''' <summary>
    ''' Maps host agent commands onto cstaSetAgentState modes: 0 login, 1 logout, 2 break, 3
    ''' available, 4 busy, 5 wrap-up. After a state change, the agent's state is queried so the
    ''' confirmation publishes AgentState. An accepted login posts AgentLogin at once.
    ''' </summary>
    Public Function AgentCommand(ByVal Packet As dbPacket) As dbResult Implements Interfaces.IEquipment.AgentCommand
        On Error GoTo N
        Dim ErrCode As Integer
        Dim sAcdGroup As String, sAgentId As String
        Dim sDevice As String = Packet.Value("Device")
        sAgentId = Packet.Value("Agent")
        sAcdGroup = Packet.Value("AcdGroup")

        Dim rPacket As New dbPacket
        Dim sReason As String = ""
        Select Case UCase(Packet.Value("Command"))
            Case "AGENTLOGIN"
                ErrCode = Tsapi.cstaSetAgentState(m_hPbx, Me.NextInvokeId("AgentLogin:" & sDevice), sDevice, 0, sAgentId, sAcdGroup, Packet.Value("PIN"), 0)
                If ErrCode = 0 Then
                    rPacket.Value("Agent") = sAgentId
                    PostEquipmentInformation("AgentLogin," & sDevice & "," & rPacket.DebugOutput)
                    PostDeviceEvent("AgentLogin", sDevice, rPacket)
                End If
            Case "AGENTSTATE"
                Select Case UCase(Packet.Value("AgentState"))
                    Case "AVAILABLE"
                        ErrCode = Tsapi.cstaSetAgentState(m_hPbx, Me.NextInvokeId("AgentState:" & sDevice), sDevice, 3, sAgentId, sAcdGroup, "", 0)
                    Case "BREAK"
                        ' Buffer for the encoded break reason, filled by attV6SetAgentState and
                        ' passed as private data.
                        sReason = New String(ChrW(0), 60)
                        Dim lReason As Integer
                        lReason = Val(Packet.Value("Reason"))
                        ErrCode = Tsapi.attV6SetAgentState(sReason, 1, lReason, False)
                        ErrCode = Tsapi.cstaSetAgentState(m_hPbx, Me.NextInvokeId("AgentState:" & sDevice), sDevice, 2, sAgentId, sAcdGroup, "", sReason)
                    Case "BUSY"
                        ErrCode = Tsapi.cstaSetAgentState(m_hPbx, Me.NextInvokeId("AgentState:" & sDevice), sDevice, 4, sAgentId, sAcdGroup, "", sReason)
                    Case "WRAPUP"
                        ErrCode = Tsapi.cstaSetAgentState(m_hPbx, Me.NextInvokeId("AgentState:" & sDevice), sDevice, 5, sAgentId, sAcdGroup, "", sReason)
                End Select
                If ErrCode = 0 Then ErrCode = Tsapi.cstaQueryAgentState(m_hPbx, Me.NextInvokeId("AgentState:" & sAgentId), sAgentId, 0)
            Case "AGENTLOGOUT"
                ErrCode = Tsapi.cstaSetAgentState(m_hPbx, Me.NextInvokeId("AgentLogout:" & sDevice), sDevice, 1, sAgentId, sAcdGroup, "", 0)
            Case Else
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        End Select
        If ErrCode = 0 Then
            Return New dbResult("SUCCESS")
        Else
            Return New dbResult("FAILURE", "UNDERLYING", Tsapi.tsapiGetText("ACS", ErrCode))
        End If
N:      Common.DealError(Err.Description & " @ AgentCommand")
        Resume Next
    End Function
    ''' <summary>
    ''' Runs a call-control command on the 'device-callid' in Connection, plus the consultation call
    ''' in Consultation for commands that need two calls. Returns PENDING when the request was
    ''' accepted. Example: '201-17' gives callId 17 and device '201' followed by a zero character;
    ''' an empty value gives callId 0.
    ''' </summary>
    Public Function ConnectionCommand(ByVal Packet As dbPacket) As dbResult Implements Interfaces.IEquipment.ConnectionCommand
        On Error GoTo N
        Dim ErrCode As Integer, Connection As String, Destination As String
        Dim ConnId As Tsapi.avConnection, itConnId As Tsapi.avConnection
        Destination = DigitsOnly(Packet.Value("Destination"))
        Connection = Packet.Value("Connection", "")
        ConnId.callId = Val(Mid(Connection, InStr(Connection & "-", "-") + 1))
        ConnId.Device = Left(Connection, InStr(Connection & "-", "-") - 1) & ChrW(0)
        Connection = Packet.Value("Consultation", "")
        itConnId.callId = Val(Mid(Connection, InStr(Connection & "-", "-") + 1))
        itConnId.Device = Left(Connection, InStr(Connection & "-", "-") - 1) & ChrW(0)

        ' The default device is the parsed connection device, trailing zero character included.
        Dim sDevice As String = Packet.Value("Device", ConnId.Device)
        Select Case UCase(Packet.Value("Command"))
            Case "RESET"
                ' RESET clears every tracked connection of the device through the wildcard path of
                ' PostConnectionEvent.
                PostConnectionEvent(Packet.Value("Device"), "*", "CLEARED")

            Case "ANSWER"
                ErrCode = Tsapi.cstaAnswerCall(m_hPbx, Me.NextInvokeId("Answer:" & sDevice), ConnId, 0)
            Case "CONFERENCE", "CONFERENCECOMPLETE"
                ErrCode = Tsapi.cstaConferenceCall(m_hPbx, Me.NextInvokeId("Conference:" & sDevice), ConnId, itConnId, 0)
            Case "DEFLECT"
                ErrCode = Tsapi.cstaDeflectCall(m_hPbx, Me.NextInvokeId("Deflect:" & sDevice), ConnId, Destination, 0)
            Case "HANGUP"
                ErrCode = Tsapi.cstaClearConnection(m_hPbx, Me.NextInvokeId("Hangup:" & sDevice), ConnId, 0)
            Case "HOLD"
                ErrCode = Tsapi.cstaHoldCall(m_hPbx, Me.NextInvokeId("Hold:" & sDevice), ConnId, False, 0)
            Case "MAKECALL", "FEATURE"
                ErrCode = Tsapi.cstaMakeCall(m_hPbx, NextInvokeId("MakeCall:" & sDevice), Packet.Value("Device"), Destination, 0)
            Case "PICKUP"
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
            Case "TRANSFERCANCEL"
                ErrCode = Tsapi.cstaReconnectCall(m_hPbx, Me.NextInvokeId("TransferCancel:" & sDevice), itConnId, ConnId, 0)
            Case "SETUPTRANSFER"
                ErrCode = Tsapi.cstaConsultationCall(m_hPbx, Me.NextInvokeId("SetupTransfer:" & sDevice), ConnId, Destination, 0)
            Case "UNHOLD"
                ErrCode = Tsapi.cstaRetrieveCall(m_hPbx, Me.NextInvokeId("Unhold:" & sDevice), ConnId, 0)
            Case "SENDMESSAGE"
            Case "SENDDTMF"
                Dim blank As Tsapi.avConnIDList
                Dim sRsp As String = Space(1100)
                ' DTMF is sent as private data: attSendDTMFTone fills sRsp, which then goes out
                ' through the escape service.
                ErrCode = Tsapi.attSendDTMFTone(sRsp, ConnId, blank, Packet.Value("Dtmf"), -1, -1)
                If ErrCode = 0 Then ErrCode = Tsapi.cstaEscapeService(m_hPbx, Me.NextInvokeId("SendDTMF:" & sDevice), sRsp)

            Case "TRANSFERBLIND"
                ' Tagged with the call id rather than the device, so the consultation confirmation
                ' can complete the transfer with the original call.
                ErrCode = Tsapi.cstaConsultationCall(m_hPbx, Me.NextInvokeId("TransferBlind:" & ConnId.callId), ConnId, Destination, 0)
            Case "TRANSFERCOMPLETE"
                ErrCode = Tsapi.cstaTransferCall(m_hPbx, Me.NextInvokeId("TransferComplete:" & sDevice), ConnId, itConnId, 0)
        End Select
        If ErrCode = 0 Then
            Return New dbResult("PENDING")
        Else
            Return New dbResult("FAILURE", "UNDERLYING", Tsapi.tsapiGetText("ACS", ErrCode))
        End If
N:      Common.DealError(Err.Description & " @ ConnectionCommand")
        Resume Next
    End Function
    ''' <summary>
    ''' Reports only the success or failure of the directory session connection as Information
    ''' events.
    ''' </summary>
    Private Sub m_DirSession_AsyncEvent(ByVal sEventCategory As String, ByVal sEvent As String, ByVal xPacket As dbPacket) Handles m_DirSession.AsyncEvent
        On Error GoTo N
        Dim rPacket As New dbPacket
        Select Case UCase(sEvent)
            Case "CONNECTED"
                PostEquipmentInformation("Directory session connected")
            Case "CONNECTIONFAILED"
                PostEquipmentInformation("Directory session failed")
        End Select
        Exit Sub
N:      Common.DealError(Err.Description & " @ m_DirSession_AsyncEvent")
        Resume Next
    End Sub
    Private m_Buffer As String = ""
    ''' <summary>
    ''' Drives the terminal session that downloads the directory. Incoming text is added to
    ''' m_Buffer, and option requests get fixed replies. While Tag is empty, login prompts are
    ''' answered from the User and Password settings, and the command prompt starts the station
    ''' list. Tag then steps through Extension, Agent, Group and Trunk, and ProcessDirectory parses
    ''' each page before the next is requested.
    ''' </summary>
    Public Sub m_DirSession_AsyncText(ByVal sText As String) Handles m_DirSession.AsyncText
        On Error GoTo N
        SyncLock EventSynch
            m_Buffer = m_Buffer & sText
            ' The first three characters, as hex, decide whether this chunk is an option request;
            ' two spellings of each request are accepted.
            Dim HexChar As String = (Trim(GetHex(Left(sText, 3))))
            If HexChar = "3F 3F 03" Or HexChar = "FD FD 03" Then
                ' Interrupt request
                m_DirSession.Send(ChrW(255) & ChrW(253) & ChrW(3), True)
                m_DirSession.Send(ChrW(255) & ChrW(251) & ChrW(1) & ChrW(255) & ChrW(254) & ChrW(5) & ChrW(255) & ChrW(252) & ChrW(33), True)
            ElseIf HexChar = "3F 3F 18" Or HexChar = "FD FD 18" Then
                ' Terminal type
                m_DirSession.Send(ChrW(255) & ChrW(251) & ChrW(24) & ChrW(255) & ChrW(251) & ChrW(31), True)
                m_DirSession.Send(ChrW(255) & ChrW(252) & ChrW(32) & ChrW(255) & ChrW(252) & ChrW(35) & ChrW(255) & ChrW(251) & ChrW(39), True)
            ElseIf HexChar = "3F 3F 1F" Or HexChar = "FD FD 1F" Then
                ' Window size
                m_DirSession.Send(ChrW(255) & ChrW(250) & ChrW(31) & ChrW(0) & ChrW(80) & ChrW(0) & ChrW(25) & ChrW(255) & ChrW(240), True)
            ElseIf HexChar = "3F 3F 27" Or HexChar = "FD FD 27" Then
                ' Environment
                m_DirSession.Send(ChrW(255) & ChrW(250) & ChrW(39) & ChrW(0) & ChrW(255) & ChrW(240), True)
                m_DirSession.Send(ChrW(255) & ChrW(250) & ChrW(24) & ChrW(0) & "ANSI" & ChrW(255) & ChrW(240), True)

            ElseIf InStr(sText, "Login:", CompareMethod.Text) > 0 And Len(m_DirSession.Tag & "") = 0 Then
                ' Interpret sText for the login prompt.
                Dim sTest As String = m_Config.Value("User", "") : If Len(sTest) = 0 Then sTest = "dadmin"
                ' Login prompts are only answered before the download starts, while Tag is still
                ' empty.
                PostEquipmentInformation("Directory login: " & sTest)
                m_DirSession.Send(sTest & vbCrLf)
            ElseIf InStr(sText, "Password:", CompareMethod.Text) > 0 AndAlso Len(m_DirSession.Tag & "") = 0 Then
                ' Interpret sText for the configured password.
                Dim sTest As String
                sTest = m_Config.Value("Password", "") : sTest = IIf(Len(sTest) = 0, "definity1", sTest)
                m_DirSession.Send(sTest & vbCrLf)
            ElseIf InStr(sText, "Pin:", CompareMethod.Text) > 0 AndAlso Len(m_DirSession.Tag & "") = 0 Then
                ' Interpret sText for the configured password.
                Dim sTest As String
                sTest = m_Config.Value("Password", "definity1")
                m_DirSession.Send(sTest & vbCrLf)
            ElseIf InStr(sText, "Terminal Type ") > 0 And Len(m_DirSession.Tag & "") = 0 Then
                m_DirSession.Send("VT220" & vbCrLf)
            ElseIf InStr(sText, "Command:") > 0 And Len(m_DirSession.Tag & "") = 0 Then
                PostEquipmentInformation("Downloading extensions")
                m_DirSession.Tag = "Extension"
                m_Buffer = ""
                m_DirSession.Send("list station" & vbCrLf)
            ElseIf InStr(sText, "press NEXT PAGE to continue") > 0 Then
                ' A full page has arrived, so it is parsed and the next page is requested with the
                ' terminal's next-page key sequence.
                ProcessDirectory(m_Buffer, m_DirSession.Tag)
                m_Buffer = ""
                m_DirSession.Send(ChrW(27) & "[6~")
            ElseIf InStr(sText, "Command successfully completed") > 0 Then
                ' A list has finished. The last page is parsed and the next list is started; after
                ' the trunk list the session logs off.
                ProcessDirectory(m_Buffer, m_DirSession.Tag)
                Select Case m_DirSession.Tag
                    Case "Extension"
                        PostEquipmentInformation("Downloading agents")
                        m_DirSession.Tag = "Agent"
                        m_Buffer = ""
                        m_DirSession.Send("list agent" & vbCrLf)
                    Case "Agent"
                        PostEquipmentInformation("Downloading groups")
                        m_DirSession.Tag = "Group"
                        m_Buffer = ""
                        m_DirSession.Send("list hunt-group" & vbCrLf)
                    Case "Group"
                        PostEquipmentInformation("Downloading trunk groups")
                        m_DirSession.Tag = "Trunk"
                        m_Buffer = ""
                        m_DirSession.Send("list trunk" & vbCrLf)
                    Case Else
                        PostEquipmentInformation("Download complete")
                        m_DirSession.Send("logoff" & vbCrLf)
                        m_DirSession.Close()
                        m_Buffer = ""
                End Select
            End If
        End SyncLock
        Exit Sub
N:      Common.DealError(Err.Description & "  @  m_DirSession_AsyncText")
        Resume Next
    End Sub
    ''' <summary>
    ''' Parses one screen of list output into a Directory event, with one entry per line whose short
    ''' name is purely numeric. Fields are found by the column part of cursor-positioning sequences;
    ''' for example, text after ';19H' or ';23H' is a name. An escape character ends a field.
    ''' Trunks, agents and groups whose monitor flag reads false are marked DontMonitor.
    ''' </summary>
    Public Sub ProcessDirectory(ByVal sText As String, ByVal sType As String)
        On Error GoTo N
        Dim DirPacket As New dbPacket("Directory")
        Dim MainPacket As dbPacket = DirPacket.SubPacket(sType & "s", True)
        Dim sShort As String, sTemp As String
        Dim sName As String, Page As dbPacket = Nothing
        Dim sPrevious As String = ""
        For Each sLine As String In sText.Split(Chr(13))
            ' Test for short name
            sShort = ""
            If InStr(sLine, ";6H") > 0 Then
                sShort = Trim(Mid(sLine, InStr(sLine, ";6H") + 3, 6))
            ElseIf InStr(sLine, ";1H") > 0 Then
                sShort = Trim(Mid(sLine, InStr(sLine, ";1H") + 3, 7))
            ElseIf InStr(sLine, ";0H") > 0 Then
                sShort = Trim(Mid(sLine, InStr(sLine, ";0H") + 3, 6))
            End If

            ' Test for name
            If InStr(sLine, ";19H") > 0 Then
                sName = Trim(Mid(sLine, InStr(sLine, ";19H") + 4, 25))
            ElseIf InStr(sLine, ";23H") Then
                sName = Trim(Mid(sLine, InStr(sLine, ";23H") + 4, 25))
            ElseIf InStr(sLine, ";15H") Then
                sName = Trim(Mid(sLine, InStr(sLine, ";15H") + 4, 15))
            ElseIf InStr(sLine, ";25H") Then
                sName = Trim(Mid(sLine, InStr(sLine, ";25H") + 4, 25))
            Else
                sName = ""
            End If
            ' test for monitor flag
            sTemp = ""
            If InStr(sLine, ";30H") > 0 Then
                sTemp = Trim(Mid(sLine, InStr(sLine, ";30H") + 4, 1))
                If InStr(sPrevious, ";6H") Then
                    ' Correct for a known error when Group is monitorable, but agent is not
                    sName = Trim(Mid(sPrevious, InStr(sPrevious, ";6H") + 3, 25))
                End If
            End If

            ' Dashes are removed from short names, so '1-234' becomes '1234'.
            sShort = Replace(Left(sShort, InStr(sShort & ChrW(27), ChrW(27)) - 1), "-", "")
            sName = Left(sName, InStr(sName & ChrW(27), ChrW(27)) - 1)
            ' Only lines longer than ten characters become the previous line used by the group
            ' correction above.
            If Len(sLine) > 10 Then sPrevious = sLine
            ' Keeps only canonical numbers: '201' passes, while '0201' and an empty string fail
            ' because Val turns them into '201' and '0'.
            If CStr(Val(sShort)) & "" = sShort Then
                Page = New dbPacket(sType)
                Page.Value("ShortName") = sShort
                ' Selectively indicate that a device cannot be monitored.
                If sType = "Trunk" Or sType = "Agent" Then Page.Value("DontMonitor") = "1"
                If sType = "Group" And IsFalse(sTemp) Then
                    Page.Value("DontMonitor") = "1"
                End If

                Page.Value("Name") = sName
                MainPacket.Append(Page)
            End If
        Next
        PostEquipmentEvent("Directory", DirPacket)
        Exit Sub
N:      Common.DealError(Err.Description & "  @  ProcessDirectory")
        Resume Next
    End Sub
    ''' <summary>
    ''' Hands out request ids from 1 to 9999. When a tag is given, it records 'Tag:detail' in
    ''' Requests so ProcessTsapi can route the confirmation. Any value with bit &amp;H80 set jumps
    ''' forward by &amp;H80: 127 is followed by 256, and 383 by 512. After 9999 the counter restarts
    ''' at 1.
    ''' </summary>
    Public Function NextInvokeId(ByVal sRequestId As String) As Integer
        On Error GoTo N

        Static InvokeId As Integer = 1
        SyncLock Me.Requests
            InvokeId = InvokeId + 1
            If (InvokeId And &H80) Then InvokeId = InvokeId + &H80 ' Increase Invoke range for trace
            If (InvokeId > 9999) Then InvokeId = 1
            ' Requests doubles as the lock shared with the lookup in ProcessTsapi.
            If Len(sRequestId) > 0 Then Me.Requests(InvokeId) = sRequestId
        End SyncLock
        If m_Debug >= 5 Then Common.DiagnosticsOutput("InvokeId:  " & CStr(InvokeId) & " = " & sRequestId)
        Return InvokeId

N:      Common.DealError(Err.Description & "  @  NextInvokeId")
        Resume Next
    End Function

    ' The following code is a direct interface to the Avaya TSAPI implementation.
    ' It is not generic, supports no abstracted functionality, nor maps to any other
    ' CTI hooks.  This code is to the CSTA interface implemented by Avaya for their
    ' TSAPI interface.
    Public Requests As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Filled on monitor confirmation. It routes monitor events, and Disconnect and Unmonitor use
    ''' it to stop monitors.
    ''' </summary>
    Private Monitors As New Dictionary(Of Integer, String)  ' Key is the monitor id, value is the device
    ''' <summary>
    ''' Stream handle: 0 when closed, -1 while opening, otherwise the open stream.
    ''' </summary>
    Private m_hPbx As Integer = 0
    Private m_PbxIp As String = ""
    Private m_PbxPort As Integer = 5023
    Private m_Ip As String = ""
    Private m_Sleep As Integer = 1
    Private m_Quit As Boolean = False
    ''' <summary>
    ''' Incremented by each Connect_Worker; older workers stop when it changes.
    ''' </summary>
    Private m_Generation As Integer = 0
    ''' <summary>
    ''' Comma lists that start and end with ',' so membership is tested by searching for ',id,'.
    ''' </summary>
    Private m_Agents As String = ","
    Private m_Groups As String = ","
    ''' <summary>
    ''' Trunk access code from TrunkAccess, stripped from numbers when the RemoveTrunk options are
    ''' on.
    ''' </summary>
    Private m_Trunk As String = ""
    Private m_RemoveTrunkIn As Boolean = False
    Private m_RemoveTrunkOut As Boolean = False
    ''' <summary>
    ''' Serves only as the lock object for the directory session handler.
    ''' </summary>
    Private EventSynch As New Threading.ManualResetEvent(False)

    ''' <summary>
    ''' Selects an alternate Custom extraction in tsapiCallEvent.
    ''' </summary>
    Private m_Custom As String = ""
End Class
