' Keeps this equipment's table of calls in step with device state reports and turns each report
' into an event packet raised through EquipmentEvent. PostConnectionEvent takes one lock, finds,
' renames or allocates a slot in the Connections array (scanned from index 1), merges the report
' into it, stamps an event number and raises the packet on the caller's thread, on the thread
' pool, or after a delay. Dialed digits are buffered on the slot, and a pool thread re-posts them
' as CalledTel if the buffer is unchanged three seconds later. GetConnection looks slots up by
' device plus id, state alias or numeric handle. The wait-check functions queue device requests in
' semicolon-separated strings while one is pending, and the debug routines append to text files.
Imports System.Threading
Imports System.IO
Imports UCClient

Partial Public Class Equipment
    Implements UCClient.Interfaces.IEquipment


    '' REMOTE DEBUGGER
    '' REMOTE DEBUGGER


    Public Sub PostConnectionEvent(ByVal sDevice As String, ByVal ConnId As String, ByVal sState As String, Optional ByVal Vars As dbPacket = Nothing)
        ' SyncLock is reentrant, so the recursive PostConnectionEvent calls made inside the locked
        ' body on the same thread do not block.
        SyncLock ConnectionsLock
            PostConnectionEventLocked(sDevice, ConnId, sState, Vars)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Shared by every post, so changes to Connections and EventNo from different threads are
    ''' applied one at a time.
    ''' </summary>
    Private ReadOnly ConnectionsLock As New Object

    Private Sub PostConnectionEventLocked(ByVal sDevice As String, ByVal ConnId As String, ByVal sState As String, ByVal Vars As dbPacket)
        ' Errors are logged by DealError and Resume Next continues with the following statement,
        ' so a failing step does not stop the rest of the update.
        On Error GoTo DealError

        Dim i, WantConn As Integer
        Dim sCalledDevice, PreviousConnId As String

        ' An empty device or id is ignored, so the Len(ConnId) test further down always passes.
        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then
            Exit Sub
        End If

        ' A missing or invalid packet is replaced by a new one; otherwise all later writes go to
        ' the result of Clone rather than to Vars as passed in.
        If Vars Is Nothing OrElse Vars.Valid = False Then
            Vars = New dbPacket
        Else
            Vars = Vars.Clone("")
        End If

        ' CLEARED (any case) becomes Remove. A leading underscore makes a private event, e.g.
        ' "_Ringing" gives Private\State "Ringing". Anything else is Update, with State set unless
        ' the state is UPDATE itself.
        If UCase(sState) = "CLEARED" Then
            Vars.Value("Event") = "Remove"
        Else
            If Left(sState, 1) = "_" Then
                Vars.Value("Event") = "Private"
                Vars.Value("Private\State") = Mid(sState, 2)
            Else
                Vars.Value("Event") = "Update"
                If UCase(sState) <> "UPDATE" Then
                    Vars.Value("State") = sState
                End If
            End If
        End If

        Vars.Value("Device") = sDevice

        ' PreviousConnection lets a report rename an existing slot, either by its old id or, as
        ' "#STATE", by the slot of this device whose State equals STATE.
        PreviousConnId = Vars.Value("PreviousConnection")

        If Len(ConnId) > 0 Then
            WantConn = 0
            ' On Exit For, i is the matching slot. If the loop completes, i is UBound+1, which is
            ' tested below. WantConn keeps the first slot with an empty Id, or -1 once a wildcard
            ' clear has run.
            For i = 1 To UBound(Connections)
                If Connections(i).Id = ConnId Then
                    Exit For

                ElseIf Len(PreviousConnId) > 0 Then
                    ' The empty branches are the match cases and fall through to the rename, e.g.
                    ' PreviousConnection "#RINGING" on device "201" gives the 201 slot in state
                    ' RINGING the new ConnId.
                    If Connections(i).Id = PreviousConnId Then

                    ElseIf Left(PreviousConnId, 1) = "#" Then
                        If Connections(i).Value("Device") = sDevice AndAlso Connections(i).Value("State") = Mid(PreviousConnId, 2) Then

                        Else
                            GoTo SkipPrevious
                        End If
                    Else
                        GoTo SkipPrevious
                    End If
                    Connections(i).Value("Id") = ConnId
                    Exit For
                End If
SkipPrevious:
                ' CLEARED with ConnId "*" clears every slot that has an id, on this device or on
                ' every device when sDevice is "*", one recursive call per slot.
                If UCase(sState) = "CLEARED" Then
                    If ConnId = "*" And Len(Connections(i).Id) > 0 Then
                        If sDevice = "*" Or Connections(i).Value("Device") = sDevice Then
                            PostConnectionEvent(Connections(i).Value("Device"), Connections(i).Id, "CLEARED")
                            WantConn = -1
                        End If
                    End If
                End If

                ' Only the first empty slot is remembered, and -1 is never overwritten.
                If WantConn = 0 AndAlso Len(Connections(i).Id) = 0 Then WantConn = i
            Next i
            ' After a wildcard clear the recursive calls have already posted their events, so this
            ' call posts none.
            If WantConn = -1 Then
                Exit Sub
            End If

            ' No slot matched. _NoCreate stops creation, and an UPDATE for an unknown id creates a
            ' slot only when a PreviousConnection was given, reporting it as CREATED.
            If i > UBound(Connections) Then
                If IsTrue(Vars.Value("_NoCreate")) = True Then Exit Sub
                If UCase(sState) = "UPDATE" Then
                    If Len(PreviousConnId) = 0 Then Exit Sub
                    sState = "CREATED"
                End If

                ' The first empty slot is reused. Otherwise the array grows by one and the new
                ' slot goes at index i.
                If WantConn > 0 Then
                    i = WantConn
                Else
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

        ' A HIDDEN slot ignores every report except "CLEARED", and this test is case-sensitive,
        ' unlike the others.
        If sState <> "CLEARED" AndAlso Connections(i).Value("State") = "HIDDEN" Then Exit Sub

        ' Digits are appended unless the call is already CONNECTED or Force is set. The slot goes
        ' to SendDialedDigit and no event is raised now.
        If UCase(sState) = "DIALEDDIGIT" Then
            If IsTrue(Vars.Value("Force")) Or UCase(Connections(i).Value("State")) <> "CONNECTED" Then
                Connections(i).Value("DialedDigits") = Connections(i).Value("DialedDigits") & Vars.Value("Digit")
                Connections(i).Value("_DigitXfer") = "1"
            End If
            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf SendDialedDigit), Connections(i))
            Exit Sub

        ElseIf UCase(sState) = "ACTIVE" Then
            ' ACTIVE is posted as UPDATE. Any other CONNECTED call on the same device is sent to
            ' HELDXFER, and this call, if it was HELD or HELDXFER, is reported as CONNECTED.
            sState = "UPDATE"
            Vars.Value("State") = sState

            For Each conn As Connection In Connections
                If IsNothing(conn) Then Continue For
                If conn.Value("Device") = sDevice And conn.Value("State") = "CONNECTED" And Not conn.Id = ConnId Then
                    PostConnectionEvent(sDevice, conn.Id, "HELDXFER")
                ElseIf conn.Value("Device") = sDevice And (conn.Value("State") = "HELD" Or conn.Value("State") = "HELDXFER") And conn.Id = ConnId Then
                    Vars.Value("State") = "CONNECTED"
                End If
            Next
        ElseIf UCase(sState) = "CONNECTED" Then
            ' Buffered digits become CalledTel on the connect event and the buffer is emptied. A
            ' pending SendDialedDigit then sees a different length and stays silent.
            sCalledDevice = Connections(i).Value("DialedDigits")
            If Len(sCalledDevice) > 0 Then
                Vars.Value("CalledTel") = sCalledDevice
                Connections(i).Value("DialedDigits") = ""
            End If
        End If
        ' The packet's Id is blanked and Device and DynamicId are set from the slot before
        ' merging, so the outgoing packet carries the slot's DynamicId.
        Vars.Value("Id") = ""
        Vars.Value("Device") = sDevice
        Vars.Value("DynamicId") = Connections(i).Value("DynamicId")
        Connections(i).Merge(Vars, False)
        ' A real state is stored on the slot. For an empty state or UPDATE, the slot's current
        ' state is copied into the packet instead.
        If Len(sState) > 0 And UCase(sState) <> "UPDATE" Then
            Connections(i).Value("State") = sState
        Else
            Vars.Value("State") = Connections(i).Value("State")
        End If
        ' A cleared slot is replaced by a new Connection but still reports Remove. A HIDDEN slot
        ' stays stored, reports Remove, and is then skipped by the HIDDEN check above.
        If UCase(sState) = "CLEARED" Then
            Connections(i) = New Connection
        ElseIf UCase(sState) = "HIDDEN" Then
            Vars.Value("Event") = "Remove"
        End If

        ' Wraps after 100000, e.g. 99999, 100000, 1.
        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Entity") = "CONNECTION"
        Vars.Value("Connection") = ConnId

        ' Above debug level 4 each connection appends to its own file, with / : * < > turned into
        ' "_", e.g. id "SIP/201-01" writes ConnSIP_201-01.txt.
        If m_Debug > 4 And ConnId <> "*" Then
            My.Computer.FileSystem.WriteAllText(m_DebugDir & "Conn" & Replace(Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_"), "*", "_"), "<", "_"), ">", "_") & ".txt", Now.ToLongTimeString() & "." & Now.Millisecond & ": " & Vars.OuterXml & vbCrLf, True)
        End If
        ' DontSend updates the slot without raising any event.
        If IsTrue(Vars.Value("DontSend")) Then Exit Sub

        ' A positive Delay raises the event on a pool thread after sleeping that many
        ' milliseconds. Without m_EventPool the event is raised here, while the lock is still
        ' held.
        If Val(Vars.Value("Delay")) > 0 Then
            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf RaiseDelayEvent), Vars)
        ElseIf m_EventPool Then
            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf RaisePoolEvent), Vars)
        Else
            RaisePoolEvent(Vars)
        End If

        Exit Sub


DealError:
        DealError(Err.Description & " @ PostConnectionEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Matches only slots with a non-empty Id on the same device. A ConnId "#STATE" (when the
    ''' device itself does not start with "#") returns the first such slot in that state. Otherwise
    ''' the Id must match exactly. Empty input or no match returns Nothing.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal ConnId As String) As Connection
        On Error GoTo DealError

        Dim i As Integer

        If Len(sDevice) = 0 OrElse Len(ConnId) = 0 Then Return Nothing

        For i = 1 To UBound(Connections)
            If Not Connections(i) Is Nothing AndAlso Len(Connections(i).Id) <> 0 Then
                If Not Connections(i).Value("Device") = sDevice Then
                    Continue For
                ElseIf Left(ConnId, 1) = "#" AndAlso Left(sDevice, 1) <> "#" Then
                    If Connections(i).Value("State") = Mid(ConnId, 2) Then
                        Return Connections(i)
                    End If
                    Continue For
                End If

                If Connections(i).Id = ConnId Then
                    Return Connections(i)
                End If
            End If
        Next

        Return Nothing

DealError:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function

    ''' <summary>
    ''' Matches by the numeric value of the slot's Id, e.g. Id "1234" matches hDevice 1234. A zero
    ''' handle or empty device returns Nothing.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal hDevice As UInteger) As Connection
        On Error GoTo DealError

        Dim i As Integer

        If Len(sDevice) = 0 OrElse hDevice = 0 Then Return Nothing

        For i = 1 To UBound(Connections)
            If Not Connections(i) Is Nothing AndAlso Len(Connections(i).Id) <> 0 Then
                If Not Connections(i).Value("Device") = sDevice Then
                    Continue For
                ElseIf Val(Connections(i).Id & "") = hDevice Then
                    Return Connections(i)
                End If
            End If
        Next

        Return Nothing

DealError:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function

    ''' <summary>
    ''' Used both as a WaitCallback and as a direct call, and expects the state object to be a
    ''' dbPacket.
    ''' </summary>
    Sub RaisePoolEvent(ByVal state As Object)
        On Error GoTo DealError

        Dim Packet As dbPacket = state

        RaiseEvent EquipmentEvent(Packet)
        Exit Sub

DealError:
        DealError(Err.Description & "  @  RaisePoolEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs on a pool thread and blocks it for Delay milliseconds before raising the event.
    ''' </summary>
    Sub RaiseDelayEvent(ByVal state As Object)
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
    ''' Same delay pattern as RaiseDelayEvent, but the packet goes to ConnectionCommand instead of
    ''' being raised.
    ''' </summary>
    Sub RaiseDelayCommand(ByVal state As Object)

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
    ''' Receives the Connection slot itself. If after three seconds the call is CONNECTED or the
    ''' digit buffer changed length, a later digit or the connect event owns the report. Otherwise
    ''' the current state is re-posted with CalledTel. E.g. "12" buffered and a "3" arriving within
    ''' three seconds: this call exits and the later one reports "123".
    ''' </summary>
    Public Sub SendDialedDigit(ByVal state As Object)
        On Error GoTo DealError

        Dim Packet As Connection = state

        Dim dialedDigits As String = Packet.Value("DialedDigits")
        If Len(dialedDigits) = 0 Then Exit Sub

        ' The event is never set, so this is a plain three-second wait.
        Dim waitEvent = New ManualResetEvent(False)
        waitEvent.WaitOne(3000, False)
        waitEvent.Close()

        Dim state1 = UCase(Packet.Value("Values\State"))

        If state1 = "CONNECTED" Then Exit Sub

        If Len(dialedDigits) <> Len(Packet.Value("DialedDigits")) Then Exit Sub

        PostConnectionEvent(Packet.Value("Device"), Packet.Id, Packet.Value("State"), New dbValues("CalledTel=" & dialedDigits))

        Exit Sub

DealError:
        DealError(Err.Description & "  @  SendDialedDigit")
        Resume Next
    End Sub


    ''' <summary>
    ''' Keeps 0-9, * and #. With AllowSpace it also keeps . ( ) + when the next non-blank character
    ''' is a digit, and collapses blanks to one with no leading blank. E.g. "+1 (555) abc" gives "+1
    ''' (555 ", and without AllowSpace gives "1555".
    ''' </summary>
    Protected Function DigitsOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo DealError

        Dim sTmp As String

        sTmp = ""
        While Len(Txt) <> 0
            If InStr("0123456789*#", Left(Txt, 1)) <> 0 Then sTmp = sTmp & Left(Txt, 1)
            ' Appending "x" makes an empty remainder test as a non-digit, since InStr with an
            ' empty search string returns 1.
            If AllowSpace And InStr(".()+", Left(Txt, 1)) <> 0 And InStr("0123456789", Left(Trim(Mid(Txt, 2, 10)) & "x", 1)) > 0 Then sTmp = sTmp & Left(Txt, 1)
            If AllowSpace And Left(Txt, 1) = " " And Right(" " & sTmp, 1) <> " " Then sTmp = sTmp & " "
            Txt = Mid(Txt, 2)
        End While
        DigitsOnly = sTmp

        Exit Function

DealError:
        DealError(Err.Description & "  @  basGlobal.DigitsOnly")
        Resume Next
    End Function
    '=========================================================
    ' ' Function : AlphaOnly
    ' ' Purpose  : returns only the Alphabetic letters (and spaces if allowed)
    ' ' Arguments: Txt(string): the to be scanned text
    '=========================================================
    Protected Function AlphaOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        ' Only ASCII letters are kept, e.g. "Hello,  World 2" with AllowSpace gives "Hello World
        ' ".
        On Error GoTo DealError

        Dim sTmp As String

        sTmp = ""

        While Len(Txt) > 0
            If InStr("abcdefghijklmnopqrstuvwxyz", Left(Txt, 1), CompareMethod.Text) Then sTmp &= Left(Txt, 1)
            If AllowSpace And Left(Txt, 1) = " " AndAlso Right(" " & sTmp, 1) <> " " Then sTmp &= " "
            Txt = Mid(Txt, 2)
        End While
        AlphaOnly = sTmp

        Exit Function

DealError:
        DealError(Err.Description & "  @  basGlobal.AlphaOnly")
        Resume Next
    End Function

    '' REMOTE DEBUGGER
    Public Function MonitorWaitCheck(ByRef sDevice As String, ByRef sClassType As String) As Boolean
        ' A new request while none is pending sets MonitorWait and returns False so the caller
        ' proceeds. While one is pending, requests are queued as "device,class;" and True is
        ' returned. "#Next" pops the next pair into the ByRef arguments, e.g. "201,A;202,B;"
        ' yields 201 and A; an empty queue clears MonitorWait and returns True.
        On Error GoTo DealError

        If sDevice = "#Next" Then
            sDevice = Left(MonitorTodo, InStr(MonitorTodo & ";", ";") - 1)
            MonitorTodo = Mid(MonitorTodo, InStr(MonitorTodo & ";", ";") + 1)
            sClassType = Mid(sDevice, InStr(sDevice & ",", ",") + 1)
            sDevice = Left(sDevice, InStr(sDevice & ",", ",") - 1)
            If Len(sDevice) = 0 Then
                MonitorWait = False
                Return True
            End If
        ElseIf MonitorWait = True Then
            MonitorTodo = MonitorTodo & sDevice & "," & sClassType & ";"
            Return True
        End If

        MonitorWait = True

        Return False

DealError:
        DealError(Err.Description & " @ Equipment.MonitorWaitCheck")
        Resume Next
    End Function

    ''' <summary>
    ''' Same queue protocol as MonitorWaitCheck, holding device names only.
    ''' </summary>
    Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean
        On Error GoTo DealError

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

DealError:
        DealError(Err.Description & " @ Equipment.SnapshotWaitCheck")
        Resume Next
    End Function

    Public Sub DebugOutput(ByVal sDevice As String, ByVal sText As String)
        On Error GoTo DealError

        ' Only at debug level 3 or above. Resume Next then overrides the handler, so file errors
        ' are skipped silently.
        If m_Debug < 3 Then Exit Sub
        On Error Resume Next
        Dim FileNm As String = m_DebugDir & "Dev" & Replace(Replace(Replace(sDevice, "/", "_"), "*", "-"), ":", ".") & ".txt"
        FileNm = Replace(FileNm, "@", "_")
        ' The file is deleted once it passes 10,000,000 bytes, and appending starts again, e.g.
        ' device "SIP/201@host" writes DevSIP_201_host.txt.
        If File.Exists(FileNm) AndAlso FileLen(FileNm) > 10000000 Then Kill(FileNm)
        My.Computer.FileSystem.WriteAllText(FileNm, Now.ToString & "  " & sText & vbCrLf, True)

        Exit Sub
DealError:
        DealError(Err.Description & " @ Equipment.DebugOutput")
        Resume Next
    End Sub
    '' REMOTE DEBUGGER

End Class
