' Implements TAPI line operations by turning each call into a packet of named values sent over
' m_Session. Most handlers resolve the caller's handle to a TapiObject with FetchObject and return
' a LINEERR code when that fails. The asynchronous handlers draw a request id when given -1, send
' the packet, queue a success reply under that id with SendDelayedReply and return the id.
' Configuration reads the UcPath registry value and either starts the UCServer service and a
' configuration tool or shows a local form. Address capabilities are written straight into the
' caller's native buffer. Each handler logs failures with HandleError and then uses Resume Next,
' so execution carries on at the statement after the one that failed.
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports System.Threading
Imports Microsoft.Win32
Imports System.Net.Mail

Imports UCClient
Partial Public Class Tapi32


    ''' <summary>
    ''' Both handles must resolve, and the transfer mode must not be conference. lphConfCall is only
    ''' logged and is never written. The code does not inspect any server response before it queues
    ''' the success reply.
    ''' </summary>
    Public Function lineCompleteTransfer(ByVal dwRequestId As Integer, ByVal hCall As Integer, ByVal hConsultCall As Integer, ByVal lphConfCall As Long, ByVal dwTransferMode As Integer) As Integer
        On Error GoTo ErrHandler

        DebugOutput(1, "lineCompleteTransfer: {0}", hCall & "," & hConsultCall & "," & lphConfCall.ToString & "," & dwTransferMode)

        ' Only the conference mode is rejected, so any other dwTransferMode value goes on to
        ' TransferComplete.
        If dwTransferMode = LINETRANSFERMODE_CONFERENCE Then Return LINEERR_INVALTRANSFERMODE

        Dim oTapi As TapiObject = FetchObject(hCall)
        Dim oCons As TapiObject = FetchObject(hConsultCall)

        If oTapi Is Nothing Then Return LINEERR_INVALCALLHANDLE
        If oCons Is Nothing Then Return LINEERR_INVALCALLHANDLE

        Dim rc As dbPacket = New dbPacket

        ' An id of -1 means the caller supplied none. The fresh id keeps the return value and the
        ' delayed reply matched.
        If dwRequestId = -1 Then
            dwRequestId = GetNextRequestId()
        End If

        rc.Value("Entity", Nothing) = "CONNECTION"
        rc.Value("Command", Nothing) = "TransferComplete"
        rc.Value("Id", Nothing) = oTapi.Id
        rc.Value("ConsultId", Nothing) = oCons.Id

        m_Session.Send(rc)

        ' The reply carries the same id that is returned, which lets the caller match the
        ' asynchronous completion to this request.
        SendDelayedReply(dwRequestId, oTapi.LineInstance, dwRequestId, 0, ERROR_SUCCESS)

        Return dwRequestId

ErrHandler:
        HandleError("Tapi32.lineCompleteTransfer", Err)
        Resume Next

    End Function



    ''' <summary>
    ''' The device id, device class and bWide are ignored. The provider id -1 is not 999, so the
    ''' form path of lineConfigProvider runs with TspMode false.
    ''' </summary>
    Public Function lineConfigDialog(ByVal bWide As Boolean, ByVal dwDeviceID As Integer, ByVal hwndOwner As Int16, ByVal lpszDeviceClass As String) As Integer
        On Error GoTo ErrHandler

        Return lineConfigProvider(hwndOwner, -1)


ErrHandler:
        HandleError("Tapi32.lineConfigDialog", Err)
        Resume Next


    End Function

    ''' <summary>
    ''' The result is 0 on both paths. hwndOwner is not used.
    ''' </summary>
    Public Function lineConfigProvider(ByVal hwndOwner As Integer, ByVal dwPermanentProviderID As Integer) As Integer
        On Error GoTo ErrHandler


        ' The "" default covers a missing value. When the key is missing, GetValue returns
        ' Nothing, Len gives 0 and the form path is taken.
        gUcPath = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "UcPath", "")

        If Len(gUcPath) > 0 Then
            ' For example, "C:\UC" becomes "C:\UC\", so the executable name can be appended
            ' directly.
            If Right(gUcPath, 1) <> "\" Then
                gUcPath = gUcPath + "\"
            End If

        End If

        If Len(gUcPath) > 0 Then

            Dim controller As New ServiceController("UCServer")

            ' StopPending waits for the stop, then also leads to Start. After Start, the code waits a
            ' fixed 5 seconds instead of polling the status, so the service may not be running yet
            ' when the tool launches.
            If controller.Status = ServiceControllerStatus.Stopped OrElse controller.Status = ServiceControllerStatus.StopPending Then
                If controller.Status = ServiceControllerStatus.StopPending Then controller.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30))
                controller.Start()
                Thread.Sleep(5000)
            End If
            controller.Dispose()

            ' This sets the shared field, not a local, so gServer stays at the loopback address
            ' after this call. The same value is passed as the tool's command-line argument.
            gServer = "127.0.0.1"

            Process.Start(gUcPath + "UcConfig.exe", gServer)

        Else

            Dim f2 As New frmConfig
            ' This parses as TspMode = (dwPermanentProviderID = 999), so TspMode is true only for
            ' provider id 999.
            f2.TspMode = dwPermanentProviderID = 999
            f2.ShowDialog()
        End If

        Return 0

ErrHandler:
        HandleError("Tapi32.lineConfigProvider", Err)
        Resume Next


    End Function

    ''' <summary>
    ''' This is synchronous: no packet or reply is sent. It succeeds only when RemoveObject reports
    ''' that it removed the handle.
    ''' </summary>
    Public Function lineDeallocateCall(ByVal hCall As Integer) As Integer
        On Error GoTo ErrHandler

        DebugOutput(1, "lineDeallocateCall: {0}", hCall)

        If RemoveObject(hCall) Then Return 0

        DebugOutput(1, "lineDeallocateCall: LINEERR_INVALCALLHANDLE")

        Return LINEERR_INVALCALLHANDLE

ErrHandler:
        HandleError("Tapi32.lineDeallocateCall", Err)
        Resume Next

    End Function


    ''' <summary>
    ''' A non-empty HeldCall on the call object means another call is on hold, so the destination is
    ''' set up as a transfer target. Otherwise the destination is played as DTMF on this call.
    ''' dwCountryCode is not used.
    ''' </summary>
    Public Function lineDial(ByVal dwRequestId As Integer, ByVal bWide As Boolean, ByVal hCall As Integer, ByVal lpszDestAddress As String, ByVal dwCountryCode As Integer) As Integer
        On Error GoTo ErrHandler

        DebugOutput(1, "lineDial: {0}", hCall & "," & lpszDestAddress.ToString & IIf(bWide, ",Wide", ",Ansi"))

        Dim oTapi As TapiObject = FetchObject(hCall)
        If oTapi Is Nothing Then Return LINEERR_INVALCALLHANDLE

        If Len(lpszDestAddress) = 0 Then Return LINEERR_INVALPARAM


        Dim rdp As New dbPacket

        Dim cParty As String = CStr(oTapi.oObject.Value("HeldCall", Nothing))
        ' GetGuid(False) is evaluated on every call, even when CallId already holds a value.
        Dim cid As String = CStr(oTapi.oObject.Value("CallId", GetGuid(False)))

        If dwRequestId = -1 Then
            dwRequestId = GetNextRequestId()
        End If

        If Len(cParty) > 0 Then

            rdp.Value("Entity", Nothing) = "CONNECTION"
            rdp.Value("Command", Nothing) = "SetupTransfer"
            ' The packet is keyed on the held party's id. This call's id and CallId become the new
            ' connection and call.
            rdp.Value("Id", Nothing) = cParty
            rdp.Value("NewConnectionId", Nothing) = oTapi.Id
            rdp.Value("NewCallId", Nothing) = cid
            rdp.Value("Destination", Nothing) = lpszDestAddress

            m_Session.Send(rdp)

        Else
            ' The return value of lineGenerateDigits is ignored, and success is queued either way.
            lineGenerateDigits(bWide, hCall, 0, lpszDestAddress, 0)
        End If


        SendDelayedReply(dwRequestId, oTapi.LineInstance, dwRequestId, 0, ERROR_SUCCESS)

        Return dwRequestId

ErrHandler:
        HandleError("Tapi32.lineDial", Err)
        Resume Next

    End Function

    Public Function lineDrop(ByVal dwRequestId As Integer, ByVal hCall As Integer, ByVal lpsUserUserInfo As String, ByVal dwSize As Integer) As Integer
        On Error GoTo ErrHandler

        ' When m_Special equals specialAcquaint, the drop does nothing: no packet, no reply and no
        ' request id.
        If m_Special = specialAcquaint Then Return 0

        DebugOutput(1, "lineDrop: {0}", hCall)

        Dim oTapi As TapiObject = FetchObject(hCall)
        If oTapi Is Nothing Then Return LINEERR_INVALCALLHANDLE

        Dim rc As dbPacket = New dbPacket
        Dim rcm As dbResult

        If dwRequestId = -1 Then
            dwRequestId = GetNextRequestId()
        End If

        rc.Value("Entity", Nothing) = "CONNECTION"

        ' A held call on the same device means this call is a consultation call, so its drop first
        ' tries to cancel the pending transfer.
        Dim oHeld As String = GetHeldId(oTapi.oObject.Value("DeviceId", Nothing))

        If Len(oHeld) > 0 Then

            rc.Value("ConsultId", Nothing) = oTapi.Id
            rc.Value("Id", Nothing) = oHeld

            ' This is a synchronous command, unlike the Send calls, because its Result decides
            ' whether a Hangup follows.
            rcm = m_Session.dbCommand("CONNECTION", "TransferCancel", rc)

            ' UCase makes the match case-insensitive. Any other result, including an empty one,
            ' counts as a cancelled transfer and skips the Hangup.
            If UCase(rcm.Value("Result", Nothing)) = "FAILURE" Then
                ' just hangup
                RemoveObject(oHeld)

            Else
                GoTo reply
            End If

        End If

        ' Reached when there is no held call or the cancel failed. On the failure path, rc still
        ' carries ConsultId from the cancel attempt.
        rc.Value("Command", Nothing) = "Hangup"
        rc.Value("Id", Nothing) = oTapi.Id

        m_Session.Send(rc)

reply:
        ' Both paths meet here and report ERROR_SUCCESS.
        SendDelayedReply(dwRequestId, oTapi.LineInstance, dwRequestId, 0, ERROR_SUCCESS)

        Return dwRequestId


ErrHandler:
        HandleError("Tapi32.lineDrop", Err)
        Resume Next

    End Function

    ''' <summary>
    ''' The whole digit string goes out as one SendDTMF command, and 0 is returned synchronously.
    ''' dwDigitMode and dwDuration are only logged.
    ''' </summary>
    Public Function lineGenerateDigits(ByVal bWide As Boolean, ByVal hCall As Integer, ByVal dwDigitMode As Integer, ByVal lpszDigits As String, ByVal dwDuration As Integer) As Integer
        On Error GoTo ErrHandler

        DebugOutput(1, "lineGenerateDigits: {0}", hCall & "," & dwDigitMode & "," & lpszDigits & "," & dwDuration)

        Dim oTapi As TapiObject = FetchObject(hCall)
        If oTapi Is Nothing Then Return LINEERR_INVALCALLHANDLE

        Dim rdp As New dbPacket

        rdp.Value("Entity", Nothing) = "CONNECTION"
        rdp.Value("Command", Nothing) = "SendDTMF"
        rdp.Value("Id", Nothing) = oTapi.Id
        rdp.Value("DTMF", Nothing) = lpszDigits
        m_Session.Send(rdp)

        Return 0

ErrHandler:
        HandleError("Tapi32.lineGenerateDigits", Err)
        Resume Next

    End Function


    ''' <summary>
    ''' The native forward list is mapped onto DEVICE Feature commands. Zero entries turn DND and
    ''' forwarding off. An entry with no destination turns DND on. An entry with a destination
    ''' forwards to it. Only one destination is read. bAllAddresses, the address id, the ring count
    ''' and the call params are not used.
    ''' </summary>
    Public Function lineForward(ByVal dwRequestId As Integer, ByVal bWide As Boolean, ByVal HLine As Integer, ByVal bAllAddresses As Integer, ByVal dwAddressID As Integer, ByVal lpForwardList As Long, ByVal dwNumRingsNoAnswer As Integer, ByVal lphConsultCall As Long, ByVal lpCallParams As Long) As Integer
        On Error GoTo ErrHandler

        DebugOutput(1, "lineForward: {0}", HLine & "," & bAllAddresses & "," & dwAddressID & "," & lpForwardList.ToString & "," & dwNumRingsNoAnswer & "," & lphConsultCall.ToString & "," & lpCallParams.ToString & IIf(bWide, ",Wide", ",Ansi"))

        Dim oTapi As TapiObject = FetchObject(HLine)
        If oTapi Is Nothing Then Return LINEERR_INVALLINEHANDLE


        Dim lst As New TapiDef.LINEFORWARDLIST2
        lst.mem = Space(400) ' can contain at least one forward entry

        lst = CType(Marshal.PtrToStructure(New IntPtr(lpForwardList), lst.GetType), LINEFORWARDLIST2)

        Dim rc As New dbPacket

        Dim ForwardNum As String

        If lst.dwDestAddressSize <= 0 Then
            ForwardNum = ""
        Else
            ' The code treats mem as starting 32 bytes into the native list. The offset is
            ' rebased, shifted for Mid's 1-based index, and the terminator is dropped. For
            ' example, offset 44 and size 5 give Mid(mem, 13, 4).
            ForwardNum = Mid(lst.mem, (lst.dwDestAddressOffset - 32) + 1, lst.dwDestAddressSize - 1)
        End If

        If dwRequestId = -1 Then dwRequestId = GetNextRequestId()

        rc.Value("Entity", Nothing) = "DEVICE"
        rc.Value("Command", Nothing) = "Feature"
        rc.Value("Id", Nothing) = oTapi.Id

        If lst.dwNumEntries = 0 Then
            rc.Value("Feature", Nothing) = "DND"
            rc.Value("State", Nothing) = "OFF"
            ' DND OFF is sent first. rc is then reused: its Feature and State are overwritten for
            ' the FORWARD OFF packet sent at the end.
            m_Session.Send(rc.Clone(""))

            rc.Value("Feature", Nothing) = "FORWARD"
            rc.Value("State", Nothing) = "OFF"

        Else

            If Len(ForwardNum) = 0 Then
                rc.Value("Feature", Nothing) = "DND"
                rc.Value("State", Nothing) = "ON"

            Else
                rc.Value("Feature", Nothing) = "FORWARD"
                rc.Value("State", Nothing) = ForwardNum

            End If


        End If

        m_Session.Send(rc)

        SendDelayedReply(dwRequestId, oTapi.LineInstance, dwRequestId, 0, ERROR_SUCCESS)

        Return dwRequestId

ErrHandler:
        HandleError("Tapi32.lineForward", Err)
        Resume Next

    End Function


    Public Function lineGetAddressCaps(ByVal bWide As Boolean, ByVal hLineApp As Integer, ByVal dwDeviceID As Integer, ByVal dwAddressID As Integer, ByVal dwAPIVersion As Integer, ByVal dwExtVersion As Integer, ByVal lpAddressCaps As Long) As Integer
        On Error GoTo ErrHandler

        ' TAPI device ids are global, so they are rebased to a local index. For example, with a
        ' base of 100, id 103 becomes 3.
        dwDeviceID -= m_LineDeviceIDBase

        DebugOutput(1, "lineGetAddressCaps: {0}", hLineApp & "," & dwDeviceID & "," & dwAddressID & "," & dwAPIVersion & "," & dwExtVersion & "," & lpAddressCaps.ToString & IIf(bWide, ",Wide", ",Ansi"))

        Dim p As dbPacket = GetDeviceFromIndex(dwDeviceID)
        If p Is Nothing Then
            Return LINEERR_BADDEVICEID
        End If

        Dim LineName As String = CStr(p.Value("ShortName", Nothing))
        Dim UserSize As Integer
        Dim HeaderSize As Integer
        Dim lTotspace As Integer

        ' The first DWORD of the caller's structure is its dwTotalSize. A zero pointer leaves
        ' lTotspace at 0.
        If lpAddressCaps <> 0 Then lTotspace = Marshal.ReadInt32(lpAddressCaps)
        Dim ld As New TapiDef.LINEADDRESSCAPS
        ld.mem = New [Char](400) {}

        ld.dwAddressSharing = LINEADDRESSSHARING_PRIVATE
        ld.dwCallInfoStates = LINECALLINFOSTATE_MEDIAMODE Or LINECALLINFOSTATE_APPSPECIFIC Or LINECALLINFOSTATE_CALLID Or LINECALLINFOSTATE_NUMOWNERINCR Or LINECALLINFOSTATE_NUMOWNERDECR Or LINECALLINFOSTATE_NUMMONITORS Or LINECALLINFOSTATE_CALLERID Or LINECALLINFOSTATE_CALLEDID
        ld.dwCallerIDFlags = LINECALLPARTYID_NAME Or LINECALLPARTYID_ADDRESS
        ld.dwCalledIDFlags = LINECALLPARTYID_NAME Or LINECALLPARTYID_ADDRESS
        ld.dwCallStates = LINECALLSTATE_IDLE Or LINECALLSTATE_OFFERING Or LINECALLSTATE_ACCEPTED Or LINECALLSTATE_DIALTONE Or LINECALLSTATE_DIALING Or LINECALLSTATE_DISCONNECTED Or LINECALLSTATE_UNKNOWN Or LINECALLSTATE_CONNECTED Or LINECALLSTATE_PROCEEDING
        ld.dwDisconnectModes = LINEDISCONNECTMODE_NORMAL Or LINEDISCONNECTMODE_BUSY Or LINEDISCONNECTMODE_BLOCKED
        ld.dwMaxNumActiveCalls = 10
        ld.dwMaxNumOnHoldCalls = 10
        ld.dwMaxNumOnHoldPendingCalls = 1
        ld.dwMaxNumConference = 1

        ld.dwAddrCapFlags = LINEADDRCAPFLAGS_DIALED Or LINEADDRCAPFLAGS_ORIGOFFHOOK

        ld.dwCallFeatures = 251796204
        ld.dwAddressFeatures = LINEADDRFEATURE_FORWARD Or LINEADDRFEATURE_MAKECALL Or LINEADDRFEATURE_PICKUP

        ' The device's ShortName is appended after the 228-byte fixed part only when the buffer
        ' has room beyond it. Otherwise HeaderSize and UserSize stay 0.
        If lTotspace > 228 Then
            ld.dwAddressOffset = AddNextData(bWide, ld.mem, HeaderSize, UserSize, LineName, 999) + 228
        End If
        ld.dwAddressSize = UserSize
        ' Without the name, used and needed are both 228. dwNeededSize equals dwUsedSize here, and
        ' the too-small branch overwrites it in the caller's buffer.
        ld.dwUsedSize = 228 + HeaderSize
        ld.dwNeededSize = ld.dwUsedSize

        If ld.dwUsedSize <= lTotspace Then
            ld.dwTotalSize = lTotspace
            ' The structure is marshalled into temporary unmanaged memory, dwUsedSize bytes are
            ' copied to the caller, and the temporary block is freed.
            Dim ptr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(ld))
            Marshal.StructureToPtr(ld, ptr, False)
            CopyMemory(lpAddressCaps, ptr, ld.dwUsedSize)
            Marshal.FreeHGlobal(ptr)
            Return ERROR_SUCCESS
        Else
            ld.dwTotalSize = lTotspace
            Dim ptr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(ld))
            Marshal.StructureToPtr(ld, ptr, False)
            Dim ptr2 As New IntPtr(lpAddressCaps)
            CopyMemory(ptr2, ptr, Math.Min(ld.dwUsedSize, lTotspace))
            Marshal.FreeHGlobal(ptr)

            DebugOutput(1, "Structure too small: lineGetAddressCaps - Given: {0}, Needed: {1}", lTotspace, ld.dwUsedSize)
            Marshal.WriteInt32(CType(lpAddressCaps + 4, IntPtr), ld.dwUsedSize + 1000)
        End If

        ' This branch also returns 0. The caller learns the buffer was short only by comparing
        ' dwNeededSize with dwTotalSize.
        Return 0

ErrHandler:
        HandleError("Tapi32.lineGetAddressCaps", Err)
        Resume Next

    End Function


End Class
