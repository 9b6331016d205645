' Drives one telephone line through a TSPI service provider DLL that is loaded at run time. Init
' loads the DLL named by IPOffice1.TapiInit and binds its exports to delegate fields. Open then
' negotiates a version, enumerates and initialises the provider, and opens the line, leaving the
' line handle in m_Line; Close releases it. ConnectionCommand maps command packets onto TSPI call
' functions and turns their return codes into dbResult values, while Snapshot and GetCallInfo read
' provider status structures into packets. The provider calls back into LineEvent, which maps call
' ids of 10000 and up back to provider handles through the shared iCallIds table and can chain
' follow-up commands on the thread pool.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports UCClient
Imports UCClient.Interfaces
Public Class TapiDevice
#Region "Declarations"
    ''' <summary>
    ''' Open uses Address as the numeric line id, cut to its last nine characters, and GetCallInfo
    ''' uses it to build a call key. m_Line holds the open line handle and is 0 whenever the line is
    ''' closed; Open and Close both test it.
    ''' </summary>
    Public Address As String = "", Name As String = "",
        Password As String = "",
        m_Line As Integer
    ''' <summary>
    ''' m_MakeCall receives the provider handle from lineMakeCall, but SETUPTRANSFER overwrites it
    ''' with the original connection. m_ConsultCall and m_XferDest hold a pending transfer, which
    ''' LineEvent reads and clears. The three callback delegates are kept in fields so they stay
    ''' reachable while the provider holds their function pointers.
    ''' </summary>
    Dim m_MakeCall As Integer,
        m_MakeDest As String = "",
        m_ConsultCall As Integer,
        m_XferDest As String = "",
        m_NumLines As Integer,
        m_Version As Integer,
    m_LineEvent As LineEvent_Delegate = AddressOf LineEvent,
    m_PhoneEvent As PhoneEvent_Delegate = AddressOf PhoneEvent,
    m_AsyncCompletion As AsyncCompletion_Delegate = AddressOf AsyncCompletion

    ''' <summary>
    ''' Provider permanent id, passed to both providerEnumDevices and providerInit in Open.
    ''' </summary>
    Public gPermanentId As Integer = 99

    ''' <summary>
    ''' Entry points of the loaded provider, bound by Init; any export missing from the DLL leaves
    ''' its field Nothing.
    ''' </summary>
    Dim TSPI_Module As IntPtr,
        TSPI_lineNegotiateTSPIVersion As TSPI_lineNegotiateTSPIVersion_Delegate,
        TSPI_providerInit As TSPI_providerInit_Delegate,
        TSPI_providerEnumDevices As TSPI_providerEnumDevices_Delegate,
        TSPI_providerShutdown As TSPI_providerShutdown_Delegate,
        TSPI_lineGetDevCaps As TSPI_lineGetDevCaps_Delegate,
        TSPI_lineGetAddressCaps As TSPI_lineGetAddressCaps_Delegate,
        TSPI_lineGetAddressStatus As TSPI_lineGetAddressStatus_Delegate,
        TSPI_lineOpen As TSPI_lineOpen_Delegate,
        TSPI_lineClose As TSPI_lineClose_Delegate,
        TSPI_lineAnswer As TSPI_lineAnswer_Delegate,
        TSPI_lineBlindTransfer As TSPI_lineBlindTransfer_Delegate,
        TSPI_lineCloseCall As TSPI_lineCloseCall_Delegate,
        TSPI_lineCompleteCall As TSPI_lineCompleteCall_Delegate,
        TSPI_lineCompleteTransfer As TSPI_lineCompleteTransfer_Delegate,
        TSPI_lineDial As TSPI_lineDial_Delegate,
        TSPI_lineDrop As TSPI_lineDrop_Delegate,
        TSPI_lineGenerateDigits As TSPI_lineGenerateDigits_Delegate,
        TSPI_lineGetCallInfo As TSPI_lineGetCallInfo_Delegate,
        TSPI_lineGetCallStatus As TSPI_lineGetCallStatus_Delegate,
        TSPI_lineForward As TSPI_lineForward_Delegate,
        TSPI_lineHold As TSPI_lineHold_Delegate,
        TSPI_lineMakeCall As TSPI_lineMakeCall_Delegate,
        TSPI_linePark As TSPI_linePark_Delegate,
        TSPI_lineRedirect As TSPI_lineRedirect_Delegate,
        TSPI_lineSetupConference As TSPI_lineSetupConference_Delegate,
        TSPI_lineSetupTransfer As TSPI_lineSetupTransfer_Delegate,
        TSPI_lineUnhold As TSPI_lineUnhold_Delegate,
        TSPI_lineUnpark As TSPI_lineUnpark_Delegate

#End Region
    Public Function Open() As dbResult
        ' Under this handler an error is logged and execution resumes at the statement after the
        ' one that failed. Later steps then run with whatever values are current; the same pattern
        ' is used throughout the class.
        On Error GoTo Failed

        ' An already open line is reported as success without touching the provider.
        If m_Line > 0 Then Return New dbResult("SUCCESS")
        If gEquipment Is Nothing Then Return New dbResult("FAILURE", "NOSESSION")

        If Not Init() Then Return New dbResult("FAILURE", "NOPERMISSION", "Could not create temporary files")
        Dim iVersion, iNumLines, iResult As Integer
        ' Device id -1 asks for the provider-level version, written into m_Version, which lineOpen
        ' and providerShutdown later reuse.
        iResult = TSPI_lineNegotiateTSPIVersion(-1, 65539, 196609, m_Version)
        iResult = TSPI_providerEnumDevices(gPermanentId, m_NumLines, iVersion, 0, m_LineEvent, m_PhoneEvent)
        ' The test below sees the providerInit result; the two earlier results in iResult are
        ' overwritten.
        iResult = TSPI_providerInit(m_Version, gPermanentId, 0, 0, m_NumLines, iVersion, m_AsyncCompletion, iNumLines)

        ' Any nonzero result is reported as its hex code, and zero lines means there is nothing to
        ' open.
        If iResult Then
            Return New dbResult("FAILURE", "UNDERLYING", "Error: " & Hex(iResult))
        ElseIf m_NumLines = 0 Then
            Return New dbResult("FAILURE", "NOSESSION")
        Else
            m_Line = 0
            Dim sId As String = Address
            ' Numbers longer than nine characters are cut to their last nine, and the full value
            ' is stored in TapiEquipment.m_LongLookup under "e" plus the numeric tail. For
            ' example, Address "12345678901" gives sId "345678901" and key "e345678901".
            If Len(sId) > 9 Then
                TapiEquipment.bLongLookup = True
                sId = Right(sId, 9)
                TapiEquipment.m_LongLookup("e" & Val(sId)) = Address
            End If

            ' Device 0 is opened with the numeric id as the second argument. In the TSPI lineOpen
            ' signature that is the handle the provider passes back as htLine to LineEvent; the
            ' provider's own line handle lands in m_Line.
            iResult = TSPI_lineOpen(0, Val(sId), m_Line, m_Version, m_LineEvent)
            If iResult = 0 Then
                ' Requesting status messages depends on the delegate being bound, so the step is
                ' skipped when it is Nothing.
                If Not TSPI_lineSetStatusMessages Is Nothing Then
                    iResult = TSPI_lineSetStatusMessages(m_Line, &H1FFFFFF, &H1FF)
                End If
            Else
                ' m_Line is reset so a later Open tries again instead of taking the early success
                ' path.
                m_Line = 0
                Return New dbResult("FAILURE", "UNDERLYING", "Error: " & Hex(iResult))
            End If
        End If

        Return New dbResult("SUCCESS")
Failed:
        DealError(Err.Description & " @ TapiDevice.Open")
        Resume Next
    End Function

    Public Function Init() As Boolean
        On Error GoTo Failed
        ' The module path comes from IPOffice1.TapiInit on every call, even when the library is
        ' already loaded and the function returns at once.
        Dim sModule As String = IPOffice1.TapiInit(Address)
        ' The module handle is kept after Close, so repeat calls reuse the delegates already
        ' bound.
        If TSPI_Module <> IntPtr.Zero Then Return True
        TSPI_Module = LoadLibrary(sModule)
        If TSPI_Module = IntPtr.Zero Then Return False

        ' From here a missing export makes GetDelegateForFunctionPointer throw on a zero pointer.
        ' The error is skipped and that delegate stays Nothing, which Open and Snapshot test for
        ' before use.
        On Error Resume Next
        TSPI_lineAnswer = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineAnswer"), GetType(TSPI_lineAnswer_Delegate))
        TSPI_lineBlindTransfer = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineBlindTransfer"), GetType(TSPI_lineBlindTransfer_Delegate))
        TSPI_lineClose = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineClose"), GetType(TSPI_lineClose_Delegate))
        TSPI_lineCloseCall = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineCloseCall"), GetType(TSPI_lineCloseCall_Delegate))
        TSPI_lineCompleteCall = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineCompleteCall"), GetType(TSPI_lineCompleteCall_Delegate))
        TSPI_lineCompleteTransfer = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineCompleteTransfer"), GetType(TSPI_lineCompleteTransfer_Delegate))
        TSPI_lineDevSpecific = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineDevSpecific"), GetType(TSPI_lineDevSpecific_Delegate))
        TSPI_lineDial = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineDial"), GetType(TSPI_lineDial_Delegate))
        TSPI_lineDrop = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineDrop"), GetType(TSPI_lineDrop_Delegate))
        TSPI_lineForward = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineForward"), GetType(TSPI_lineForward_Delegate))
        TSPI_lineForwardCancel = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineForward"), GetType(TSPI_lineForwardCancel_Delegate))
        TSPI_lineGenerateDigits = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGenerateDigits"), GetType(TSPI_lineGenerateDigits_Delegate))
        TSPI_lineGetAddressStatus = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGetAddressStatus"), GetType(TSPI_lineGetAddressStatus_Delegate))
        TSPI_lineGetAddressCaps = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGetAddressCaps"), GetType(TSPI_lineGetAddressCaps_Delegate))
        TSPI_lineGetCallInfo = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGetCallInfo"), GetType(TSPI_lineGetCallInfo_Delegate))
        TSPI_lineGetCallStatus = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGetCallStatus"), GetType(TSPI_lineGetCallStatus_Delegate))
        TSPI_lineGetLineDevStatus = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGetLineDevStatus"), GetType(TSPI_lineGetLineDevStatus_Delegate))
        TSPI_lineHold = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineHold"), GetType(TSPI_lineHold_Delegate))
        TSPI_lineMakeCall = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineMakeCall"), GetType(TSPI_lineMakeCall_Delegate))
        TSPI_lineNegotiateTSPIVersion = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineNegotiateTSPIVersion"), GetType(TSPI_lineNegotiateTSPIVersion_Delegate))
        TSPI_lineOpen = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineOpen"), GetType(TSPI_lineOpen_Delegate))
        TSPI_linePark = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_linePark"), GetType(TSPI_linePark_Delegate))
        TSPI_lineRedirect = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineRedirect"), GetType(TSPI_lineRedirect_Delegate))
        TSPI_lineSetupConference = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineSetupConference"), GetType(TSPI_lineSetupConference_Delegate))
        TSPI_lineSetupTransfer = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineSetupTransfer"), GetType(TSPI_lineSetupTransfer_Delegate))
        TSPI_lineUnhold = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineUnhold"), GetType(TSPI_lineUnhold_Delegate))
        TSPI_lineUnpark = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineUnpark"), GetType(TSPI_lineUnpark_Delegate))

        TSPI_providerEnumDevices = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_providerEnumDevices"), GetType(TSPI_providerEnumDevices_Delegate))
        TSPI_providerInit = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_providerInit"), GetType(TSPI_providerInit_Delegate))
        TSPI_providerShutdown = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_providerShutdown"), GetType(TSPI_providerShutdown_Delegate))

        TSPI_lineGetDevCaps = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGetDevCaps"), GetType(TSPI_lineGetDevCaps_Delegate))
        ' True is returned even when some exports were missing.
        Return True
Failed:
        DealError(Err.Description & " @ TapiDevice.Init")
        Resume Next
    End Function

    Public Function Close() As dbResult
        On Error GoTo Failed
        If m_Line > 0 Then
            ' The line is closed before the provider is shut down with the negotiated version;
            ' both results are discarded.
            Dim iResult As Integer = TSPI_lineClose(m_Line)
            iResult = TSPI_providerShutdown(m_Version, 0)
            ' Clearing m_Line lets Open run the full provider start-up again.
            m_Line = 0
        End If
        Return New dbResult("SUCCESS")
Failed:
        DealError(Err.Description & " @ TapiDevice.Close")
        Resume Next
    End Function

    Public Function FeatureCommand(ByVal Packet As dbPacket) As dbResult
        On Error GoTo Failed

        ' The packet is handed whole to IPOffice1.CustomCommand together with this device.
        Return IPOffice1.CustomCommand(Me, Packet)

Failed:
        DealError(Err.Description & " @ FeatureCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' Reports line status in two steps. Device status updates DND, message and forward state
    ''' through gEquipment; address status then decides the HELD, OFFHOOK or ONHOOK state returned
    ''' to the caller.
    ''' </summary>
    Public Function Snapshot() As dbResult
        On Error GoTo Failed

        Dim lpStatus As LINEADDRESSSTATUS,
            lpDevStatus As LINEDEVSTATUS,
            iResult As Integer,
            pkt As New dbPacket("Snapshot")

GetDevice:
        ' New Char(1400) holds 1401 elements; dwTotalSize tells the provider how much room the
        ' structure offers.
        lpDevStatus.mem = New Char(1400) {}
        lpDevStatus.dwTotalSize = 1636
        Dim vl As New dbValues
        On Error Resume Next
        ' iResult is preset to -1 so that an exception in the call, such as an unbound delegate,
        ' skips the parsing below instead of reading an empty buffer.
        iResult = -1
        iResult = TSPI_lineGetLineDevStatus(m_Line, lpDevStatus)
        On Error GoTo Failed

        If iResult = 0 Then
            Dim sr As String = New String(lpDevStatus.mem)
            ' Fields are found relative to the first null character: DND is nonzero 5 past it and
            ' messages 11 past it. The forward destination is the 8 characters after the second
            ' null found from 28 past it, trimmed, and reads OFF when blank.
            Dim i As Integer = InStr(1, sr, vbNullChar)
            vl("DndState") = IIf(AscW(Mid(sr, i + 5, 1)) <> 0, "ON", "OFF")
            vl("MessageState") = IIf(AscW(Mid(sr, i + 11, 1)) > 0, "ON", "OFF")
            i = InStr(i + 28, sr, vbNullChar)
            i = InStr(i + 1, sr, vbNullChar)
            Dim s As String = ZTrim(Mid(sr, i + 1, 8))
            vl("ForwardState") = IIf(Len(s) > 0, s, "OFF")
            gEquipment.PostDeviceEvent("Update", Address, vl)
        End If

GetStatus:
        ' Without address status no state can be reported, so this counts as no session.
        If TSPI_lineGetAddressStatus Is Nothing Then Return New dbResult("FAILURE", "NOSESSION")
        lpStatus.dwTotalSize = 1064
        iResult = TSPI_lineGetAddressStatus(m_Line, 0, lpStatus)

        If iResult = 0 Then
            ' Held calls take priority: one active and one held call gives HELD, only active calls
            ' gives OFFHOOK, and none gives ONHOOK.
            If lpStatus.dwNumOnHoldCalls + lpStatus.dwNumOnHoldPendCalls > 0 Then
                pkt("State") = "HELD"
            ElseIf lpStatus.dwNumActiveCalls > 0 Then
                pkt("State") = "OFFHOOK"
            Else
                pkt("State") = "ONHOOK"
            End If

            ' A CheckMessage command runs as a side effect of each successful snapshot, and its
            ' result is ignored.
            IPOffice1.CustomCommand(Me, New dbPacket("", "Command=CheckMessage"))
            Snapshot = New dbResult("SUCCESS", pkt)
            Return Snapshot
        Else
            Snapshot = New dbResult("FAILURE")
            Return Snapshot
        End If

Failed:
        DealError(Err.Description & " @ TapiDevice.Snapshot")
        Resume Next
    End Function

    ''' <summary>
    ''' Releases a provider call handle; errors are only logged.
    ''' </summary>
    Public Sub CloseCall(ByVal iCall As Integer)
        On Error GoTo Failed
        TSPI_lineCloseCall(iCall)
        Exit Sub

Failed:
        DealError(Err.Description & " @ TapiDevice.CloseCall")
        Resume Next
    End Sub

    ''' <summary>
    ''' Thread-pool callback that waits the packet's Delay in milliseconds and then runs it through
    ''' ConnectionCommand. A packet with no Delay or a zero Delay is dropped, which is why every
    ''' packet queued here carries one.
    ''' </summary>
    Public Sub ConnectionCommandDelay(ByVal state As Object)
        On Error GoTo Failed

        Dim pkt As dbPacket = state, iDelay As Integer = pkt.Value("Delay", 0)
        If iDelay = 0 Then Exit Sub
        Thread.Sleep(iDelay)
        ConnectionCommand(pkt)
        Exit Sub

Failed:
        DealError(Err.Description & " @ TapiDevice.ConnectionCommandDelay")
        Resume Next
    End Sub

    ''' <summary>
    ''' Dispatches on the upper-cased Command, giving asynchronous calls a fresh RequestId. Zero or
    ''' positive results are success, LINEERR_INVALCALLHANDLE is NOTAVAILABLE, and anything else is
    ''' reported in hex. SENDMESSAGE and unlisted commands leave iResult at 0 and so report success.
    ''' </summary>
    Public Function ConnectionCommand(ByVal Packet As dbPacket) As dbResult
        On Error GoTo Failed

        Dim iResult, iConnection, iConsult As Integer,
            sDestination As String = DigitsOnly(Packet.Value("Destination")),
            lp As LINECALLPARAMS,
            sTemp As String = Packet.Value("Connection", "")
        ' Only the part after the first hyphen is used, so "201-10005" gives 10005. With no
        ' hyphen, InStr returns 0 and Val reads the whole string.
        iConnection = Val(Mid(sTemp, InStr(sTemp, "-") + 1))
        sTemp = Packet.Value("Consultation", "")
        iConsult = Val(Mid(sTemp, InStr(sTemp, "-") + 1))

        Select Case UCase(Packet.Value("Command"))
            Case "ANSWER"
                iResult = TSPI_lineAnswer(RequestId, iConnection, "", 0)

            Case "CONFERENCECOMPLETE"
                ' Differs from TRANSFERCOMPLETE only in the last transfer-mode argument, which is
                ' 2 here and 1 there.
                iResult = TSPI_lineCompleteTransfer(RequestId, iConnection, iConsult, 0, 0, 2)

            Case "DEFLECT"
                iResult = TSPI_lineRedirect(RequestId, iConnection, sDestination, 0)

            Case "DIAL"
                ' A destination ending in X is dialled and then completed as a transfer 500 ms
                ' later. Connection and Consultation are swapped in the queued packet, so the
                ' completion runs on the other call with the dialled call as its consultation.
                If Right(Packet.Value("Destination"), 1) = "X" Then
                    iResult = TSPI_lineDial(RequestId, iConnection, sDestination, 0)
                    ThreadPool.QueueUserWorkItem(AddressOf ConnectionCommandDelay, New dbPacket("Packet", "Command=TransferComplete,Delay=500,Connection=" & Packet.Value("Consultation", "") & ",Consultation=" & Packet.Value("Connection", "")))
                Else
                    iResult = TSPI_lineDial(RequestId, iConnection, sDestination, 0)
                End If

            Case "HANGUP"
                iResult = TSPI_lineDrop(RequestId, iConnection, "", 0)

            Case "HOLD"
                iResult = TSPI_lineHold(RequestId, iConnection)

            Case "MAKECALL", "FEATURE"
                ' Outgoing calls get an id of 10000 or more from GetNewCallId; a lower value is
                ' treated as a failed allocation.
                iConnection = GetNewCallId()
                If iConnection < 10000 Then Return New dbResult("FAILURE", "DATAERROR")
                ' The lock keeps LineEvent from reading the new id's slot before it holds the
                ' provider handle returned in m_MakeCall. For example, id 10007 maps to
                ' iCallIds(7).
                SyncLock iCallIds_Sync
                    m_MakeDest = ""
                    iResult = TSPI_lineMakeCall(RequestId, m_Line, iConnection, m_MakeCall, sDestination, 0, 0)
                    iCallIds(iConnection - 10000) = m_MakeCall
                    ' A positive result is an asynchronous request id, and only then is the
                    ' destination remembered.
                    If iResult > 0 Then m_MakeDest = sDestination
                End SyncLock

            Case "PICKUP"
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

            Case "TRANSFERCANCEL"
                ' Equal ids mean there is no separate consultation call, so the original is simply
                ' taken off hold. Otherwise the consultation call is dropped, and an Unhold for
                ' the original follows 500 ms later on the thread pool.
                If iConnection = iConsult Then
                    iResult = TSPI_lineUnhold(RequestId, iConnection)
                Else
                    iResult = TSPI_lineDrop(RequestId, iConsult, "", 0)
                    ThreadPool.QueueUserWorkItem(AddressOf ConnectionCommandDelay, New dbPacket("Packet", "Command=Unhold,Delay=500,Connection=" & Packet.Value("Connection", "")))
                End If

            Case "TRANSFERBLIND"
                iResult = TSPI_lineBlindTransfer(RequestId, iConnection, sDestination, 0)

            Case "SETUPTRANSFER"
                ' The consultation call gets its own id of 10000 or more, mapped to the provider
                ' handle. m_MakeCall is set to the original connection so LineEvent can pair the
                ' two calls.
                iConsult = GetNewCallId()
                If iConsult < 10000 Then Return New dbResult("FAILURE", "DATAERROR")
                m_XferDest = ""
                SyncLock iCallIds_Sync
                    iResult = TSPI_lineSetupTransfer(RequestId, iConnection, iConsult, m_ConsultCall, IntPtr.Zero)
                    iCallIds(iConsult - 10000) = m_ConsultCall
                    m_MakeCall = iConnection
                    ' m_XferDest is set only when the provider accepts the request. LineEvent
                    ' dials it, with any / replaced by X, once the consultation call reaches dial
                    ' tone.
                    If iResult > 0 Then m_XferDest = sDestination & IIf(UCase(Packet.Value("Command")) = "TRANSFERBLIND", "/", "")
                End SyncLock

            Case "UNHOLD"
                iResult = TSPI_lineUnhold(RequestId, iConnection)

            Case "SENDMESSAGE"

            Case "SENDDTMF"
                ' Digit generation takes the call handle directly, with no request id.
                iResult = TSPI_lineGenerateDigits(iConnection, 0, 2, Packet.Value("DTMF"), 0)

            Case "TRANSFERCOMPLETE"
                iResult = TSPI_lineCompleteTransfer(RequestId, iConnection, iConsult, 0, 0, 1)
        End Select

        If iResult >= 0 Then
            Return New dbResult("SUCCESS")
        ElseIf iResult = LINEERR_INVALCALLHANDLE Then
            Return New dbResult("FAILURE", "NOTAVAILABLE")
        Else
            Return New dbResult("FAILURE", "UNDERLYING", "Error: " & Hex(iResult))
        End If

Failed:
        DealError(Err.Description & " @ TapiDevice.ConnectionCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' Hands out request ids 1 to 999 under a lock and never returns 0. After 999 the counter
    ''' reaches 1000 and is reset, so the next id is 1.
    ''' </summary>
    Public Function RequestId() As Integer
        Static iRequestId As Integer, oRequestLock As New Object
        SyncLock oRequestLock
            iRequestId += 1
            If iRequestId >= 1000 Then iRequestId = 1
            Return iRequestId
        End SyncLock
    End Function

    ''' <summary>
    ''' Builds a Call packet for one call handle from the provider's call info and call status. The
    ''' packet reflects whatever the two structures hold after the calls.
    ''' </summary>
    Public Function GetCallInfo(ByVal hDevice As Long) As dbPacket
        On Error GoTo Failed

        Dim iResult As Long, LineCallInfo As LINECALLINFO,
            LineCallStatus As LINECALLSTATUS,
            iOffset As Integer
        Dim pkt As New dbPacket("Call")
        ' Each dwTotalSize tells the provider how much room its structure has; the Text and mem
        ' arrays hold one element more than the number given to New.
        LineCallInfo.Text = New Char(4000) {}
        LineCallInfo.dwTotalSize = 4308
        iResult = TSPI_lineGetCallInfo(hDevice, LineCallInfo)
        LineCallStatus.mem = New Byte(2000) {}
        LineCallStatus.dwTotalSize = 2036
        iResult = TSPI_lineGetCallStatus(hDevice, LineCallStatus)
        ' Offsets reported by the provider count from the start of the structure; subtracting 307
        ' turns them into positions within Text for getCallText.
        iOffset = 307

        Select Case LineCallInfo.dwOrigin
            Case LINECALLORIGIN_EXTERNAL
                pkt("Origin") = "EXTERNAL"
            Case LINECALLORIGIN_INTERNAL
                pkt("Origin") = "INTERNAL"
            Case LINECALLORIGIN_OUTBOUND
                pkt("Origin") = "OUTBOUND"
            Case LINECALLORIGIN_UNAVAIL
                pkt("Origin") = "UNAVAIL"
            Case LINECALLORIGIN_UNKNOWN
                pkt("Origin") = "UNKNOWN"
        End Select

        Select Case LineCallInfo.dwReason
            Case LINECALLREASON_DIRECT
            Case LINECALLREASON_PICKUP
                pkt("Cause") = "PICKUP"
            Case LINECALLREASON_UNPARK
                pkt("Cause") = "UNPARK"
            Case LINECALLREASON_REDIRECT
                pkt("Cause") = "REDIRECT"
            Case TapiCommon.LineCallReason.LINECALLREASON_REMINDER
                pkt("Cause") = "RECALL"
            Case LINECALLREASON_TRANSFER
                pkt("Cause") = "TRANSFER"
        End Select

        ' Only the outbound origin bit is tested, so any origin without it counts as incoming.
        If (LineCallInfo.dwOrigin And LINECALLORIGIN_OUTBOUND) > 0 Then
            pkt("Direction") = "O"
        Else
            pkt("Direction") = "I"
        End If
        pkt("RelatedCall") = LineCallInfo.dwRelatedCallID

        ' The low 12 bits carry the trunk number, with all ones meaning none. For example, &H1005
        ' gives Trunk "5", and &HFFF gives no Trunk value.
        If (LineCallInfo.dwTrunk And &HFFF) <> &HFFF Then
            pkt("Trunk") = (LineCallInfo.dwTrunk And &HFFF) & ""
        End If

        ' Any state not matched here, idle included, is reported as CONNECTED.
        Select Case LineCallStatus.dwCallState
            Case LINECALLSTATE_OFFERING
                pkt("QuickState") = "RINGING"
            Case LINECALLSTATE_DIALTONE, LINECALLSTATE_DIALING
                pkt("QuickState") = "DIALTONE"
            Case LINECALLSTATE_ONHOLD
                pkt("QuickState") = "HELD"
            Case Else
                pkt("QuickState") = "CONNECTED"
        End Select

        If LineCallInfo.dwCallerIDOffset > 0 Then
            Dim sText As String = getCallText(LineCallInfo.Text, LineCallInfo.dwCallerIDOffset - iOffset, LineCallInfo.dwCallerIDSize)
            ' A leading m_Trunk prefix is stripped from the caller number, so prefix "9" turns
            ' "90123" into "0123".
            If Len(m_Trunk) > 0 And Left(sText, Len(m_Trunk)) = m_Trunk Then sText = Mid(sText, Len(m_Trunk) + 1)
            pkt("CallerTel") = sText
            If LineCallInfo.dwCallerIDNameOffset > 0 Then pkt.Value("CallerName", True) = Proper(getCallText(LineCallInfo.Text, LineCallInfo.dwCallerIDNameOffset - iOffset, LineCallInfo.dwCallerIDNameSize))
        End If

        If LineCallInfo.dwCalledIDOffset > 0 Then
            ' While the call is at dial tone or dialling, the called number is skipped.
            If (LineCallStatus.dwCallState = LINECALLSTATE_DIALTONE Or
                LineCallStatus.dwCallState = LINECALLSTATE_DIALING) Then
                GoTo NoCalledId
            End If
            pkt("CalledTel") = getCallText(LineCallInfo.Text, LineCallInfo.dwCalledIDOffset - iOffset, LineCallInfo.dwCalledIDSize)
            If LineCallInfo.dwCalledIDNameOffset > 0 Then pkt("CalledName") = Proper(getCallText(LineCallInfo.Text, LineCallInfo.dwCalledIDNameOffset - iOffset, LineCallInfo.dwCalledIDNameSize))
        End If

NoCalledId:
        If LineCallInfo.dwConnectedIDOffset > 0 Then
            pkt("ConnectedTel") = getCallText(LineCallInfo.Text, LineCallInfo.dwConnectedIDOffset - iOffset, LineCallInfo.dwConnectedIDSize)
            If LineCallInfo.dwConnectedIDNameOffset > 0 Then pkt("ConnectedName") = Proper(getCallText(LineCallInfo.Text, LineCallInfo.dwConnectedIDNameOffset - iOffset, LineCallInfo.dwConnectedIDNameSize))
            ' Unless correction is switched off, a connected party that differs from the called
            ' number replaces the caller fields.
            If Not gEquipment.gNoConnectedCorrection Then
                If pkt("CalledTel") <> pkt("ConnectedTel") Then
                    pkt("CallerTel") = pkt("ConnectedTel")
                    pkt.Value("CallerName", True) = pkt("ConnectedName")
                End If
            End If
        End If

NoConnectedId:
        If LineCallInfo.dwRedirectingIDOffset > 0 Then
            pkt("RedirectingTel") = getCallText(LineCallInfo.Text, LineCallInfo.dwRedirectingIDOffset - iOffset, LineCallInfo.dwRedirectingIDSize)
            If LineCallInfo.dwRedirectingIDNameOffset > 0 Then pkt("RedirectingName") = Proper(getCallText(LineCallInfo.Text, LineCallInfo.dwRedirectingIDNameOffset - iOffset, LineCallInfo.dwRedirectingIDNameSize))
            ' This step runs after the connected step, so with correction on a redirecting party
            ' wins over the connected party as caller.
            If Not gEquipment.gNoConnectedCorrection Then
                pkt("CallerTel") = pkt("RedirectingTel")
                pkt.Value("CallerName", True) = pkt("RedirectingName")
            End If
        End If

NoRedirectingId:
        If LineCallInfo.dwRedirectionIDOffset > 0 Then
            pkt("RedirectionTel") = getCallText(LineCallInfo.Text, LineCallInfo.dwRedirectionIDOffset - iOffset, LineCallInfo.dwRedirectionIDSize)
            If LineCallInfo.dwRedirectionIDNameOffset > 0 Then pkt("RedirectionName") = Proper(getCallText(LineCallInfo.Text, LineCallInfo.dwRedirectionIDNameOffset - iOffset, LineCallInfo.dwRedirectionIDNameSize))
        End If

NoRedirectionId:
        pkt("Connection") = hDevice
        ' The provider call id is the call key when nonzero; otherwise Address and the handle are
        ' joined, for example "201-4567".
        pkt("Call") = IIf(LineCallInfo.dwCallID <> 0, LineCallInfo.dwCallID & "", Address & "-" & hDevice)
        Return pkt

Failed:
        DealError(Err.Description & " @ TapiDevice.GetCallInfo")
        Resume Next
    End Function

    ''' <summary>
    ''' Reads every second character from the 1-based iStart, stopping at Chr(0) or after iLength
    ''' characters. For example, "a_b_c" from 1 with length 3 gives "abc".
    ''' </summary>
    Private Function getCallText(ByVal sText As String, ByVal iStart As Integer, ByVal iLength As Integer)
        getCallText = ""
        For i As Integer = 1 To iLength
            Dim s As String = Mid(sText, iStart, 1)
            If s = Chr(0) Then Exit For
            getCallText &= s
            iStart += 2
        Next
    End Function

    ''' <summary>
    ''' Target of m_PhoneEvent passed to providerEnumDevices; phone events are accepted and ignored.
    ''' </summary>
    Sub PhoneEvent(ByVal htPhone As Integer, ByVal dwMsg As Integer, ByVal dwParam1 As Integer, ByVal dwParam2 As Integer, ByVal dwParam3 As Integer)
    End Sub

    ''' <summary>
    ''' Provider callback for line and call events. Call ids of 10000 or more are translated to
    ''' provider handles through iCallIds before the event goes on to gEquipment.LineEvent.
    ''' </summary>
    Sub LineEvent(ByVal htLine As Integer, ByVal htCall As Integer, ByVal dwMsg As Integer, ByVal dwParam1 As Integer, ByVal dwParam2 As Integer, ByVal dwParam3 As Integer)
        On Error GoTo Failed

        ' For a new call, the TSPI standard puts the provider's handle in dwParam1 and the address
        ' for the caller's handle in dwParam2. Writing the same value back means provider-created
        ' calls carry their own handle as htCall, and this happens even before the gEquipment
        ' check.
        If dwMsg = LINE_NEWCALL Then Marshal.WriteInt32(New IntPtr(dwParam2), dwParam1)

        If gEquipment Is Nothing Then Exit Sub

        If htCall >= 10000 Then
            Dim j As Integer = htCall - 10000, pkt As dbPacket
            ' Ids beyond the table are passed on untranslated.
            If j <= UBound(iCallIds) Then
                SyncLock iCallIds_Sync
                    htCall = iCallIds(j)
                    If dwMsg = LINE_CALLSTATE And dwParam1 = LINECALLSTATE_DIALTONE Then
                        ' When the consultation call from SETUPTRANSFER reaches dial tone with a
                        ' destination pending, a Dial with Delay=1 is queued, with / turned into
                        ' X. The transfer state is cleared so later dial-tone events do not queue
                        ' it again.
                        If htCall = m_ConsultCall AndAlso Len(m_XferDest) > 0 Then
                            Dim sCommand As String = "Packet", sCommandValue As String = "Command=Dial,Delay=1,Connection=" & Address & "-" & m_ConsultCall & ",Consultation=" & Address & "-" & m_MakeCall & ",Destination=" & Replace(m_XferDest, "/", "X")
                            pkt = New dbPacket(sCommand, sCommandValue)
                            m_ConsultCall = 0 : m_MakeCall = 0 : m_XferDest = ""
                            ThreadPool.QueueUserWorkItem(AddressOf ConnectionCommandDelay, pkt)
                        End If
                    End If
                    ' An idle call frees its slot. This event still goes out with the handle read
                    ' above, but later events for the id map to 0 and are dropped.
                    If dwMsg = LINE_CALLSTATE And dwParam1 = LINECALLSTATE_IDLE Then iCallIds(j) = 0
                    ' Exit Sub inside SyncLock still releases the lock.
                    If htCall <= 0 Then Exit Sub
                End SyncLock
            End If
        End If

        gEquipment.LineEvent(htLine, htCall, dwMsg, dwParam1, dwParam2, dwParam3)
        Exit Sub
Failed:
        DealError(Err.Description & " @ TapiDevice.LineEvent")
        Resume Next
    End Sub

End Class
