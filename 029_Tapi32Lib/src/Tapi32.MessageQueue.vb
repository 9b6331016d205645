' Builds null-terminated text inside character buffers used as variable-length structures, and
' delivers line and call messages to clients. A message takes one of several routes: it goes
' straight to a TapiObject's EventProc, into a locked queue signalled by an event, to a window
' through WM_COPYDATA, or to the global callback. QueueMessageDelay passes the work to the thread
' pool, which waits and then calls QueueMessage. The session's AsyncEvent handler turns a
' DISCONNECTED event into close and call-state messages for the tracked objects, shaped by the
' m_Special mode. Every method logs failures through HandleError and resumes at the next statement
' rather than aborting.
Imports UCBase.Base
Imports UCBase.BaseServices
Imports UCBase.FinesseServices
Imports UCBase.UI
Imports UCClient
Imports UCClient.Session
Imports System.Runtime.InteropServices
Imports System.Threading

Imports Tapi32Lib.TapiDef

Partial Public Class Tapi32
    ''' <summary>
    ''' Copies sText into mem one character per slot from iOffset, following each character with a
    ''' null slot when bWide, then adds a terminator. iOffset advances past what was written, iSize
    ''' counts every slot written including the terminator, and the return value is the starting
    ''' offset. For example, bWide True, "ab" and iOffset 10 write a,0,b,0,0,0 at slots 10 to 15,
    ''' leave iOffset at 16 and iSize at 6, and return 10.
    ''' </summary>
    Public Function AddNextData(ByVal bWide As Boolean, ByRef mem() As Char, ByRef iOffset As Int32, ByRef iSize As Int32, ByVal sText As String,
                                Optional ByVal iMax As Integer = 999) As Int32
        On Error GoTo L0
        GoTo L1
L0:
        HandleError("Tapi32.AddNextData", Err())
        Resume Next
L1:
        Dim x As Int32
        Dim y As Int32

        ' Copying stops once iOffset reaches this lowered limit, so longer text is truncated, and
        ' the terminator is then written after the last copied character.
        iMax -= 2
        x = iOffset
        iSize = 0
        ' With no room left, nothing is written, iSize stays 0 and the result is 0.
        If iOffset >= iMax Then Return 0
        For y = 1 To Len(sText)
            If iOffset >= iMax Then Exit For
            mem(iOffset) = Mid$(sText, y, 1)
            iOffset += 1
            iSize += 1
            If bWide Then
                mem(iOffset) = vbNullChar
                iOffset += 1
                iSize += 1
            End If
        Next
        ' One terminating null slot is added, or two in wide mode.
        mem(iOffset) = vbNullChar
        iOffset += 1
        iSize += 1
        If bWide Then
            mem(iOffset) = vbNullChar
            iOffset += 1
            iSize += 1
        End If
        Return x
    End Function
    ''' <summary>
    ''' Works the same as the overload above, but the returned offset is shifted by iStructBase and
    ''' the limit is lowered by it as well. For example, iStructBase 20, iOffset 4 and iMax 100 give
    ''' a copy limit of 78 and a return of 24.
    ''' </summary>
    Public Function AddNextData(ByVal bWide As Boolean, ByRef mem() As Char, ByRef iOffset As Int32, ByRef iSize As Int32, ByVal sText As String,
                                ByVal iMax As Int32, ByVal iStructBase As Int32) As Int32
        On Error GoTo L0
        GoTo L1
L0:
        HandleError("Tapi32.AddNextData", Err())
        Resume Next
L1:
        Dim x As Int32
        Dim y As Int32
        iMax -= iStructBase + 2
        x = iOffset + iStructBase
        iSize = 0
        If iOffset >= iMax Then Return 0
        For y = 1 To Len(sText)
            If iOffset >= iMax Then Exit For
            mem(iOffset) = Mid$(sText, y, 1)
            iOffset += 1
            iSize += 1
            If bWide Then
                mem(iOffset) = vbNullChar
                iOffset += 1
                iSize += 1
            End If
        Next
        mem(iOffset) = vbNullChar
        iOffset += 1
        iSize += 1
        If bWide Then
            mem(iOffset) = vbNullChar
            iOffset += 1
            iSize += 1
        End If
        Return x
    End Function
    ''' <summary>
    ''' Calls the device's EventProc directly on the calling thread, using its TSP handle as the
    ''' line and 0 as the call. A missing device or callback drops the message silently. The debug
    ''' lines at levels 1 and 2 bracket the callback.
    ''' </summary>
    Public Sub SendTspLineMessage(ByVal dev As TapiObject, ByVal dwMsg As Integer, ByVal iParam1 As Integer, ByVal iParam2 As Integer, ByVal iParam3 As Integer)
        On Error GoTo L0
        GoTo L1
L0:
        HandleError("Tapi32.SendTspLineMessage", Err())
        Resume Next
L1:
        If dev Is Nothing Then Return
        If dev.EventProc Is Nothing Then Return
        DebugOutput(1, "Queue   - htLine: " & dev.TspHandle & ", htCall: " & 0 & ", Msg: " & dwMsg & ", P1: " & iParam1 & ", P2: " & iParam2 & ", P3: " & iParam3)
        dev.EventProc(dev.TspHandle, 0, dwMsg, iParam1, iParam2, iParam3)
        DebugOutput(2, "QReturn - htLine: " & dev.TspHandle & ", htCall: " & 0 & ", Msg: " & dwMsg & ", P1: " & iParam1 & ", P2: " & iParam2 & ", P3: " & iParam3)

    End Sub
    ''' <summary>
    ''' Same as SendTspLineMessage, but passes the connection's TSP handle as the call handle and
    ''' also drops the message when conn is Nothing.
    ''' </summary>
    Public Sub SendTspConnMessage(ByVal dev As TapiObject, ByVal conn As TapiObject, ByVal dwMsg As Integer, ByVal iParam1 As Integer, ByVal iParam2 As Integer, ByVal iParam3 As Integer)
        On Error GoTo L0
        GoTo L1
L0:
        HandleError("Tapi32.SendTspConnMessage", Err())
        Resume Next
L1:
        If dev Is Nothing Then Return
        If conn Is Nothing Then Return
        If dev.EventProc Is Nothing Then Return
        DebugOutput(1, "Queue   - htLine: " & dev.TspHandle & ", htCall: " & conn.TspHandle & ", Msg: " & dwMsg & ", P1: " & iParam1 & ", P2: " & iParam2 & ", P3: " & iParam3)
        dev.EventProc(dev.TspHandle, conn.TspHandle, dwMsg, iParam1, iParam2, iParam3)
        DebugOutput(2, "QReturn - htLine: " & dev.TspHandle & ", htCall: " & conn.TspHandle & ", Msg: " & dwMsg & ", P1: " & iParam1 & ", P2: " & iParam2 & ", P3: " & iParam3)

    End Sub
    ''' <summary>
    ''' Returns at once. The array order is the order QueueMessageDelay2 unpacks, so both must
    ''' change together.
    ''' </summary>
    Public Sub QueueMessageDelay(ByVal hDevice As Int32, ByVal iMessage As Int32, ByVal hInstance As Int32,
                     ByVal iParam1 As Int32, ByVal iParam2 As Int32, ByVal iParam3 As Int32, ByVal iDelayMs As Integer)
        On Error GoTo L0
        GoTo L1
L0:
        HandleError("Tapi32.QueueMessageDelay", Err())
        Resume Next
L1:
        ThreadPool.QueueUserWorkItem(
            New WaitCallback(AddressOf QueueMessageDelay2), New Object() {hDevice, iMessage, hInstance, iParam1, iParam2, iParam3, iDelayMs})
    End Sub
    Public Sub QueueMessageDelay2(ByVal state As Object)
        On Error GoTo L0
        GoTo L1
L0:
        HandleError("Tapi32.QueueMessageDelay2", Err())
        Resume Next
L1:
        Dim iParam1 As Int32
        Dim iParam2 As Int32
        Dim iParam3 As Int32
        Dim iMessage As Int32
        Dim hDevice As Int32
        Dim hInstance As Int32
        Dim iDelayMs As Integer

        hDevice = CType(state(0), Integer)
        iMessage = CType(state(1), Integer)
        hInstance = CType(state(2), Integer)
        iParam1 = CType(state(3), Integer)
        iParam2 = CType(state(4), Integer)
        iParam3 = CType(state(5), Integer)
        iDelayMs = CType(state(6), Integer)
        ' A nonzero delay is treated as True and sleeps the pool thread; zero delivers at once.
        If iDelayMs Then Thread.Sleep(iDelayMs)
        QueueMessage(hDevice, iMessage, hInstance, iParam1, iParam2, iParam3)
    End Sub
    ''' <summary>
    ''' Delivery routes are independent: the event queue runs whenever m_UseEvent is set, and then
    ''' either the window or the global callback is used.
    ''' </summary>
    Public Sub QueueMessage(ByVal hDevice As Int32, ByVal iMessage As Int32, ByVal hInstance As Int32,
                 ByVal iParam1 As Int32, ByVal iParam2 As Int32, ByVal iParam3 As Int32)
        On Error GoTo L0
        GoTo L1
L0:
        HandleError("Tapi32.QueueMessage", Err())
        Resume Next
L1:
        Dim lm As LINEMESSAGE
        Dim hwnd As IntPtr
        Dim parms() As Int32
        Dim cd As CopyData

        DebugOutput(1, "Queue - Dev: " & hDevice & ", Msg: " & iMessage & ", Inst: " & hInstance & ", P1: " & iParam1 & ", P2: " & iParam2 & ", P3: " & iParam3)
        ' The counter is bumped inside the same lock as the enqueue, so counters are unique and
        ' rise in queue order. Setting m_Event wakes whatever waits on the queue.
        If m_UseEvent Then
            SyncLock m_Messages.SyncRoot
                lm = New LINEMESSAGE()
                glmCounter += 1
                lm.iCounter = glmCounter
                lm.hDevice = hDevice
                lm.dwCallbackInstance = hInstance
                lm.dwMessageID = iMessage
                lm.dwParam1 = iParam1
                lm.dwParam2 = iParam2
                lm.dwParam3 = iParam3
                DebugOutput(1, "Queue - Dev (" & lm.iCounter & "): " & hDevice & ", Msg: " & iMessage & ", Inst: " & hInstance & ", P1: " & iParam1 & ", P2: " & iParam2 & ", P3: " & iParam3)
                m_Messages.Enqueue(lm)
                m_Event.Set()
            End SyncLock
        End If
        ' m_UseWindow is passed as the target window handle. The six Int32 values fill 24 bytes of
        ' unmanaged memory, tagged with dwData 909. Because SendMessage does not return until the
        ' window has handled the message, the buffer can be freed right after.
        If m_UseWindow Then
            cd = New CopyData()
            parms = {hDevice, iMessage, hInstance, iParam1, iParam2, iParam3}
            hwnd = Marshal.AllocHGlobal(24)
            Marshal.Copy(parms, 0, hwnd, 6)
            cd.dwData = 909
            cd.lpData = hwnd
            cd.cbData = 24
            SendMessage(m_UseWindow, WM_COPYDATA, 0, cd)
            Marshal.FreeHGlobal(cd.lpData)
        Else
            If gEventProc IsNot Nothing Then
                InvokeEventProc(hDevice, iMessage, hInstance, iParam1, iParam2, iParam3)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Unpacks the six values in QueueMessageDelay's order and invokes gEventProc while holding a
    ''' lock on the delegate itself, so two calls through this method never run the callback at
    ''' once.
    ''' </summary>
    Public Sub FireEventProc(ByVal state As Object)
        On Error GoTo L0
        GoTo L1
L0:
        HandleError("Tapi32.FireEventProc", Err())
        Resume Next
L1:
        Dim iParam1 As Int32
        Dim iParam2 As Int32
        Dim iParam3 As Int32
        Dim iMessage As Int32
        Dim hDevice As Int32
        Dim hInstance As Int32

        hDevice = CType(state(0), Integer)
        iMessage = CType(state(1), Integer)
        hInstance = CType(state(2), Integer)
        iParam1 = CType(state(3), Integer)
        iParam2 = CType(state(4), Integer)
        iParam3 = CType(state(5), Integer)
        SyncLock gEventProc
            gEventProc.DynamicInvoke(hDevice, iMessage, hInstance, iParam1, iParam2, iParam3)
        End SyncLock
    End Sub
    Private Sub m_Session_AsyncEvent(ByVal sEventCategory As String, ByVal sEventName As String, ByVal xPacket As UCClient.dbPacket) Handles m_Session.AsyncEvent
        On Error GoTo L0
        GoTo L1
L0:
        HandleError("Tapi32.m_Session_AsyncEvent", Err())
        Resume Next
L1:

        Dim i As Integer
        Dim obj As TapiObject
        Dim obj2 As TapiObject
        Dim deviceId As String
        Dim htCall As Integer
        Dim htLine As Integer
        DebugOutput(2, "Event " & sEventCategory & ": " & sEventName & ", " & xPacket.DebugOutput(""))
        If sEventName = "DISCONNECTED" Then
            ' Only DISCONNECTED is handled; every other event is just logged.
            For i = 0 To UBound(TapiObjects) - 1
                If TapiObjects(i) Is Nothing Then
                Else
                    If TapiObjects(i).Type = "Line" Then
                        If m_Special = specialTSP Then
                            ' TSP mode calls the line's EventProc directly instead of queueing.
                            SendTspLineMessage(TapiObjects(i), 2, 1, 0, 0)
                        Else
                            ' The other modes queue two separate message-8 notifications for the
                            ' line, with first parameters 128 and 262144.
                            QueueMessage(TapiObjects(i).Handle, 8, TapiObjects(i).LineInstance, 128, 0, 0)
                            QueueMessage(TapiObjects(i).Handle, 8, TapiObjects(i).LineInstance, 262144, 0, 0)
                        End If
                    ElseIf TapiObjects(i).Type = "Connection" Then
                        obj = TapiObjects(i)
                        If m_Special = specialTSP Then
                            ' The connection's DeviceId locates its line object, whose EventProc
                            ' and TSP handle carry the call message.
                            deviceId = obj.oObject.Value("DeviceId").ToString()
                            obj2 = FetchObject(deviceId)
                            SendTspConnMessage(obj2, obj, 2, 1, 0, 0)
                        ElseIf m_Special = specialADP Then
                            ' ADP mode sends two message-2 notifications, with parameters 16384,1
                            ' and then 1,0.
                            htLine = obj.Handle
                            htCall = obj.LineInstance
                            QueueMessage(htLine, 2, htCall, 16384, 1, 0)
                            QueueMessage(htLine, 2, htCall, 1, 0, 0)
                        ElseIf m_Special = specialOak Then
                            ' Oak mode delivers the call message 1500 ms later on a pool thread.
                            QueueMessageDelay(obj.Handle, 2, obj.LineInstance, 1, 0, 0, 1500)
                        Else
                            QueueMessage(obj.Handle, 2, obj.LineInstance, 1, 0, 0)
                        End If
                        ' The state is set to COMPLETED as soon as the message is sent or queued;
                        ' in Oak mode the delayed message is still pending at this point.
                        obj.oObject.Value("State") = "COMPLETED"
                    End If
                End If
            Next
        End If
    End Sub

End Class
