' Holds the device and connection tables, the command queue and the session id, and raises every
' change as a packet through EquipmentEvent. PostEquipmentEvent, PostDeviceEvent and
' PostConnectionEvent each stamp an EventNo that runs from 1 to 100000 and then starts again, plus
' an Entity, before raising. PostConnectionEvent also maintains Connections: it merges each update
' into the stored connection and decides which event the client sees. Device and connection events
' are raised on the caller's thread unless m_EventPool is set; equipment events, delayed clears
' and dialled-digit checks go through the thread pool.
Imports UCClient
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System.IO
Imports UCClient.Interfaces

Public Class Equipment
    Implements IEquipment

    Protected m_Id As String = ""
    Dim EventNo As Integer = 0
    Public m_Debug As Integer = 0
    Public m_DebugDir As String = ""
    ''' <summary>
    ''' Slot 0 is unused and loops start at 1. A cleared slot holds an empty Connection, which the
    ''' next new connection reuses.
    ''' </summary>
    Public Connections(0) As Connection
    Friend m_Config As New dbPacket
    ''' <summary>
    ''' Together with MonitorTodo, makes Monitor requests run one at a time.
    ''' </summary>
    Private MonitorWait As Boolean = False
    Private MonitorTodo As String = ""
    Private SnapshotWait As Boolean = False
    Private SnapshotTodo As String = ""
    Private m_Disconnect As Boolean = False
    Private m_EventPool As Boolean = False

    ' Critical Sections
    Private InTimer As New Object

    ' Port Connections
    Private gAppId As Integer = 0
    Private cteIncident As Integer = 0
    ''' <summary>
    ''' Per-device state, keyed by short name. MonitorId is the library's monitor id, with 0 meaning
    ''' not monitored. AcquireId is 0 with no session, -1 while an acquire is pending, and the
    ''' session id once acquired.
    ''' </summary>
    Public Class tDevice
        Public ShortName As String = ""
        Public MonitorId As Short = 0
        Public AcquireId As Short = 0
        Public PendingCmd As dbPacket = Nothing
    End Class
    ''' <summary>
    ''' One queued command: target device, time queued, library transaction id (-1 until sent) and
    ''' the request packet.
    ''' </summary>
    Public Class tCmdQueue
        Public Device As tDevice
        Public Time As DateTime
        Public TransId As Integer
        Public Packet As dbPacket
    End Class
    Private Devices As New Dictionary(Of String, tDevice)
    ''' <summary>
    ''' Entries start at index 1 and ConnectionCommand grows the array. The array also serves as the
    ''' lock for queue and session changes.
    ''' </summary>
    Private CmdQueue(10) As tCmdQueue
    ''' <summary>
    ''' Flat map of agent keys, maintained by AgentEventHandler.
    ''' </summary>
    Private AgentIds As New dbPacket

    ' Variables
    Private m_IsV5 As Boolean = False
    Private m_ClearDelay As Integer = 1000
    Private m_ConnectedDigits As Boolean = False
    Private m_Quit As Boolean = False

    ' CTE Events
    Dim gEventMsgHandler As New CteApi.Delegate_EventMsgHandler(AddressOf EventMsgHandler)
    ' Offsets in structures for shared handlers
    Private Const EventOffset As Integer = 0
    ''' <summary>
    ''' Response structures are read 6 bytes further into the event data than event structures.
    ''' </summary>
    Private Const ResponseOffset As Integer = 6

    Public Event EquipmentEvent(ByVal Packet As dbPacket) Implements IEquipment.EquipmentEvent

    ''' <summary>
    ''' Raises an Information event with the text, and from debug level 1 also writes it to
    ''' diagnostics.
    ''' </summary>
    Public Sub PostEquipmentInformation(ByVal sText As String)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ PostEquipmentInformation") : Resume Next
L1:
        Dim EventPacket As New dbPacket
        EventPacket.Value("Values\Text") = sText
        If m_Debug > 0 Then DiagnosticsOutput(sText)

        DebugOutput("All", "Info: " & sText)
        PostEquipmentEvent("Information", EventPacket)
    End Sub

    Public Sub PostEquipmentError(ByVal sText As String)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ PostEquipmentError") : Resume Next
L1:
        Dim EventPacket As New dbPacket
        EventPacket.Value("Values\Text") = sText
        EventPacket.Value("Translate") = "1"
        DebugOutput("Error", sText)
        PostEquipmentEvent("Error", EventPacket)
    End Sub

    Public Sub PostEquipmentState(ByVal sState As String)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ PostEquipmentState") : Resume Next
L1:
        Dim EventPacket As New dbPacket
        EventPacket.Value("Values\State") = sState

        DebugOutput("All", "State: " & sState)
        PostEquipmentEvent("Update", EventPacket)
    End Sub

    ''' <summary>
    ''' Works on a clone of the caller's packet, stamps EventNo, Event and Entity EQUIPMENT, and
    ''' raises it on the thread pool.
    ''' </summary>
    Public Sub PostEquipmentEvent(ByVal sEvent As String, Optional ByVal Vars As dbPacket = Nothing)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ PostEquipmentEvent") : Resume Next
L1:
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
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
    End Sub

    ''' <summary>
    ''' Stamps and raises a device event. Unlike the other two Post methods, it writes into the
    ''' caller's packet rather than a clone, and it posts nothing for an empty device name.
    ''' </summary>
    Public Sub PostDeviceEvent(ByVal sEvent As String, ByVal sDevice As String, Optional ByVal Vars As dbPacket = Nothing)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ PostDeviceEvent") : Resume Next
L1:
        If Vars Is Nothing Then Vars = New dbPacket
        If Len(sDevice) = 0 Then Exit Sub
        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "DEVICE"
        Vars.Value("Device") = sDevice

        DebugOutput(sDevice, sEvent & ": " & Vars.OuterXml)
        ' As with connections, raised on the calling thread unless m_EventPool is set: pool threads
        ' could hand a device's events on out of order (a late ONLINE after its ONHOOK).
        If m_EventPool = True Then
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Else
            RaisePoolEvent(Vars)
        End If
    End Sub

    ''' <summary>
    ''' Updates connection ConnId on device sDevice and raises the matching CONNECTION event.
    ''' CLEARED becomes a Remove event and frees the slot, a state starting with "_" becomes a
    ''' Private event, and anything else is an Update in which "UPDATE" keeps the stored state.
    ''' ConnId "*" with CLEARED clears every connection of the device, or of all devices when
    ''' sDevice is "*". Unknown connections are created unless the state is UPDATE without
    ''' PreviousConnection, or _NoCreate is set.
    ''' </summary>
    Public Sub PostConnectionEvent(ByVal sDevice As String, ByVal ConnId As String, ByVal sState As String, _
                                   Optional ByVal Vars As dbPacket = Nothing)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ PostConnectionEvent") : Resume Next
L1:
        If (Len(sDevice) = 0) Or Len(ConnId) = 0 Then Exit Sub
        If (Vars Is Nothing) OrElse Not Vars.Valid Then
            Vars = New dbPacket
        Else
            Vars = Vars.Clone()
        End If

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

        Dim nEmpty, Index As Integer
        ' Either a full id to rename, or "#" followed by a state, which matches a connection of
        ' this device in that state, such as "#HELD".
        Dim PreviousConnId As String = Vars.Value("PreviousConnection")
        If Len(ConnId) > 0 Then
            nEmpty = 0
            ' One pass does three jobs: it stops at an exact id match, stops at the connection to
            ' rename, and remembers the first empty slot for a new connection.
            For Index = 1 To UBound(Connections)
                If Connections(Index).Id = ConnId Then Exit For
                If Len(PreviousConnId) > 0 Then
                    If (Connections(Index).Id = PreviousConnId) Then
                    ElseIf Left(PreviousConnId, 1) = "#" Then
                        If (Connections(Index).Value("Device") = sDevice) AndAlso _
                                (Connections(Index).Value("State") = Mid(PreviousConnId, 2)) Then
                        Else
                            GoTo L2
                        End If
                    Else
                        GoTo L2
                    End If
                    ' The renamed connection keeps its stored details and now answers to ConnId.
                    Connections(Index).Value("Id") = ConnId
                    Exit For
                End If

L2:             If UCase(sState) = "CLEARED" Then

                    If (ConnId = "*") And Len(Connections(Index).Id) > 0 Then
                        If ((sDevice = "*") Or (Connections(Index).Value("Device") = sDevice)) Then
                            ' Each matching connection is cleared by a recursive call, which
                            ' raises its own Remove event. nEmpty -1 then makes this call exit
                            ' without creating a "*" connection.
                            PostConnectionEvent(Connections(Index).Value("Device"), Connections(Index).Id, "CLEARED")
                            nEmpty = -1
                        End If
                    End If

                End If
                If (nEmpty = 0) AndAlso (Len(Connections(Index).Id) = 0) Then nEmpty = Index
            Next Index
            If nEmpty = -1 Then Exit Sub
            ' No match was found: the loop ended with Index one past the last slot.
            If Index > UBound(Connections) Then
                If IsTrue(Vars.Value("_NoCreate")) Then Exit Sub
                If UCase(sState) = "UPDATE" Then
                    If Len(PreviousConnId) = 0 Then Exit Sub
                    ' A rename target that was not found is created under the new id with state
                    ' CREATED.
                    sState = "CREATED"
                End If
                If nEmpty > 0 Then
                    Index = nEmpty
                Else
                    ' Grows by one slot; with slots 1 to 4 in use, the new connection goes into
                    ' slot 5.
                    ReDim Preserve Connections(Index)
                    Connections(Index) = New Connection
                End If
                Connections(Index).Value("DynamicId") = Vars.Value("DynamicId")
                Connections(Index).Value("Id") = ConnId
                Connections(Index).Value("Start") = Now
                Connections(Index).Value("Device") = sDevice
                Connections(Index).Created = Now

            End If
        End If
        ' A HIDDEN connection ignores every update except CLEARED.
        If (sState <> "CLEARED") AndAlso (Connections(Index).Value("State") = "HIDDEN") Then Exit Sub
        ' The digit is appended to DialedDigits and _DigitXfer is set, unless the connection is
        ' CONNECTED and Force is off. SendDialedDigit then checks three seconds later, and no
        ' event is raised now.
        If UCase(sState) = "DIALEDDIGIT" Then
            Dim Force As Boolean = IsTrue(Vars.Value("Force"))
            If Force Or UCase(Connections(Index).Value("State")) <> "CONNECTED" Then
                Connections(Index).Value("DialedDigits") = Connections(Index).Value("DialedDigits") & Vars.Value("Digit")
                Connections(Index).Value("_DigitXfer") = "1"
            End If
            ThreadPool.QueueUserWorkItem(AddressOf SendDialedDigit, Connections(Index))
            Exit Sub
        ElseIf UCase(sState) = "ACTIVE" Then
            Dim H As Connection

            sState = "UPDATE"
            Vars.Value("State") = sState

            For Each H In Connections
                If H Is Nothing Then
                ElseIf ((H.Value("Device") = sDevice) And (H.Value("State") = "CONNECTED") And _
                            (H.Id <> ConnId)) Then
                    PostConnectionEvent(sDevice, H.Id, "HELDXFER")
                ElseIf ((H.Value("Device") = sDevice) And _
                           ((H.Value("State") = "HELD") Or (H.Value("State") = "HELDXFER")) And _
                           (H.Id = ConnId)) Then
                    Vars.Value("State") = "CONNECTED"
                End If
            Next
        ElseIf UCase(sState) = "CONNECTED" Then
            ' Digits collected before the call connected become its CalledTel and are then reset
            ' so they are not applied again.
            Dim sDialed As String = Connections(Index).Value("DialedDigits")
            If Len(sDialed) > 0 Then
                Vars.Value("CalledTel") = sDialed
                Connections(Index).Value("DialedDigits") = ""
            End If
        End If

        Vars.Value("Id") = ""
        Vars.Value("Device") = sDevice
        Vars.Value("DynamicId") = Connections(Index).Value("DynamicId")
        Connections(Index).Merge(Vars)

        ' An explicit state is stored on the connection. For UPDATE the packet reports the stored
        ' state instead, so every raised event carries the current state.
        If (Len(sState) > 0) And (UCase(sState) <> "UPDATE") Then
            Connections(Index).Value("State") = sState
        Else
            Vars.Value("State") = Connections(Index).Value("State")
        End If

        If UCase(sState) = "CLEARED" Then
            ' The slot gets an empty Connection, whose empty Id lets the next new connection reuse
            ' it.
            Connections(Index) = New Connection
        ElseIf UCase(sState) = "HIDDEN" Then
            Vars.Value("Event") = "Remove"
        End If
        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Entity") = "CONNECTION"
        Vars.Value("Connection") = ConnId

        ' From debug level 5, each connection's events are appended to a file of its own. In the
        ' file name, "/", ":", "*", "<" and ">" in the id become "_".
        If (m_Debug > 4) And (ConnId <> "*") Then
            My.Computer.FileSystem.WriteAllText(m_DebugDir & _
                   "Conn" & Replace(Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_"), "*", "_"), _
                   "<", "_"), ">", "_") & ".txt", Now.ToLongTimeString & "." & Now.Millisecond & ": " & _
                   Vars.OuterXml & vbCrLf, True)
        End If
        ' DontSend stops here, after the connection has been updated.
        If IsTrue(Vars.Value("DontSend")) Then Exit Sub
        ' A positive Delay defers the event by that many milliseconds on a pool thread.
        If Val(Vars.Value("Delay")) > 0 Then
            ThreadPool.QueueUserWorkItem(AddressOf RaiseDelayEvent, Vars)
        ElseIf m_EventPool = True Then
            ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Else
            RaisePoolEvent(Vars)
        End If
    End Sub

    ''' <summary>
    ''' Finds a tracked connection of sDevice by exact id. When ConnId is "#" followed by a state
    ''' and the device name does not itself start with "#", it finds the first connection of that
    ''' device in that state instead.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal ConnId As String) As Connection
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetConnection") : Resume Next
L1:
        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Return Nothing
        For ConnIndex As Integer = 1 To UBound(Connections)
            If (Connections(ConnIndex)) Is Nothing Then Continue For
            If Len(Connections(ConnIndex).Id) = 0 Then Continue For
            If Connections(ConnIndex).Value("Device") <> sDevice Then Continue For
            If Left(ConnId, 1) = "#" AndAlso (Left(sDevice, 1) <> "#") Then
                If (Connections(ConnIndex).Value("State") = Mid(ConnId, 2)) Then
                    Return Connections(ConnIndex)
                End If
            Else
                If Connections(ConnIndex).Id = ConnId Then Return Connections(ConnIndex)
            End If
        Next ConnIndex
        Return Nothing
    End Function

    ''' <summary>
    ''' Same search, comparing Val of the stored id with hDevice; an empty device or an hDevice of 0
    ''' returns Nothing.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal hDevice As UInt32) As Connection
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetConnection") : Resume Next
L1:
        If Len(sDevice) = 0 Or hDevice = 0 Then Return Nothing
        For ConnIndex As Integer = 1 To UBound(Connections)
            If (Connections(ConnIndex)) Is Nothing Then Continue For
            If Len(Connections(ConnIndex).Id) = 0 Then Continue For
            If Connections(ConnIndex).Value("Device") <> sDevice Then Continue For
            If Val(Connections(ConnIndex).Id & "") = hDevice Then Return Connections(ConnIndex)
        Next ConnIndex
        Return Nothing
    End Function

    Public Sub RaisePoolEvent(ByVal state As Object)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  RaisePoolEvent") : Resume Next
L1:
        Dim EventPacket As dbPacket = state
        RaiseEvent EquipmentEvent(EventPacket)
    End Sub

    ''' <summary>
    ''' Sleeps for the packet's Delay in milliseconds before raising, so a delayed clear can reach
    ''' the client after events raised later.
    ''' </summary>
    Public Sub RaiseDelayEvent(ByVal state As Object)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  RaiseDelayEvent") : Resume Next
L1:
        Dim EventPacket As dbPacket = state
        Threading.Thread.Sleep(EventPacket.Value("Delay"))
        RaiseEvent EquipmentEvent(EventPacket)
    End Sub

    ''' <summary>
    ''' Waits for the packet's Delay, then submits it as a connection command.
    ''' </summary>
    Public Sub RaiseDelayCommand(ByVal state As Object)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  RaiseDelayCommand") : Resume Next
L1:
        Dim CommandPacket As dbPacket = state
        Threading.Thread.Sleep(CommandPacket.Value("Delay"))
        ConnectionCommand(CommandPacket)
    End Sub

    ''' <summary>
    ''' Runs on a pool thread after a digit is recorded. It exits at once if there are no digits.
    ''' Otherwise, if no further digit has arrived three seconds later and the connection is not
    ''' CONNECTED, it posts the collected digits as CalledTel with the connection's current state.
    ''' </summary>
    Public Sub SendDialedDigit(ByVal state As Object)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  SendDialedDigit") : Resume Next
L1:
        Dim Conn As Connection = state
        Dim sDial As String = Conn.Value("DialedDigits")
        If Len(sDial) = 0 Then Exit Sub

        Dim OneSecond As ManualResetEvent = New ManualResetEvent(False)
        ' Nothing signals this event, so the wait always lasts 3000 ms.
        OneSecond.WaitOne(3000, False)

        If UCase(Conn.Value("Values\State")) = "CONNECTED" Then Exit Sub
        ' With "12" recorded and a "3" arriving later, the check started for "12" exits here, and
        ' the check started for "123" posts.
        If Len(sDial) <> Len(Conn.Value("DialedDigits")) Then Exit Sub
        PostConnectionEvent(Conn.Value("Device"), Conn.Id, Conn.Value("State"), _
                            New dbValues("CalledTel=" & sDial))

    End Sub

    ''' <summary>
    ''' Keeps digits, "*" and "#". With AllowSpace it also keeps ".", "(", ")" and "+" when the next
    ''' non-space character is a digit, and keeps single spaces but never a leading one. So "(555)
    ''' 12" becomes "(555) 12".
    ''' </summary>
    Protected Function DigitsOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  basGlobal.DigitsOnly") : Resume Next
L1:
        DigitsOnly = ""
        While Len(Txt) <> 0
            If InStr("0123456789*#", Left(Txt, 1)) <> 0 Then DigitsOnly &= Left(Txt, 1)
            If AllowSpace And InStr(".()+", Left(Txt, 1)) And InStr("0123456789", Left(Trim(Mid(Txt, 2, 10)) & "x", 1)) > 0 Then _
                DigitsOnly &= Left(Txt, 1)
            If AllowSpace And (Left(Txt, 1) = " ") And (Right(" " & DigitsOnly, 1) <> " ") Then DigitsOnly &= " "
            Txt = Mid(Txt, 2)
        End While
    End Function

    ''' <summary>
    ''' Keeps the letters a to z in either case; with AllowSpace it also keeps single spaces, but
    ''' never a leading one.
    ''' </summary>
    Protected Function AlphaOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  basGlobal.AlphaOnly") : Resume Next
L1:
        AlphaOnly = ""
        While Len(Txt) > 0
            If InStr("abcdefghijklmnopqrstuvwxyz", Left(Txt, 1), CompareMethod.Text) <> 0 Then AlphaOnly &= Left(Txt, 1)
            If AllowSpace And (Left(Txt, 1) = " ") And (Right(" " & AlphaOnly, 1) <> " ") Then AlphaOnly &= " "
            Txt = Mid(Txt, 2)
        End While
    End Function

    ''' <summary>
    ''' Gate for monitor requests with a class type. It returns True when the caller should stop,
    ''' either because the request was queued or because "#Next" found the queue empty. It returns
    ''' False when the caller should proceed, leaving MonitorWait set. Entries are stored as
    ''' "device,class;", so "#Next" on "201,DN;202,DN;" yields sDevice "201" and sClassType "DN".
    ''' </summary>
    Public Function MonitorWaitCheck(ByRef sDevice As String, ByRef sClassType As String) As Boolean
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Equipment.MonitorWaitCheck") : Resume Next
L1:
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
            MonitorTodo &= sDevice & "," & sClassType & ";"
            Return True
        End If
        MonitorWait = True
        Return False
    End Function

    ''' <summary>
    ''' Same gate for snapshots, with queued entries stored as "device;".
    ''' </summary>
    Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Equipment.SnapshotWaitCheck") : Resume Next
L1:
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
    End Function

    ''' <summary>
    ''' From debug level 3, appends a timestamped line to Dev&lt;name&gt;.txt in m_DebugDir, with
    ''' "/", "*", ":" and "@" replaced in the name. A file over 10,000,000 bytes is deleted before
    ''' writing.
    ''' </summary>
    Public Sub DebugOutput(ByVal sDevice As String, ByVal sText As String)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Equipment.DebugOutput") : Resume Next
L1:
        If m_Debug < 3 Then Exit Sub

        On Error Resume Next
        Dim sFile As String = m_DebugDir & "Dev" & Replace(Replace(Replace(sDevice, "/", "_"), "*", "-"), ":", ".") & ".txt"
        sFile = Replace(sFile, "@", "_")
        If IO.File.Exists(sFile) AndAlso FileLen(sFile) > 10000000 Then Kill(sFile)
        My.Computer.FileSystem.WriteAllText(sFile, Now.ToString & "  " & sText & vbCrLf, True)
    End Sub

    ''' <summary>
    ''' Setting the level also points m_DebugDir at a Log folder beside the application and creates
    ''' that folder if it is missing.
    ''' </summary>
    Public Property DebugMode() As Integer Implements IEquipment.DebugMode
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
