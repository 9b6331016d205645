' Maps the Win32 TAPI line and phone calls for parking, pickup, redirect, agent state, transfer
' and conference setup, address translation and shutdown onto packets sent through m_Session,
' keyed by handles that FetchObject resolves to TapiObject entries. Asynchronous calls return a
' request id, allocating one with GetNextRequestId when the caller passes -1, and report
' completion through SendDelayedReply or queued LINE_REPLY messages. In TSP mode (m_Special =
' specialTSP), events go out through SendTspConnMessage or SendTspLineMessage; otherwise they go
' through QueueMessage. Each entry point catches errors with HandleError, then resumes at the
' statement after the one that failed. lineShutdown undoes the shared session, event and registry
' state once the last line application has shut down.
Imports System.Runtime.InteropServices
Imports UCClient
Imports Microsoft.Win32

Partial Public Class Tapi32

    ''' <summary>
    ''' Declared WithEvents so that m_Entities_Updated receives its Updated events; lineShutdown
    ''' disposes it and sets it to Nothing.
    ''' </summary>
    Private WithEvents m_Entities As Entities

    ''' <summary>
    ''' Emulates parking: directed parking becomes a blind transfer to lpszDirAddress, and every
    ''' other mode puts the call on hold. lpNonDirAddress is only logged.
    ''' </summary>
    Public Function linePark(ByVal dwRequestId As Integer, _
     ByVal bWide As Boolean, ByVal hCall As Integer, _
     ByVal dwParkMode As Integer, ByVal lpszDirAddress As String, _
     ByVal lpNonDirAddress As Long) As Integer
        On Error GoTo Err_Handler

        DebugOutput(1, "linePark: {0}", hCall & "," & dwParkMode & "," & lpszDirAddress & "," & lpNonDirAddress.ToString & IIf(bWide, ",Wide", ",Ansi"))

        If dwParkMode = LINEPARKMODE_DIRECTED Then
            ' Country code 0 is passed because the park call has no country code to forward.
            Return lineBlindTransfer(dwRequestId, bWide, hCall, lpszDirAddress, 0)
        End If

        Return lineHold(dwRequestId, hCall)

Err_Handler:

        HandleError("Tapi32.linePark", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Asks the server to pick up a call at lpszDestAddress on the device behind HLine, then
    ''' completes the request asynchronously.
    ''' </summary>
    Public Function linePickup(ByVal dwRequestId As Integer, _
     ByVal bWide As Boolean, ByVal HLine As Integer, _
     ByVal dwAddressID As Integer, _
     ByVal lphCall As Long, ByVal lpszDestAddress As String, _
     ByVal lpszGroupID As Long) As Integer
        On Error GoTo Err_Handler

        DebugOutput(1, "linePickup: {0}", HLine & "," & dwAddressID & "," & lphCall.ToString & "," & _
            lpszDestAddress & "," & lpszGroupID.ToString & IIf(bWide, ",Wide", ",Ansi"))
 
        Dim pTO As TapiObject = FetchObject(HLine)
        Dim oRequest As New dbPacket
        If pTO Is Nothing Then
            ' The line handle is checked before any request id is allocated, so a bad handle uses
            ' up no id.
            Return LINEERR_INVALLINEHANDLE
        End If

        If dwRequestId = -1 Then
            dwRequestId = GetNextRequestId()
        End If

        oRequest.Value("Entity") = "DEVICE"
        oRequest.Value("Command") = "Pickup"
        oRequest.Value("Id") = pTO.Id
        oRequest.Value("Destination") = lpszDestAddress

        m_Session.Send(oRequest)

        ' No call handle exists yet when the request is sent, so zero is written to the caller's
        ' handle slot.
        Marshal.WriteInt32(lphCall, 0)
        SendDelayedReply(dwRequestId, pTO.LineInstance, dwRequestId, 0, 0)
        Return dwRequestId


Err_Handler:
        HandleError("Tapi32.linePickup", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Deflects an existing connection to lpszDestAddress; dwCountryCode is only logged.
    ''' </summary>
    Public Function lineRedirect(ByVal dwRequestId As Integer, _
     ByVal bWide As Boolean, ByVal hCall As Integer, _
     ByVal lpszDestAddress As String, ByVal dwCountryCode As Integer) As Integer
        On Error GoTo Err_Handler

        DebugOutput(1, "lineRedirect: {0}", hCall & "," & lpszDestAddress & "," & dwCountryCode & IIf(bWide, ",Wide", ",Ansi"))

        Dim pTO As TapiObject = FetchObject(hCall)
        Dim oRequest As dbPacket
        If pTO Is Nothing Then
            Return LINEERR_INVALCALLHANDLE
        End If

        oRequest = New dbPacket
        If dwRequestId = -1 Then
            dwRequestId = GetNextRequestId()
        End If

        oRequest.Value("Entity") = "CONNECTION"
        oRequest.Value("Command") = "Deflect"
        oRequest.Value("Id") = pTO.Id
        oRequest.Value("Destination") = lpszDestAddress

        m_Session.Send(oRequest)

        SendDelayedReply(dwRequestId, pTO.LineInstance, dwRequestId, 0, 0)
        Return dwRequestId
Err_Handler:
        HandleError("Tapi32.lineRedirect", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Sends the server an agent state change for the device behind HLine. The high 16 bits of
    ''' dwAgentState carry a reason code and the low 16 bits select the state.
    ''' </summary>
    Public Function lineSetAgentState(ByVal HLine As Integer, _
     ByVal dwAddressID As Integer, ByVal dwAgentState As Integer, _
     ByVal dwNextAgentState As Integer) As Integer

        On Error GoTo Err_Handler

        Dim pTO As TapiObject
        Dim oRequest As New dbPacket

        pTO = FetchObject(HLine)
        If pTO Is Nothing Then
            Return LINEERR_INVALLINEHANDLE
        End If

        oRequest.Value("Entity") = "DEVICE"
        oRequest.Value("Command") = "AGENTSTATE"
        oRequest.Value("Id") = pTO.Id
        ' Example: dwAgentState = &H00020040 gives Reason 2, and its low word 64 selects "BUSY"
        ' below.
        oRequest.Value("Reason") = (dwAgentState And &HFFFF0000) >> 16

        Select Case (dwAgentState And &HFFFF)
            Case LINEAGENTSTATE_LOGGEDOFF
                ' A logged-off agent is sent as its own AGENTLOGOUT command in place of
                ' AGENTSTATE, with no AgentState value.
                oRequest.Value("Command") = "AGENTLOGOUT"
            Case LINEAGENTSTATE_NOTREADY
                oRequest.Value("AgentState") = "BREAK"
            Case LINEAGENTSTATE_READY
                oRequest.Value("AgentState") = "AVAILABLE"
            Case 64
                oRequest.Value("AgentState") = "BUSY"
            Case 128
                oRequest.Value("AgentState") = "WRAPUP"
            Case Else
                ' Any unmapped state returns this error before anything is sent.
                Return -2147483629
        End Select

        m_Session.Send(oRequest)

        Return TAPI_SUCCESS

Err_Handler:
        HandleError("Tapi32.lineSetAgentState", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Accepted and logged with no other effect, so every call returns success.
    ''' </summary>
    Public Function lineSetAppPriority(ByVal dwRequestId As Integer, _
     ByVal bWide As Boolean, ByVal lpszAppFilename As String, _
     ByVal dwMediaMode As Integer, ByVal dwRequestMode As Integer, _
     ByVal dwPriority As Integer) As Integer
        On Error GoTo Err_Handler

        DebugOutput(1, "lineSetAppPriority: {0}", _
         lpszAppFilename & "," & dwMediaMode & "," & dwRequestMode & "," & _
         dwPriority & IIf(bWide, ",Wide", ",Ansi"))
        Return TAPI_SUCCESS

Err_Handler:
        HandleError("Tapi32.linePickup", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Stores the raw bytes at lpCallInfo in the Custom1 field of the server's CALL record whose Id
    ''' matches this call.
    ''' </summary>
    Public Function lineSetCallData(ByVal hCall As Integer, _
     ByVal lpCallInfo As Long, ByVal dwSize As Integer) As Integer

        On Error GoTo Err_Handler

        DebugOutput(1, "lineSetCallData: {0}", _
            hCall & "," & lpCallInfo.ToString & "," & dwSize)

        Dim pTO As TapiObject

        pTO = FetchObject(hCall)
        If pTO Is Nothing Then
            Return LINEERR_INVALCALLHANDLE
        End If

        Dim Custom1 As String = ""
        Dim oValues As New dbValues()
        ' Each byte becomes one character, so bytes 0x41 0x42 give "AB". When dwSize is 0 the loop
        ' does not run and an empty string is written.
        For n As Integer = 0 To dwSize - 1
            Custom1 += ChrW(Marshal.ReadByte(New IntPtr(lpCallInfo), n))
        Next
        oValues.Value("Custom1") = Custom1
        ' The filter uses the Call\Id value of the object, not the connection handle.
        m_Session.dbSet("CALL", New dbFilter("Id", pTO.oObject.Value("Call\Id")), oValues, Nothing, "IGNORE")

        Return TAPI_SUCCESS
Err_Handler:

        HandleError("Tapi32.lineSetCallData", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Logged only; the privilege is not applied.
    ''' </summary>
    Public Function lineSetCallPrivilege(ByVal hCall As Integer, _
     ByVal dwCallPrivilege As Integer) As Integer
        On Error GoTo Err_Handler

        DebugOutput(1, "lineSetCallPrivilege: {0}", hCall & "," & dwCallPrivilege)
        Return TAPI_SUCCESS
Err_Handler:
        HandleError("Tapi32.lineSetCallPrivilege", Err)
        Resume Next
    End Function

    Public Function lineSetDevConfig(ByVal bWide As Boolean, ByVal dwDeviceID As Integer, ByVal lpDeviceConfig As Long, ByVal dwSize As Integer, ByVal lpszDeviceClass As String) As Integer

        On Error GoTo Err_Handler

        ' Makes the TAPI device id relative to this provider's base before it is logged; nothing
        ' else uses it.
        dwDeviceID = dwDeviceID - m_LineDeviceIDBase

        DebugOutput(1, "lineSetDevConfig: {0}", dwDeviceID & "," & lpDeviceConfig.ToString & "," & dwSize & "," & lpszDeviceClass.ToString & lpszDeviceClass & IIf(bWide, ",Wide", ",Ansi"))

        Return TAPI_SUCCESS
Err_Handler:
        HandleError("Tapi32.lineSetDevConfig", Err)
        Resume Next

    End Function

    ''' <summary>
    ''' Logged only; no status filtering is stored.
    ''' </summary>
    Public Function lineSetStatusMessages(ByVal HLine As Integer, _
     ByVal dwLineStates As Integer, ByVal dwAddressStates As Integer) As Integer
        On Error GoTo Err_Handler

        DebugOutput(1, "lineSetStatusMessages: {0}", HLine & _
         "," & dwLineStates & "," & dwAddressStates)

        Return TAPI_SUCCESS

Err_Handler:
        HandleError("Tapi32.lineSetStatusMessages", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Builds a conference on top of lineSetupTransfer: the consultation call is created the same
    ''' way, and the original hCall handle is reported back as the conference call handle. HLine and
    ''' dwNumParties are only logged.
    ''' </summary>
    Public Function lineSetupConference(ByVal dwRequestId As Integer, _
     ByVal bWide As Boolean, ByVal hCall As Integer, _
     ByVal HLine As Integer, ByVal lphConfCall As Long, _
     ByVal lphConsultCall As Long, ByVal dwNumParties As Integer, _
     ByVal lpCallParams As Long) As Integer
        On Error Goto Err_Handler

        DebugOutput(1, "lineSetupConference: {0}", hCall & "," & HLine & "," & lphConfCall.ToString & "," & lphConsultCall.ToString & "," & dwNumParties & "," & lpCallParams.ToString & IIf(bwide, ",Wide", ",Ansi"))

        Dim lResult As Integer = lineSetupTransfer(dwRequestId, bWide, hCall, 0, lphConsultCall, lpCallParams)
        If lResult >= 0 Then
            ' The conference handle is written only when the transfer setup succeeded, that is,
            ' when it returned a request id rather than a negative error.
            Marshal.WriteInt32(lphConfCall, hCall)
        End If
        Return lResult

Err_Handler:
        Handleerror("Tapi32.lineSetupConference", Err)
        Resume Next

    End Function

    ''' <summary>
    ''' Creates a local consultation Connection object tied to the held call's device and returns
    ''' its handle at once. The dial tone and later events come from lineSetupTransfer2 on a thread
    ''' pool thread.
    ''' </summary>
    Public Function lineSetupTransfer(ByVal dwRequestId As Integer, _
     ByVal bWide As Boolean, ByVal hCall As Integer, _
     ByVal htConsultCall As Integer, _
     ByVal lphConsultCall As Long, ByVal lpCallParams As Long) As Integer

        On Error GoTo Err_Handler

        DebugOutput(1, "lineSetupTransfer: {0}", _
            hCall & "," & lphConsultCall.ToString & "," & htConsultCall & "," & lpCallParams.ToString & IIf(bWide, ",Wide", ",Ansi"))

        Dim sCallId As String
        Dim sConsultId As String
        Dim pHeldCall As TapiObject
        Dim pDeviceId As TapiObject

        pHeldCall = FetchObject(hCall)
        If pHeldCall Is Nothing Then
            Return LINEERR_INVALCALLHANDLE
        End If

        ' The held call's DeviceId value is itself a key for FetchObject, which yields the device
        ' object that owns the line.
        pDeviceId = FetchObject(pHeldCall.oObject.Value("DeviceId").ToString)
        If pDeviceId Is Nothing Then
            Return LINEERR_INVALLINEHANDLE
        End If

        ' Two fresh ids: one for the consultation connection itself, one for the call it belongs
        ' to.
        sConsultId = GetGuid(False)
        sCallId = GetGuid(False)

        Dim intHandle As Integer

        ' The object starts in State=CREATING; lineSetupTransfer2 tears it down after its wait if
        ' the state has not changed by then. It is registered under the device's handle, line
        ' index and instance so that its events reach the same line.
        intHandle = AddObject("Connection", New dbPacket("Connection", "Id=" & sConsultId & _
            ",State=CREATING,HeldCall=" & pHeldCall.Id & ",CallId=" & _
            sCallId & ",DeviceId=" & pDeviceId.Id), pDeviceId.Handle, pDeviceId.LineIndex, pDeviceId.LineInstance, Nothing)

        If (m_Special = specialTSP) Then
            ' In TSP mode the caller's own handle for the consultation call is kept so that later
            ' TSP messages can refer to it.
            FetchObject(intHandle).TspHandle = htConsultCall
        End If

        ' The handle is written before the work item is queued, so the caller already holds it
        ' when events for it arrive.
        Marshal.WriteInt32(lphConsultCall, intHandle)
        If dwRequestId = -1 Then
            dwRequestId = GetNextRequestId()

        End If

        ' The work item reads element 0 as the request id and element 1 as the consultation
        ' handle.
        Dim objParams() As Object = {dwRequestId, intHandle}
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf lineSetupTransfer2, objParams)

        Return dwRequestId

Err_Handler:

        HandleError("Tapi32.lineSetupTransfer", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Runs on a thread pool thread after lineSetupTransfer. It waits briefly, completes the
    ''' request and reports dial tone, then waits 8 seconds. If the consultation connection is still
    ''' CREATING at that point, it marks it COMPLETED and reports it disconnected and then idle.
    ''' </summary>
    Public Sub lineSetupTransfer2(ByVal state As Object)
        On Error GoTo Err_Handler

        ' Despite its name, hConsulting holds the request id and is used only as the reply's
        ' request id. hConsulted is the consultation connection handle.
        Dim hConsulting As Integer = state(0)
        Dim hConsulted As Integer = state(1)

        Dim pConsultant As TapiObject
        Dim pConsulted As TapiObject = Nothing
        Dim consultingLine As Integer

        ' The 500 ms pause gives the caller time to receive the request id returned by
        ' lineSetupTransfer before the reply arrives.
        System.Threading.Thread.Sleep(500)

        pConsultant = FetchObject(hConsulted)
        If pConsultant Is Nothing Then
            ' If the connection was removed during the pause, no reply or event is sent.
            Exit Sub
        End If

        Dim sConsultedDevice As String = pConsultant.oObject.Value("DeviceId").ToString
        ' pConsulted is the device object, looked up through the connection's DeviceId; its
        ' LineInstance addresses the reply.
        pConsulted = FetchObject(sConsultedDevice)

        If (m_Special = specialTSP) Then
            SendDelayedReply(hConsulting, 0, 0, 0, 0)
            SendTspConnMessage(pConsulted, pConsultant, LINE_CALLSTATE, LINECALLSTATE_DIALTONE, 0, 0)
        Else
            QueueMessage(0, LINE_REPLY, pConsulted.LineInstance, hConsulting, 0, 0)
            QueueMessage(hConsulted, LINE_CALLSTATE, pConsultant.LineInstance, LINECALLSTATE_DIALTONE, 0, 0)
        End If

        ' During this window another operation can move the connection out of CREATING, which
        ' skips the teardown below.
        System.Threading.Thread.Sleep(8000)

        If pConsultant Is Nothing Then
            Exit Sub
        End If
        consultingLine = pConsultant.LineInstance

        If pConsultant.oObject.Value("State") = "CREATING" Then
            ' The state is set before the messages go out, so a second pass over this object would
            ' not repeat them.
            pConsultant.oObject.Value("State") = "COMPLETED"
            If (m_Special = specialTSP) Then
                ' DISCONNECTED is sent before IDLE, in the order TAPI applications expect a call
                ' to end.
                SendTspConnMessage(pConsulted, pConsultant, LINE_CALLSTATE, LINECALLSTATE_DISCONNECTED, LINEDISCONNECTMODE_NORMAL, 0)
                SendTspConnMessage(pConsulted, pConsultant, LINE_CALLSTATE, LINECALLSTATE_IDLE, 0, 0)
            Else
                QueueMessage(hConsulted, LINE_CALLSTATE, pConsultant.LineInstance, LINECALLSTATE_DISCONNECTED, LINEDISCONNECTMODE_NORMAL, 0)
                QueueMessage(hConsulted, LINE_CALLSTATE, pConsultant.LineInstance, LINECALLSTATE_IDLE, 0, 0)
            End If

        End If

        Exit Sub

Err_Handler:

        HandleError("Tapi32.lineSetupTransfer2", Err)
        Resume Next


    End Sub

    ''' <summary>
    ''' Counts down the open line applications and tears down shared resources only when the count
    ''' reaches zero, so earlier shutdowns just decrement.
    ''' </summary>
    Public Function lineShutdown(ByVal hLineApp As Integer) As Integer

        On Error GoTo Err_Handler

        ' There may not be an App in Radix
        If (m_Special = specialRadix) Then
            ' In Radix mode it returns before the count is changed.
            Return 0
        End If

        m_LineApp -= 1
        DebugOutput(1, "lineShutdown: {0}", hLineApp & "; " & m_LineApp)
        If (m_LineApp = 0) Then

            ' Clearing the window, event flag and callback first stops further message delivery to
            ' the application before the session is closed.
            m_UseWindow = 0

            m_UseEvent = False

            gEventProc = Nothing

            ' The session is pinged before Disconnect, and m_Quit is signalled after it.
            m_Session.Ping("")
            m_Session.Disconnect()
            m_Quit.Set()

            m_RegKey.Close()

            If Not (m_Entities Is Nothing) Then
                m_Entities.Dispose()
                m_Entities = Nothing
                ' The device list is cut back to a single element only when an Entities object
                ' existed.
                ReDim m_DeviceList(0)
            End If

            ' The UCServer service is stopped only when gUcPath is set and the Telephony registry
            ' key has no true NoStop value. An empty or missing NoStop value lets the stop go
            ' ahead.
            If Len(gUcPath) > 0 Then

                Dim scUC As New ServiceProcess.ServiceController("UCServer")
                If (IsTrue(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "NoStop", ""))) = True Then
                    ' do nothing.
                Else
                    If scUC.Status = ServiceProcess.ServiceControllerStatus.Running Then
                        scUC.Stop()
                    End If
                End If

            End If

        End If

        Return TAPI_SUCCESS

Err_Handler:
        HandleError("Tapi32.lineShutdown", Err)
        Resume Next

    End Function

    ''' <summary>
    ''' Holds the active call, then unholds the held call, each under its own new request id. Only
    ''' the unhold result is returned; the hold result is discarded.
    ''' </summary>
    Public Function lineSwapHold(ByVal hActiveCall As Integer, _
         ByVal hHeldCall As Integer) As Integer
        On Error GoTo Err_Handler

        DebugOutput(1, "lineSwapHold: {0}", hActiveCall & "," & hHeldCall)

        lineHold(-1, hActiveCall)
        Return lineUnhold(-1, hHeldCall)

Err_Handler:
        HandleError("Tapi32.lineSwapHold", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Returns the input address unchanged as both the dialable and the displayable string. It uses
    ''' the usual TAPI size handshake: total size in the first 4 bytes and needed size at offset 4.
    ''' </summary>
    Public Function lineTranslateAddress(ByVal bWide As Boolean, _
     ByVal hLineApp As Integer, ByVal dwDeviceID As Integer, _
     ByVal dwAPIVersion As Integer, ByVal lpszAddressIn As String, _
     ByVal dwCard As Integer, ByVal dwTranslateOptions As Integer, _
     ByVal lpTranslateOutput As Long) As Integer

        On Error GoTo Err_Handler

        Dim dwSize As Integer
        Dim dw As Integer
        Dim dwUsed As Integer
        Dim dwNeeded As Integer

        If lpTranslateOutput <> 0 Then
            ' dwTotalSize is read from the first 4 bytes of the caller's buffer; a zero pointer
            ' leaves dwSize at 0.
            dwSize = Marshal.ReadInt32(lpTranslateOutput)
        End If

        Dim TLOutput As LINETRANSLATEOUTPUT

        Dim ptr As IntPtr
        ReDim TLOutput.mem(400)

        ' 40 is the size of the fixed header. Strings are added only when the buffer is larger
        ' than that, and each offset is the value AddNextData returns plus 40, because the
        ' variable data follows the header.
        If dwSize > 40 Then
            TLOutput.dwDialableStringOffset = AddNextData(bWide, _
             TLOutput.mem, dwUsed, dwNeeded, lpszAddressIn, 999) + _
             40
            TLOutput.dwDialableStringSize = dwNeeded
            TLOutput.dwDisplayableStringOffset = AddNextData(bWide, _
             TLOutput.mem, dwUsed, dwNeeded, lpszAddressIn, 999) + _
             40
            TLOutput.dwDisplayableStringSize = dwNeeded

            TLOutput.dwTranslateResults = 0
        End If
        ' Example: a caller passing dwTotalSize 24 skips the block above, so dwUsedSize is 40.
        ' That exceeds 24, so 1040 is written as the needed size and the call fails. A retry with
        ' 1040 then gets both strings.
        TLOutput.dwUsedSize = 40 + dwUsed
        TLOutput.dwNeededSize = TLOutput.dwUsedSize

        DebugOutput(2, "lineTranslateAddress: {0}", lpszAddressIn)

        If TLOutput.dwUsedSize <= dwSize Then
            TLOutput.dwTotalSize = dwSize
            ' The structure is marshalled into a temporary unmanaged block, and only dwUsedSize
            ' bytes of it are copied into the caller's buffer.
            ptr = Marshal.AllocHGlobal(Marshal.SizeOf(TLOutput))
            Marshal.StructureToPtr(TLOutput, ptr, False)
            CopyMemory(lpTranslateOutput, ptr, TLOutput.dwUsedSize)
            Marshal.FreeHGlobal(ptr)
            Return 0
        Else

            DebugOutput(1, "Structure too small: lineTranslateAddress - Given: {0}, Needed: {1}", dwSize, TLOutput.dwUsedSize)

            ' 4 byte offset to total needed
            Marshal.WriteInt32(lpTranslateOutput + 4, TLOutput.dwUsedSize + 1000)

            Return LINEERR_STRUCTURETOOSMALL

        End If

Err_Handler:
        HandleError("Tapi32.lineTranslateAddress", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Sends an Unhold for the connection and completes the request asynchronously with
    ''' SendDelayedReply.
    ''' </summary>
    Public Function lineUnhold(ByVal dwRequestId As Integer, ByVal hCall As Integer) As Integer
        On Error GoTo Err_Handler

        DebugOutput(1, "lineUnhold: {0}", hCall)

        Dim pTO As TapiObject = FetchObject(hCall)
        Dim oRequest As dbPacket

        If pTO Is Nothing Then
            Return LINEERR_INVALCALLHANDLE
        End If

        oRequest = New dbPacket
        If dwRequestId = -1 Then
            dwRequestId = GetNextRequestId()
        End If

        oRequest.Value("Entity") = "CONNECTION"
        oRequest.Value("Command") = "Unhold"
        oRequest.Value("Id") = pTO.Id
        m_Session.Send(oRequest)

        SendDelayedReply(dwRequestId, pTO.LineInstance, dwRequestId, 0, 0)
        Return dwRequestId

Err_Handler:
        HandleError("Tapi32.lineUnhold", Err)
        Resume Next

    End Function

    ''' <summary>
    ''' Treated as a pickup at lpszDestAddress with no group id.
    ''' </summary>
    Public Function lineUnpark(ByVal dwRequestId As Integer, _
     ByVal bWide As Boolean, ByVal HLine As Integer, _
     ByVal dwAddressID As Integer, _
     ByVal lphCall As Long, ByVal lpszDestAddress As String) As Integer
        On Error GoTo Err_Handler

        DebugOutput(1, "lineUnpark: {0}", HLine & "," & _
         dwAddressID & "," & lphCall.ToString & "," & lpszDestAddress & _
                IIf(bWide, ",Wide", ",Ansi"))
        Return linePickup(dwRequestId, bWide, HLine, dwAddressID, lphCall, lpszDestAddress, 0)
Err_Handler:
        HandleError("Tapi32.lineUnpark", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Reports phone application handle 2 and zero phone devices. No phone devices are offered.
    ''' </summary>
    Public Function phoneInitialize(ByVal lphPhoneApp As Long, _
     ByVal hInstance As Integer, ByVal lpfnCallback As Long, _
     ByVal lpszAppName As String, ByVal lpdwNumDevs As Long) As Integer
        On Error GoTo Err_Handler

        DebugOutput(1, "phoneInitialize: {0}", _
         lphPhoneApp.ToString & "," & hInstance & "," & _
         lpfnCallback.ToString & "," & lpszAppName & "," & lpdwNumDevs.ToString)

        Marshal.WriteInt32(lphPhoneApp, 2)
        Marshal.WriteInt32(lpdwNumDevs, 0)

        Return TAPI_SUCCESS

Err_Handler:
        HandleError("Tapi32.phoneInitialize", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Reads the caller's init parameters, writes back the negotiated API version, and swaps in
    ''' this object's m_Event handle before delegating to phoneInitialize.
    ''' </summary>
    Public Function phoneInitializeEx(ByVal lphPhoneApp As Long, ByVal hInstance As Integer, ByVal lpfnCallback As Long, ByVal lpszAppName As String, ByVal lpdwNumDevs As Long, ByVal lpdwAPIVersion As Long, ByVal lpPhoneInitializeExParams As Long) As Integer

        On Error GoTo Err_Handler

        DebugOutput(1, "phoneInitialize: {0}", _
            lphPhoneApp.ToString & "," & hInstance & "," & _
            lpfnCallback.ToString & "," & lpszAppName & "," & lpdwNumDevs.ToString & "," & lpdwAPIVersion.ToString & "," & lpPhoneInitializeExParams.ToString)


        Dim PIExParams As LINEINITIALIZEEXPARAMS

        ' The phone parameters are read with the line parameter layout.
        PIExParams = Marshal.PtrToStructure(New IntPtr(lpPhoneInitializeExParams), GetType(LINEINITIALIZEEXPARAMS))
        DebugOutput(1, "PhoneInitializeExParams: {0}", _
         PIExParams.dwTotalSize & "," & PIExParams.dwOptions & "," & _
         PIExParams.hEvent & "," & PIExParams.dwCompletionKey)

        'It is a monster parameter, but over 99% of the time we only look for the PHONE_STATE events from Tapi

        Marshal.WriteInt32(lpdwAPIVersion, 131073)

        'This will put the Tapi events onto this specific event
        PIExParams.hEvent = m_Event.SafeWaitHandle.DangerousGetHandle
        ' The changed structure is written back into the caller's memory, so the caller receives
        ' the handle of m_Event as its event.
        Marshal.StructureToPtr(PIExParams, New IntPtr(lpPhoneInitializeExParams), False)
        Return phoneInitialize(lphPhoneApp, hInstance, lpfnCallback, lpszAppName, lpdwNumDevs)

Err_Handler:
        HandleError("Tapi32.phoneInitialize", Err)
        Resume Next

    End Function

    Public Function phoneShutdown(ByVal hPhoneApp As Integer) As Integer

        On Error GoTo Err_Handler

        DebugOutput(1, "phoneShutdown: {0}", hPhoneApp)

        Return TAPI_SUCCESS
Err_Handler:
        HandleError("Tapi32.phoneShutdown", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Common exit for TAPI functions that are not implemented: the name is logged and the
    ''' operation is reported unavailable.
    ''' </summary>
    Public Function Unsupported(ByVal sText As String) As Integer
        DebugOutput(1, "Unsupported: {0}", sText)
        Return LINEERR_OPERATIONUNAVAIL
    End Function

    ''' <summary>
    ''' Turns entity updates into address state events for the matching device, but only for
    ''' forwarding or do-not-disturb changes.
    ''' </summary>
    Private Sub m_Entities_Updated(ByVal sEntityId As String, ByVal _Entity As UCClient.Entity, ByVal sChanges As String) Handles m_Entities.Updated

        On Error GoTo Err_Handler

        ' InStr returns 0 when the text is absent, and 0 equals False. The handler therefore exits
        ' unless sChanges contains either name, ignoring case.
        If InStr(sChanges, "ForwardState", CompareMethod.Text) = False And
            InStr(sChanges, "DndState", CompareMethod.Text) = False Then
            Exit Sub
        End If

        Dim pDevice As TapiObject
        ' The entity id doubles as the key for the device object, so updates for unknown entities
        ' are dropped.
        pDevice = FetchObject(sEntityId)
        If pDevice Is Nothing Then
            Exit Sub
        End If

        If (m_Special = specialTSP) Then
            ' Forwarding and do-not-disturb changes are both reported as a FORWARD address state
            ' change.
            SendTspLineMessage(pDevice, LINE_ADDRESSSTATE, 0, LINEADDRESSSTATE_FORWARD, 0)
        Else
            QueueMessage(pDevice.Handle, LINE_ADDRESSSTATE, pDevice.LineInstance, 0, LINEADDRESSSTATE_FORWARD, 0)
        End If
        Exit Sub
Err_Handler:

        HandleError("Tapi32.m_Entities_Updated", Err)
        Resume Next

    End Sub

End Class
