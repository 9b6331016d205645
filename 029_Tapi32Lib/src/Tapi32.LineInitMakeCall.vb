' Implements the line-initialization, call-placement and line-opening entry points of a TAPI-style
' API on top of a session object that talks to a server. lineInitializeEx rewrites the caller's
' parameter block and then delegates to lineInitialize, which picks a client-specific mode in
' m_Special and sets up the hidden window and callback once. lineOpen turns a device index into a
' Line object, checks licence counts with the session and starts server monitoring for that
' device's connections. lineMakeCall then places calls on such a line, and each call's state is
' completed later on a thread-pool worker by lineMakeCall2.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.Win32
Imports System.Timers
Imports System.ServiceProcess

Partial Public Class Tapi32

    ' API Function equivalents

#Region "Line Functions..."

    ''' <summary>
    ''' Chooses m_Special from the application name, the process name and the registry, in that
    ''' order, so each later source overrides the earlier ones. It then hands the caller an
    ''' application handle and a device count through the lphLineApp and lpdwNumDevs pointers.
    ''' </summary>
    Public Function lineInitialize(ByVal lphLineApp As Long, _
                           ByVal hInstance As Integer, _
                           ByVal lpfnCallback As Long, _
                           ByVal lpszAppName As String, _
                           ByVal lpdwNumDevs As Long, _
                           ByVal bHidden As Boolean) As Integer
        On Error GoTo HandleError
        ' Initialises the TAPI operations for the server
        ' We also add the application name and instance (register hInstance) we want
        ' to be notified about incoming calls.
        '
        ' Problem with smart client because it is windows less : use of lpzAppName to detect
        ' And set value and bHidden
        ' to = SMART
        Dim Exe As String
        ' The process name is uppercased so the Select Case below can match it against uppercase
        ' literals.
        Exe = UCase$(Diagnostics.Process.GetCurrentProcess().ProcessName)

        ' These app-name tests compare uppercased exact names, so matching ignores case, and a
        ' later match overwrites an earlier one.
        If UCase(lpszAppName) = "FULLTSP" Then
            m_Special = specialTSP
        End If

        If UCase(lpszAppName) = "ADAPTIVE CTI GATEWAY" Then
            m_Special = specialAM
        End If

        If UCase(lpszAppName) = "CAS" Then
            m_Special = specialADP
        End If

        If UCase(lpszAppName) = "GALNOTEC CTI CONNECTOR" Then
            m_Special = specialOak
        End If

        If UCase(lpszAppName) = "TAPIXHB.DLL" Then
            m_Special = specialSingular
        End If

        If UCase(lpszAppName) = "TAPI CLIENT" Then
            m_Special = specialRander
        End If

        If UCase(lpszAppName) = "SMART" Then
            bHidden = True
        End If

        If UCase(lpszAppName) = "NAVIGATEUR.EXE" Or _
        UCase(lpszAppName) = "CTI.EXE" Then
            m_Special = specialAgenda5
        End If

        If UCase(lpszAppName) = "CTI DIVALTO" Then
            m_Special = specialDivalto
        End If

        If UCase(lpszAppName) = "RADIX" Then
            m_Special = specialRadix
        End If

        If UCase(lpszAppName) = "NCALL.EXE" Then
            m_Special = specialNcall
        End If

        If UCase(lpszAppName) = "DASTELEFONBUCH GELBE SEITEN MAP&ROUTE" Then
            m_Special = specialTelefonBuch
        End If

        If UCase(lpszAppName) = "ETB" Then
            m_Special = ""
        End If

        If UCase(lpszAppName) = "ACQUAINT" Then
            m_Special = ""
        End If
        If UCase(lpszAppName) = "JPHONEDIALER" Then
            m_Special = specialJulmar
        End If
        If UCase(lpszAppName) = "ACCREDO SATURN" Then
            m_Special = specialAccredo
        End If
        If UCase(lpszAppName) = "PURECT TELEPHONY CONTROL" Then
            m_Special = specialPureCT
        End If
        If UCase(lpszAppName) = "TAPIADAPTER" Then
            m_Special = ""
        End If
        If UCase(lpszAppName) = "BLACK DOG BUSINESS MANAGMENT SYSTEM" Then
            m_Special = specialADP
        End If
        If UCase(lpszAppName) = "TCMTAPI1" Then
            m_Special = ""
        End If
        If UCase(lpszAppName) = "AUTOCABTELEPHONYSERVICE" Then
            m_Special = specialAutoCab
        End If
        If UCase(lpszAppName) = "CDSTAPILIB110.BPL" Then
            m_Special = specialCodas
        End If
        If UCase(lpszAppName) = "AMMON.EXE" Then
            m_Special = ""
        End If
        If UCase(lpszAppName) = "CTI CLIENT" Then
            m_Special = ""
        End If
        If UCase(lpszAppName) = "CDCSFE" Then
            m_Special = specialMirage
        End If
        If UCase(lpszAppName) = "CDCSFEWIZZ" Then
            m_Special = specialMirage
        End If
        ' Unlike the exact-name tests above, this is a case-insensitive substring search, so any
        ' name containing "\eap" selects specialEAP.
        If InStr(lpszAppName, "\eap", CompareMethod.Text) > 0 Then
            m_Special = specialEAP
        End If
        ' An empty or Nothing name gives Len = 0, so it gets its own mode, specialBlank.
        If Len(lpszAppName) = 0 Then
            m_Special = specialBlank
        End If

        ' The process name is checked after every app-name test, so a match here wins over the
        ' mode chosen from lpszAppName.
        Select Case Exe

            Case "ACQUAINT"
                m_Special = specialAcquaint
            Case "SREPWC"
                m_Special = CType(m_SpecialNumberName, String)
            Case "CAMPORTAL"
                m_Special = specialCam
            Case "ADPCOMSERVICE"
                m_Special = specialADP
            Case "CANTECHXDS"
                m_Special = specialCantech
        End Select

        ' The registry value "Special" overrides all the detection above; the mode detected so far
        ' is passed as the default used when the value is absent.
        m_Special = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", _
    "Special", m_Special), String)

        m_SpecialOptions = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", _
            "SpecialOptions", ""), String)

        m_SpecialNumberName = IsTrue(CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", _
            "NumberName", ""), String))
        ' When the value is missing, the string "1" is what gets passed to IsTrue.
        m_SpecialRepresentTransfer = IsTrue(CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", _
            "RepresentTransfer", "1"), String))

        ' In specialADP mode one bit (&H40) is cleared from the shared LINECALLINFOSTATE_ALL mask,
        ' which lasts for the rest of the process.
        If m_Special = specialADP Then
            LINECALLINFOSTATE_ALL = LINECALLINFOSTATE_ALL And &HFFFFFFBF
        End If

        ' Each call gets the next number as its application handle, so the first caller receives 1
        ' and the second receives 2.
        m_LineApp += 1

        ' One-time setup (Init, instance, hidden window, callback) runs only on the first
        ' initialization, except in specialCantech mode, where it is repeated on every call.
        If m_LineApp = 1 Or m_Special = specialCantech Then
            Init()
            m_Instance = hInstance

            DebugOutput(1, "lineInitialize: {0}", _
                        Exe & ":" & lphLineApp.ToString & "," & hInstance & "," & _
                        lpfnCallback.ToString & "," & lpszAppName & "," & _
                        lpdwNumDevs.ToString & "; " & m_LineApp)

            ' The hidden window gives window-less clients a handle (m_UseWindow) on the thread
            ' that called lineInitialize.
            If bHidden Then
                m_HiddenWindow = New frmHidden
                m_HiddenWindow.CreateHandle(New CreateParams)
                m_UseWindow = m_HiddenWindow.Handle
                DebugOutput(1, "Window created: " & m_UseWindow & ", ThreadId: " & Thread.CurrentThread.ManagedThreadId)
            End If

            ' A zero callback pointer clears gEventProc. Otherwise the native pointer is wrapped
            ' as a LineEvent_Delegate64 delegate.
            If lpfnCallback = 0 Then
                gEventProc = Nothing
            Else
                Dim Proc As [Delegate] = Marshal.GetDelegateForFunctionPointer(New IntPtr(lpfnCallback), GetType(UCClient.Interfaces.LineEvent_Delegate64))
                gEventProc = Proc
            End If
        Else
            DebugOutput(1, "lineInitialize2: {0}", _
                       Exe & ":" & lphLineApp.ToString & "," & hInstance & "," & _
                       lpfnCallback.ToString & "," & lpszAppName & "," & _
                       lpdwNumDevs.ToString & "; " & m_LineApp)
        End If

        ' The handle is written only when the caller supplied somewhere to receive it.
        If lphLineApp <> 0 Then
            Marshal.WriteInt32(New IntPtr(lphLineApp), m_LineApp)
        End If

        ' The device count is reported only if the first device has a non-empty Id; otherwise zero
        ' is written.
        If Me.m_DeviceList.Length > 0 AndAlso Len(Me.m_DeviceList(0).Id) > 0 Then
            ' Devices are only reported when at least 1 real device is available (not the app pseudo devices!)
            If m_Special = specialADP AndAlso _
                m_DeviceList(0).Id = "ffffffff-ffff-ffff-ffff-ffffffffffff" Then
                Return LINEERR_OPERATIONUNAVAIL
            End If

            ' Writes the full device-list length, including any entries after the first.
            Marshal.WriteInt32(New IntPtr(lpdwNumDevs), Me.m_DeviceList.Length)
            Return LINEERR_NONE
        Else
            Marshal.WriteInt32(New IntPtr(lpdwNumDevs), 0)
            Return LINEERR_NONE
        End If

HandleError:
        HandleError("Tapi32.lineInitialize", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Reads and rewrites the caller's LINEINITIALIZEEXPARAMS block, reports API version
    ''' &amp;H20001, and then runs lineInitialize with the hidden-window option taken from
    ''' dwOptions.
    ''' </summary>
    Public Function lineInitializeEx(ByVal bWide As Boolean, _
                         ByVal lphLineApp As Long, _
                         ByVal hInstance As Integer, _
                         ByVal lpfnCallback As Long, _
                         ByVal lpszAppName As String, _
                         ByVal lpdwNumDevs As Long, _
                         ByVal lpdwAPIVersion As Long, _
                         ByVal lpLineInitializeExParams As Long) As Integer
        On Error GoTo HandleError
        ' Initialises the TAPI operations for the server
        ' lineInitializeEx is quite the same as lineinitialize
        ' Problem with smart client because it is windows less
        ' And set value and bHidden

        ' LINE_INITIALIZEEXPARAMS with
        ' hEvent

        Dim oParam As TapiDef.LINEINITIALIZEEXPARAMS

        DebugOutput(1, "lineInitializeEx: {0}", _
                lphLineApp.ToString & "," & hInstance & "," & _
                lpfnCallback.ToString & "," & lpszAppName & "," & _
                lpdwNumDevs.ToString & "," & lpdwAPIVersion.ToString & "," & _
                lpLineInitializeExParams.ToString & IIf(bWide, ",Wide", ",Ansi"))

        ' With no parameter block, oParam stays zero-filled, so dwOptions is 0 and lineInitialize
        ' gets bHidden = False.
        If lpLineInitializeExParams <> 0 Then
            oParam = CType(Marshal.PtrToStructure(New IntPtr(lpLineInitializeExParams), _
                          GetType(TapiDef.LINEINITIALIZEEXPARAMS)), TapiDef.LINEINITIALIZEEXPARAMS)

            DebugOutput(1, "LineInitializeExParams: {0}", _
                        oParam.dwTotalSize & "," & oParam.dwOptions & "," & _
                        oParam.hEvent & "," & oParam.dwCompletionKey)

            ' Remembers whether the client asked for event-based notification, which m_UseEvent
            ' records for the rest of the session.
            m_UseEvent = ((oParam.dwOptions And TapiDef.LINEINITIALIZEEXOPTION_USEEVENT) <> 0)

            ' hEvent is replaced by the handle of our own event
            oParam.hEvent = CInt(CType(m_Event.SafeWaitHandle.DangerousGetHandle, IntPtr))
            '
            Marshal.StructureToPtr(oParam, New IntPtr(lpLineInitializeExParams), False)
        End If

        ' The API version is always returned as 2.1
        Marshal.WriteInt32(New IntPtr(lpdwAPIVersion), &H20001)

        Return lineInitialize(lphLineApp, hInstance, lpfnCallback, lpszAppName, lpdwNumDevs, CBool(oParam.dwOptions And TapiDef.LINEINITIALIZEEXOPTION_USEHIDDENWINDOW))

HandleError:
        HandleError("Tapi32.lineInitializeEx", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Creates a Connection object in the CREATING state under the line's device, then asks the
    ''' server to dial. The connection handle is written to lphCall and the request id is returned.
    ''' Completion is reported asynchronously: first a delayed reply, then lineMakeCall2 on a worker
    ''' thread.
    ''' </summary>
    Public Function lineMakeCall(ByVal dwRequestId As Integer, _
                          ByVal bWide As Boolean, _
                          ByVal hLine As Integer, _
                          ByVal htCall As Integer, _
                          ByVal lphCall As Long, _
                          ByVal lpszDestAddress As String, _
                          ByVal dwCountryCode As Integer, _
                          ByVal lpCallParams As Long) As Integer
        On Error GoTo HandleError

        DebugOutput(1, "lineMakeCall: {0}", _
                hLine & "," & htCall & "," & lphCall.ToString & "," & lpszDestAddress & "," & _
                dwCountryCode & "," & lpCallParams.ToString & IIf(bWide, ",Wide", ",Ansi"))

        ' Initiates a call on an already open line ...
        ' In the returned parameter is a call ID to handle the created call object
        Dim oDev As TapiObject
        Dim ConnID, CallID As String
        Dim Result As Integer

        ' The line lHandle must be already opened by line Open function because
        ' all call handle is running off the parent Line device !!
        oDev = Me.FetchObject(hLine)

        Dim oData As New UCClient.dbPacket
        ' The packet is built before these checks, but nothing is sent when the line handle is
        ' unknown or the destination is empty.
        If oDev Is Nothing Then
            Return LINEERR_INVALLINEHANDLE
        End If

        If Len(lpszDestAddress) = 0 Then
            Return LINEERR_INVALPARAM
        End If

        ' Fresh connection and call ids are generated here and passed to the server as
        ' NewConnectionId and NewCallId, so the server objects can be linked back to this local
        ' Connection.
        ConnID = GetGuid(False)
        CallID = GetGuid(False)

        DebugOutput(1, "lineMakeCall-oDev: {0}", _
                    oDev.Handle & ",Id=" & oDev.Id & _
                    ",LH=" & oDev.LineHandle & ",LInd=" & oDev.LineIndex & ",LInst=" & oDev.LineInstance & _
                    ",Ty=" & oDev.Type & _
                    ",Dest=" & lpszDestAddress)


        ' The new Connection records the device Id, which lineMakeCall2 later uses to find the
        ' device in specialTSP mode.
        Dim ConnHandle As Integer = AddObject("Connection", New UCClient.dbPacket("Connection", "Id=" & ConnID & ",State=CREATING,CallId=" & CallID & ",DeviceId=" & oDev.Id), oDev.Handle, oDev.LineIndex, oDev.LineInstance, Nothing)

        ' A request id of -1 means the caller did not supply one, so the next id is allocated
        ' here.
        If dwRequestId = -1 Then
            dwRequestId = GetNextRequestId()
        End If

        If m_Special = specialTSP Then
            'FullTSP Monitors call handles and then requires that the call handle referenced in TSP_LINE_ functions
            'matches the call handle used in the monitor.
            FetchObject(ConnHandle).TspHandle = htCall
        End If

        ' In specialDivalto mode, a number longer than six characters gets a "+" prefix. For
        ' example, "0612345678" becomes "+0612345678", while "12345" is left unchanged.
        If m_Special = specialDivalto Then
            ' Prefix the number with + when the client has not done it
            If Len(lpszDestAddress) > 6 AndAlso Not Left(lpszDestAddress, 1) = "+" Then
                lpszDestAddress = "+" & lpszDestAddress
            End If
        End If

        oData("Entity") = "DEVICE"
        oData("Command") = "MakeCall"
        oData("Id") = oDev.Id
        oData("Destination") = lpszDestAddress
        oData("NewConnectionId") = ConnID
        oData("NewCallId") = CallID

        ' In specialDivalto mode the command is issued through dbCommand; every other mode uses
        ' Send with the same packet.
        If m_Special = specialDivalto Then
            m_Session.dbCommand("DEVICE", "MakeCall", oData)
        Else
            m_Session.Send(oData)
        End If

        ' The returned call handle is the local Connection handle, not any server id.
        Marshal.WriteInt32(New IntPtr(lphCall), ConnHandle)

        ' We create a thread to update the call state.
        ' It seems a wait is needed before throwing the events otherwise the events are missed.

        SendDelayedReply(dwRequestId, oDev.LineInstance, dwRequestId, LINEERR_NONE, ConnHandle)

        ' The worker receives {requestId, connection handle}, in the index order that
        ' lineMakeCall2 reads.
        ThreadPool.QueueUserWorkItem(AddressOf lineMakeCall2, New Object() {dwRequestId, ConnHandle})

        DebugOutput(1, "lineMakeCall-result: {0}", dwRequestId)

        ' Success returns the request id rather than LINEERR_NONE, so the caller can match it
        ' against the delayed reply.
        Return dwRequestId

HandleError:
        HandleError("Tapi32.lineMakeCall", Err)
        Return LINEERR_OPERATIONFAILED
    End Function

    ''' <summary>
    ''' Runs on a thread-pool worker. After an eight-second wait, a call still marked CREATING is
    ''' set to COMPLETED, and two LINE_CALLSTATE messages are sent in a fixed order.
    ''' </summary>
    Public Sub lineMakeCall2(ByVal state As Object)
        On Error GoTo HandleError

        ' Updates the call status
        ' When the call is still being created after the wait, it is marked as completed
        ' and the call state messages are sent to the client.

        Dim lDev As Integer
        Dim lCallHandle, lInstance As Integer
        Dim oDev, oCall As Tapi32.TapiObject
        Dim DevId As String

        ' state(0) is read but not used again below; only the handle in state(1) drives the work.
        lDev = state(0) 'dwRequestId
        lCallHandle = state(1) 'lHandle

        ' 8000 ms gives the client time to receive the request reply before call-state events
        ' arrive.
        Thread.Sleep(8000)

        oCall = Me.FetchObject(lCallHandle)

        ' If the call object was removed during the wait, nothing is sent.
        If oCall Is Nothing Then Return

        lInstance = oCall.LineInstance

        ' Only a call that no server event has moved past CREATING is completed here, so states
        ' already set by the server are never overwritten.
        If oCall.oObject("State") = "CREATING" Then
            oCall.oObject("State") = "COMPLETED"

            ' specialTSP routes the messages through the device found by the stored DeviceId;
            ' other modes queue them against the call handle and the line instance.
            If m_Special = specialTSP Then
                DevId = oCall.oObject("DeviceId").ToString
                oDev = FetchObject(DevId)
                SendTspConnMessage(oDev, oCall, LINE_CALLSTATE, &H4000, 1, 0)
                SendTspConnMessage(oDev, oCall, LINE_CALLSTATE, 1, 0, 0)
            Else
                QueueMessage(lCallHandle, LINE_CALLSTATE, _
                            oCall.LineInstance, &H4000, 1, 0)
                QueueMessage(lCallHandle, LINE_CALLSTATE, _
                            oCall.LineInstance, 1, 0, 0)
            End If
        End If

        Return

HandleError:
        HandleError("Tapi32.lineMakeCall2", Err)
        Resume Next
    End Sub

    ''' <summary>
    ''' Logs the arguments and reports success without starting any digit monitoring.
    ''' </summary>
    Public Function lineMonitorDigits(ByVal hCall As Integer, _
                                 ByVal dwDigitModes As Integer) As Integer
        On Error GoTo HandleError

        DebugOutput(1, "lineMonitorDigits: {0}", _
                    hCall & "," & dwDigitModes)


        Return 0

HandleError:
        HandleError("Tapi32.lineMonitorDigits", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Ignores the requested version range, always writing version &amp;H20001 and a fixed
    ''' four-integer extension ID.
    ''' </summary>
    Public Function lineNegotiateAPIVersion(ByVal hLineApp As Integer, _
                                     ByVal dwDeviceID As Integer, _
                                     ByVal dwAPILowVersion As Integer, _
                                     ByVal dwAPIHighVersion As Integer, _
                                     ByVal lpdwAPIVersion As Long, _
                                     ByVal lpExtensionID As Long) As Integer
        On Error GoTo HandleError

        ' Device IDs from the client are offset by m_LineDeviceIDBase. With a base of 5, ID 7
        ' becomes index 2.
        dwDeviceID = dwDeviceID - m_LineDeviceIDBase
        DebugOutput(1, "lineNegotiateAPIVersion: {0}", _
                       hLineApp & "," & dwDeviceID & "," & dwAPILowVersion & "," & dwAPIHighVersion & "," & lpdwAPIVersion.ToString & "," & lpExtensionID.ToString)

        ' The API version is always returned as 2.1
        Marshal.WriteInt32(New IntPtr(lpdwAPIVersion), &H20001)

        ' The four elements of the extension ID are filled in
        Marshal.WriteInt32(New IntPtr(lpExtensionID), 1)
        ' The extension ID is four consecutive 32-bit values at byte offsets 0, 4, 8 and 12,
        ' filled with 1, 2, 3 and 4.
        Marshal.WriteInt32(New IntPtr(lpExtensionID + 4), 2)
        Marshal.WriteInt32(New IntPtr(lpExtensionID + 8), 3)
        Marshal.WriteInt32(New IntPtr(lpExtensionID + 12), 4)

        Return 0

HandleError:
        HandleError("Tapi32.lineNegotiateAPIVersion", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Validates the device, checks the licence count, creates a Line object with an optional
    ''' per-line callback, and starts server monitoring of that device's connections. The new line
    ''' handle is written to lphLine.
    ''' </summary>
    Public Function lineOpen(ByVal bWide As Boolean, _
                             ByVal hLineApp As Integer, _
                             ByVal dwDeviceID As Integer, _
                             ByVal lphLine As Long, _
                             ByVal dwAPIVersion As Integer, _
                             ByVal dwExtVersion As Integer, _
                             ByVal dwCallbackInstance As Integer, _
                             ByVal dwPrivileges As Integer, _
                             ByVal dwMediaModes As Integer, _
                             ByVal lpCallParams As Long, _
                             ByVal lpfnEventProc As Long) As Integer
        On Error GoTo HandleError

        ' The same base offset as lineNegotiateAPIVersion, so both functions see the same device
        ' index.
        dwDeviceID = dwDeviceID - m_LineDeviceIDBase

        DebugOutput(1, "lineOpen: {0}", _
                       hLineApp & "," & dwDeviceID & "," & lphLine.ToString & "," & _
                       dwAPIVersion & "," & dwExtVersion & "," & dwCallbackInstance & "," & _
                       dwPrivileges & "," & dwMediaModes & "," & lpCallParams.ToString & IIf(bWide, ",Wide", ",Ansi"))

        Dim lLine As Integer
        Dim hr As UCClient.dbResult

        ' Creates the line object associated with the device.
        '
        ' Use of dbMonitor to replace declaration/monitor
        '
        ' Check license before opening the line
        '

        Dim oDev As UCClient.dbPacket
        ' An unknown or invalid device fails before any licence is counted.
        oDev = GetDeviceFromIndex(dwDeviceID)
        If oDev Is Nothing OrElse Not oDev.Valid Then
            Return LINEERR_BADDEVICEID
        End If

        ' m_LicenseReq counts the lines requested so far and m_LicenseRes counts the licences
        ' granted. The server is asked only when requests run ahead of grants.
        m_LicenseReq += 1

        If m_LicenseReq > m_LicenseRes Then
            m_LicenseReq += 0

            ' The request carries the new total. For example, with 2 granted, a third open asks
            ' for 3, and m_LicenseRes becomes whatever Count the server returns.
            hr = m_Session.RequestResource("TAPI", m_LicenseReq, "")
            If hr.Success Then
                m_LicenseRes = Val(hr("Count"))
            End If

            ' If the grant is still short, the request count is pulled back to the granted count,
            ' so the rejected open is not counted and the next open asks again.
            If m_LicenseReq > m_LicenseRes Then
                ' First app to breat the licence will be able to run
                m_LicenseReq = m_LicenseRes

                Return &H8000004B
            End If
        End If
        '
        If lpfnEventProc = 0 Then
            ' A zero lpfnEventProc creates the line with no per-line delegate; otherwise the
            ' pointer is wrapped as a LineEvent_Delegate64 for this line only.
            lLine = AddObject("Line", oDev, -1, dwDeviceID, dwCallbackInstance, Nothing)
        Else
            Dim Proc As UCClient.Interfaces.LineEvent_Delegate64
            Proc = Marshal.GetDelegateForFunctionPointer(New IntPtr(lpfnEventProc), GetType(UCClient.Interfaces.LineEvent_Delegate64))
            lLine = AddObject("Line", oDev, -1, dwDeviceID, dwCallbackInstance, Proc)
        End If

        ' Each mode watches CONNECTION objects for the device under the name "UC-CONN-<line>".
        ' specialAM skips InitialValues, and specialOak also watches the device State.
        If m_Special = specialAM Then
            hr = m_Session.dbMonitor("CONNECTION", "UC-CONN-" & lLine, New UCClient.dbFilter("DeviceId", oDev.Id), Nothing, New UCClient.dbFields("All,Call\All"), Nothing, "IGNORE", Nothing)
        ElseIf m_Special = specialOak Then
            hr = m_Session.dbMonitor("DEVICE", "UC-DEV-" & lLine, New UCClient.dbFilter("Id", oDev.Id), Nothing, New UCClient.dbFields("State"), New UCClient.dbOptions("InitialValues"), "IGNORE", Nothing)
            hr = m_Session.dbMonitor("CONNECTION", "UC-CONN-" & lLine, New UCClient.dbFilter("DeviceId", oDev.Id), Nothing, New UCClient.dbFields("All,Call\All"), New UCClient.dbOptions("InitialValues"), "IGNORE", Nothing)
        Else
            hr = m_Session.dbMonitor("CONNECTION", "UC-CONN-" & lLine, New UCClient.dbFilter("DeviceId", oDev.Id), Nothing, New UCClient.dbFields("All,Call\All"), New UCClient.dbOptions("InitialValues"), "IGNORE", Nothing)
        End If

        If lLine < 0 Then
            Return LINEERR_OPERATIONFAILED
        End If

        ' In specialTSP mode the line keeps the callback instance as its TSP handle, just as
        ' lineMakeCall stores htCall on connections.
        If m_Special = specialTSP Then
            FetchObject(lLine).TspHandle = dwCallbackInstance
        End If

        ' The handle written back is the local object handle returned by AddObject.
        Marshal.WriteInt32(New IntPtr(lphLine), lLine)
        Return LINEERR_NONE

HandleError:
        HandleError("Tapi32.lineOpen", Err)
        Resume Next
    End Function

#End Region

End Class
