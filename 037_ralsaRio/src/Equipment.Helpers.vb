' Provides device lookup, the command-queue runner, session release and event decoding for the
' command and event handlers. Devices are kept by trimmed name in Devices. DoCmd drains a device's
' entries from CmdQueue and schedules ReleaseAcquire, which waits and then releases the session
' under the same CmdQueue lock.
Imports UCClient
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic

Partial Public Class Equipment

    ''' <summary>
    ''' Returns the record for a name after ZTrim, adding a new record under that name when it is
    ''' unknown.
    ''' </summary>
    Public Function GetDevice(ByVal Dn As String) As tDevice
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetDevice") : Resume Next
L1:
        Dn = ZTrim(Dn)

        SyncLock Devices
            Dim Dev As tDevice
            If Devices.ContainsKey(Dn) Then Return Devices.Item(Dn)
            Dev = New tDevice
            Dev.ShortName = Dn
            Devices.Add(Dn, Dev)
            Return Dev
        End SyncLock
    End Function

    ''' <summary>
    ''' Finds a device by monitor id when MonId is positive, otherwise by acquire id when AcqId is
    ''' positive. When both are given only MonId is used, and when neither is positive the result is
    ''' Nothing.
    ''' </summary>
    Public Function GetDevice(ByVal MonId As Short, ByVal AcqId As Short) As tDevice
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetDevice2") : Resume Next
L1:

        SyncLock Devices
            For Each Dev As tDevice In Devices.Values
                If MonId > 0 Then
                    If Dev.MonitorId <> MonId Then Continue For
                    Return Dev
                ElseIf (AcqId > 0) AndAlso (Dev.AcquireId = AcqId) Then
                    Return Dev
                End If
            Next
        End SyncLock
        Return Nothing
    End Function

    Public Sub DoCmd(ByVal Dev As tDevice)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ DoCmd") : Resume Next
L1:
        SyncLock CmdQueue
            ' Runs and frees every queued entry whose device has the same short name, in slot
            ' order.
            For I As Integer = 1 To UBound(CmdQueue)
                If CmdQueue(I) Is Nothing Then Continue For
                If CmdQueue(I).Device.ShortName = Dev.ShortName Then
                    ' CteCommand is not asynchronous
                    CteCommand(CmdQueue(I))
                    CmdQueue(I) = Nothing
                End If
            Next I
        End SyncLock

        ' The release is scheduled even when no entry was queued.
        ThreadPool.QueueUserWorkItem(AddressOf ReleaseAcquire, Dev)
    End Sub

    Public Sub ReleaseAcquire(ByVal state As Object)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ ReleaseAcquire") : Resume Next
L1:
        Dim Dev As tDevice = state
        ' During this wait the session is still held, so a ConnectionCommand arriving now runs at
        ' once under the lock.
        Thread.Sleep(250)
        SyncLock CmdQueue
        If Dev.AcquireId > 0 Then
            Dim nRc As Integer : CteApi.mtRelease(Dev.AcquireId, nRc)
        End If
        ' Also clears a pending -1, so the next command starts a new acquire.
        Dev.AcquireId = 0
        End SyncLock
    End Sub

    Public Function CteResult(ByVal Rc As Short) As dbResult
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ CteResult") : Resume Next
L1:
        If Rc = 0 Then
            CteResult = New dbResult("SUCCESS")
        Else
            CteResult = New dbResult("FAILURE", "UNDERLYING")
        End If
    End Function

    Private Function GetEvent(ByVal EventMsg As CteApi.tVbEventMessage, ByVal _Type As Type, ByVal iOffset As Integer) As Object
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetEvent") : Resume Next
L1:
        ' Copies the event data into a pinned 3001-byte buffer and reads the requested structure
        ' starting iOffset bytes in. Pinning keeps the buffer in place while its address is in
        ' use.
        Dim Bytes(3000) As Byte
        Dim Pin As GCHandle = GCHandle.Alloc(Bytes, GCHandleType.Pinned)
        Marshal.StructureToPtr(EventMsg.eventData, Pin.AddrOfPinnedObject(), False)
        GetEvent = Marshal.PtrToStructure(New IntPtr(Pin.AddrOfPinnedObject().ToInt64() + iOffset), _Type)
        Pin.Free()
    End Function

End Class
