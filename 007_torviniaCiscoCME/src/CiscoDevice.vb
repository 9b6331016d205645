' Drives one phone extension through a TAPI service provider DLL that it loads itself. Init writes
' the provider and a helper DLL from the project resources via FileUpdate, stores the line
' settings from gEquipment in the registry, loads the library and binds each TSPI export to a
' delegate field. Open must come after that: it initialises the provider once and opens the line,
' keeping the handle in m_Line. ConnectionCommand turns command packets into TSPI calls on call
' ids parsed from connection strings, sometimes queueing a delayed follow-up through
' ConnectionCommandDelay. GetCallInfo reads a call's info and status into a packet; new call ids
' are entered into the shared iCallIds table under iCallIds_Sync.
Imports System.IO
Imports UCClient

Partial Public Class CiscoDevice

	''' <summary>
	''' Extension number; it names the temp provider file, goes into the registry as Number1, is
	''' passed as Val(Address) to TSPI_lineOpen, and prefixes call identifiers as "Address-handle".
	''' </summary>
	Public Address As String = ""
	Public Name As String = ""
	Public Online As Boolean = False
	Public State As String = "OFFLINE"

	''' <summary>
	''' Line handle written by TSPI_lineOpen; 0 means not open, Open returns early when it is above
	''' 0, and Close resets it to 0.
	''' </summary>
	Private m_Line As Integer
	''' <summary>
	''' Set once TSPI_providerInit has succeeded, so later Open calls on this instance skip it,
	''' including after a Close.
	''' </summary>
	Private m_Started As Boolean = False
	''' <summary>
	''' Receives the provider call handle from TSPI_lineMakeCall; SETUPTRANSFER overwrites it with
	''' the original call id.
	''' </summary>
	Private m_MakeCall As Integer
	''' <summary>
	''' Receives the consultation call handle produced by TSPI_lineSetupTransfer.
	''' </summary>
	Private m_ConsultCall As Integer
	''' <summary>
	''' Cleared at each transfer setup and set to the destination only when the setup returns a
	''' positive request id, with a trailing "X" for a blind transfer.
	''' </summary>
	Private m_XferDest As String = ""
	''' <summary>
	''' Kept in fields so the delegate objects are not garbage collected while the native provider
	''' can still call back through the pointers handed to it.
	''' </summary>
	Private m_LineEvent As New LineEvent_Delegate(AddressOf LineEvent)
	Private m_AsyncCompletion As New AsyncCompletion_Delegate(AddressOf TapiCommon.AsyncCompletion)

	''' <summary>
	''' Module handle from LoadLibrary; 0 until loaded, and Init loads it only once per instance.
	''' </summary>
	Private TSPI_Module As IntPtr
	''' <summary>
	''' Delegate fields bound from the provider's exports by Init; they stay Nothing until then,
	''' which Snapshot checks before using one.
	''' </summary>
	Private TSPI_lineNegotiateTSPIVersion As TSPI_lineNegotiateTSPIVersion_Delegate
	Private TSPI_providerInit As TSPI_providerInit_Delegate
	Private TSPI_providerShutdown As TSPI_providerShutdown_Delegate
	Private TSPI_lineOpen As TSPI_lineOpen_Delegate
	Private TSPI_lineClose As TSPI_lineClose_Delegate
	Private TSPI_lineAnswer As TSPI_lineAnswer_Delegate
	Private TSPI_lineBlindTransfer As TSPI_lineBlindTransfer_Delegate
	Private TSPI_lineCloseCall As TSPI_lineCloseCall_Delegate
	Private TSPI_lineCompleteCall As TSPI_lineCompleteCall_Delegate
	Private TSPI_lineCompleteTransfer As TSPI_lineCompleteTransfer_Delegate
	Private TSPI_lineDial As TSPI_lineDial_Delegate
	Private TSPI_lineDrop As TSPI_lineDrop_Delegate
	Private TSPI_lineGenerateDigits As TSPI_lineGenerateDigits_Delegate
	Private TSPI_lineGetAddressStatus As TSPI_lineGetAddressStatus_Delegate
	Private TSPI_lineGetCallInfo As TSPI_lineGetCallInfo_Delegate
	Private TSPI_lineGetCallStatus As TSPI_lineGetCallStatus_Delegate
	Private TSPI_lineForward As TSPI_lineForward_Delegate
	Private TSPI_lineHold As TSPI_lineHold_Delegate
	Private TSPI_lineMakeCall As TSPI_lineMakeCall_Delegate
	Private TSPI_linePark As TSPI_linePark_Delegate
	Private TSPI_lineRedirect As TSPI_lineRedirect_Delegate
	Private TSPI_lineSetupConference As TSPI_lineSetupConference_Delegate
	Private TSPI_lineSetupTransfer As TSPI_lineSetupTransfer_Delegate
	Private TSPI_lineUnhold As TSPI_lineUnhold_Delegate
	Private TSPI_lineUnpark As TSPI_lineUnpark_Delegate

	''' <summary>
	''' Callback signature the provider uses to report line events; the htLine it carries is the
	''' value passed to TSPI_lineOpen.
	''' </summary>
	Public Delegate Sub LineEvent_Delegate(htLine As Integer, htCall As Integer, dwMsg As Integer, dwParam1 As Integer, dwParam2 As Integer, dwParam3 As Integer)
	Public Delegate Sub PhoneEvent_Delegate(htPhone As Integer, dwMsg As Integer, dwParam1 As Integer, dwParam2 As Integer, dwParam3 As Integer)

	Public Delegate Sub AsyncCompletion_Delegate(dwRequestID As Integer, lResult As Integer)

	''' <summary>
	''' Managed signatures of the provider exports; call handles are UInteger, and string parameters
	''' marked LPWStr are marshalled as wide strings.
	''' </summary>
	Public Delegate Function TSPI_lineAnswer_Delegate(dwRequestID As Integer, hdCall As UInteger, lpsUserUserInfo As String, dwSize As Integer) As Integer
	Public Delegate Function TSPI_lineBlindTransfer_Delegate(dwRequestID As Integer, hdCall As UInteger,
									<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> ByVal lpszDestAddress As String, dwCountryCode As Integer) As Integer
	Public Delegate Function TSPI_lineCloseCall_Delegate(hdCall As UInteger) As Integer
	Public Delegate Function TSPI_lineClose_Delegate(hdLine As Integer) As Integer
	Public Delegate Function TSPI_lineCompleteCall_Delegate(dwRequestID As Integer, hdCall As UInteger, ByRef lpdwCompletionID As Integer, dwCompletionMode As Integer, dwMessageID As Integer) As Integer
	Public Delegate Function TSPI_lineCompleteTransfer_Delegate(dwRequestID As Integer, hdCall As UInteger, hdConsultCall As Int32, htConfCall As Integer, ByRef lphdConfCall As Integer, dwTransferMode As Integer) As Integer
	Public Delegate Function TSPI_lineDial_Delegate(dwRequestID As Integer, hdCall As UInteger,
									<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> lpszDestAddress As String, dwCountryCode As Integer) As Integer
	Public Delegate Function TSPI_lineDrop_Delegate(dwRequestID As Integer, hdCall As UInteger, lpsUserUserInfo As String, dwSize As Integer) As Integer
	Public Delegate Function TSPI_lineForward_Delegate(dwRequestID As Integer, hdLine As Integer,
										bAllAddresses As Integer, dwAddressID As Integer, ByRef lpForwardList As TapiCommon.LINEFORWARDLIST,
										dwNumRingsNoAnswer As Integer, htConsultCall As Integer,
										ByRef lphdConsultCall As Integer, ByRef lpCallParams As TapiCommon.LINECALLPARAMS) As Integer
	Public Delegate Function TSPI_lineGenerateDigits_Delegate(hdCall As UInteger, dwEndToEndID As Integer, dwDigitMode As Integer,
									<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> lpszDestAddress As String, dwDuration As Integer) As Integer
	Public Delegate Function TSPI_lineGetAddressStatus_Delegate(hdLine As Integer, dwAddressID As Integer, ByRef lpAddressStatus As TapiCommon.LINEADDRESSSTATUS) As Integer
	Public Delegate Function TSPI_lineGetCallInfo_Delegate(hdCall As UInteger, ByRef lpCallInfo As TapiCommon.LINECALLINFO) As Integer
	Public Delegate Function TSPI_lineGetCallStatus_Delegate(hdCall As UInteger, ByRef lpCallStatus As TapiCommon.LINECALLSTATUS) As Integer
	Public Delegate Function TSPI_lineHold_Delegate(dwRequestID As Integer, hdCall As UInteger) As Integer
	Public Delegate Function TSPI_lineMakeCall_Delegate(dwRequestID As Integer, hdLine As Integer, htCall As Integer, ByRef lphdCall As UInteger,
					<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> lpszDestAddress As String, dwCountryCode As Integer, lpCallParams As Integer) As Integer
	Public Delegate Function TSPI_lineNegotiateTSPIVersion_Delegate(dwDeviceID As Integer, dwLowVersion As Integer, dwHighVersion As Integer, ByRef lpdwTSPIVersion As Integer) As Integer
	Public Delegate Function TSPI_lineOpen_Delegate(dwDeviceID As Integer, htLine As Integer, ByRef lphdLine As Integer, dwTSPIVersion As Integer, lpfnEventProc As LineEvent_Delegate) As Integer
	Public Delegate Function TSPI_linePark_Delegate(dwRequestID As Integer, hdCall As UInteger, dwParkMode As Integer,
					<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> lpszDirAddress As String,
					<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> lpNonDirAddress As String) As Integer
	Public Delegate Function TSPI_lineRedirect_Delegate(dwRequestID As Integer, hdCall As UInteger, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> ByVal lpszDestAddress As String, dwCountryCode As Integer) As Integer
	Public Delegate Function TSPI_lineSetupConference_Delegate(dwRequestID As Integer, hdCall As UInteger, hdLine As Integer, htConfCall As Integer, ByRef lphdConfCall As Integer, htConsultCall As Integer, ByRef lphdConsultCall As Integer, dwNumParties As Integer, ByRef lpCallParams As TapiCommon.LINECALLPARAMS) As Integer
	Public Delegate Function TSPI_lineSetupTransfer_Delegate(dwRequestID As Integer, hdCall As UInteger, htConsultCall As Integer, ByRef lphdConsultCall As Integer, ByRef lpCallParams As TapiCommon.LINECALLPARAMS) As Integer
	Public Delegate Function TSPI_lineUnhold_Delegate(dwRequestID As Integer, hdCall As UInteger) As Integer
	Public Delegate Function TSPI_lineUnpark_Delegate(dwRequestID As Integer, hdLine As Integer, dwAddressID As Integer, htCall As Integer, ByRef lphdCall As UInteger, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> ByVal lpszDestAddress As String) As Integer
	Public Delegate Function TSPI_providerInit_Delegate(dwTSPIVersion As Integer, dwPermanentProviderID As Integer, dwLineDeviceIDBase As Integer, dwPhoneDeviceIDBase As Integer, ByRef dwNumLines As Integer, ByRef dwNumPhones As Integer, lpfnCompletionProc As AsyncCompletion_Delegate, ByRef lpdwTSPIOptions As Integer) As Integer
	Public Delegate Function TSPI_providerShutdown_Delegate(dwTSPIVersion As Integer, dwPermanentProviderID As Integer) As Integer

	''' <summary>
	''' LoadLibrary and GetProcAddress let the provider be loaded from the temp path chosen at run
	''' time rather than through fixed DllImport declarations.
	''' </summary>
	<Runtime.InteropServices.DllImport("kernel32.dll")> Friend Shared Function LoadLibrary(dllname As String) As IntPtr
	End Function
	<Runtime.InteropServices.DllImport("kernel32.dll")> Friend Shared Function GetProcAddress(hModule As IntPtr, procname As String) As IntPtr
	End Function

	Public Function Open() As dbResult
		' Errors are logged through DealError and Resume Next continues with the following
		' statement, so a failing step does not end the function; the other methods use the same
		' pattern.
		On Error GoTo L0
		GoTo L1
L0:		DealError(Err.Description & " @ CiscoDevice.Open")
		Resume Next
L1:
		Dim lResult As Integer
		Dim lConnectionCount As Integer
		Dim dwReserved2 As Integer

		' A line already open counts as success, so repeated Open calls are harmless.
		If m_Line > 0 Then Return New dbResult("SUCCESS")

		If gEquipment Is Nothing Then
			Return New dbResult("FAILURE", "NOSESSION")
		End If

		If Not Init() Then
			Return New dbResult("FAILURE", "NOPERMISSION", "Could not create temporary files")
		End If

		If Not m_Started Then
			' Both this call and TSPI_lineOpen request TSPI version &H20002; the line and phone
			' counts it returns are not used afterwards.
			lResult = TSPI_providerInit(&H20002, 0, 0, 0, lConnectionCount, dwReserved2, m_AsyncCompletion, Nothing)
			If lResult <> 0 Then
				Return New dbResult("FAILURE", "UNDERLYING", "Error: " & Hex(lResult))
			End If
		End If
		' m_Line is the ByRef output of TSPI_lineOpen, so it is zeroed first; m_Started is set
		' only after provider initialisation got past its error check.
		m_Line = 0
		m_Started = True

		' Val turns the extension into the line's identifier, e.g. Address "201" gives 201, and
		' events arrive through m_LineEvent.
		lResult = TSPI_lineOpen(0, Val(Address), m_Line, &H20002, m_LineEvent)

		If lResult <> 0 Then
			' Resetting the handle on failure lets the next Open try again instead of returning
			' early.
			m_Line = 0
			Return New dbResult("FAILURE", "UNDERLYING", "Error: " & Hex(lResult))
		End If

		Return New dbResult("SUCCESS")

	End Function

	''' <summary>
	''' Returns False only when the provider library cannot be loaded, which Open reports as
	''' NOPERMISSION.
	''' </summary>
	Public Function Init() As Boolean
		On Error GoTo L0
		GoTo L1
L0:		DealError(Err.Description & " @ CiscoDevice.Init")
		Resume Next
L1:
		Dim Pkt As dbPacket
		Dim sTapi As String

		FileUpdate(Environment.GetFolderPath(Environment.SpecialFolder.System) & "\ccSkinny.dll", My.Resources.CcSkinny)

		' The provider is written to a per-extension temp file, e.g. Address "201" gives
		' "<temp>\e201.tmp".
		sTapi = Path.GetTempPath & "e" & Address & ".tmp"
		FileUpdate(sTapi, My.Resources.ccCmeTsp)

		' Every instance writes the same Line1 key, so the registry holds the settings of
		' whichever device ran Init last. The user and password come from the "Ext<Address>"
		' subpacket, and the TAPI port defaults to 2000.
		With gEquipment
			Pkt = .m_Exts.SubPacket("Ext" & Address, False)
			My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Cisco Systems\ccCMETSP\SetupInfo\Line1", "CMEIPAddress", .m_Ip)
			My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Cisco Systems\ccCMETSP\SetupInfo\Line1", "CMETAPIPort", .m_Config.Value("TapiPort", 2000))
			My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Cisco Systems\ccCMETSP\SetupInfo\Line1", "LineUserName", Pkt.Value("User"))
			My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Cisco Systems\ccCMETSP\SetupInfo\Line1", "LinePassword", Pkt.Value("Password"))
			My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Cisco Systems\ccCMETSP\SetupInfo\Line1\Configuration", "Number1", Address)
			My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Cisco Systems\ccCMETSP\SetupInfo\Line1\Configuration", "ChannelType1", 2)
			My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Cisco Systems\ccCMETSP\SetupInfo\Line1\Configuration", "ChannelTypeInfo", "SCA=1,DCA=2,MCA=3,PCA=4,FB=5,SD=6")
		End With

		' The library is loaded once; later Init calls reuse the handle even though the temp file
		' is rewritten above.
		If TSPI_Module = 0 Then TSPI_Module = LoadLibrary(sTapi)
		If TSPI_Module = 0 Then Return False

		' Each export is looked up by name; a name that is not found gives a zero pointer,
		' GetDelegateForFunctionPointer raises on that, and the error handler logs it and leaves
		' that delegate as it was.
		TSPI_lineAnswer = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineAnswer"), GetType(TSPI_lineAnswer_Delegate))
		TSPI_lineBlindTransfer = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineBlindTransfer"), GetType(TSPI_lineBlindTransfer_Delegate))
		TSPI_lineClose = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineClose"), GetType(TSPI_lineClose_Delegate))
		TSPI_lineCloseCall = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineCloseCall"), GetType(TSPI_lineCloseCall_Delegate))
		TSPI_lineCompleteCall = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineCompleteCall"), GetType(TSPI_lineCompleteCall_Delegate))
		TSPI_lineCompleteTransfer = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineCompleteTransfer"), GetType(TSPI_lineCompleteTransfer_Delegate))
		TSPI_lineDial = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineDial"), GetType(TSPI_lineDial_Delegate))
		TSPI_lineDrop = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineDrop"), GetType(TSPI_lineDrop_Delegate))
		TSPI_lineForward = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineForward"), GetType(TSPI_lineForward_Delegate))
		TSPI_lineGenerateDigits = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGenerateDigits"), GetType(TSPI_lineGenerateDigits_Delegate))
		TSPI_lineGetAddressStatus = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGetAddressStatus"), GetType(TSPI_lineGetAddressStatus_Delegate))
		TSPI_lineGetCallInfo = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGetCallInfo"), GetType(TSPI_lineGetCallInfo_Delegate))
		TSPI_lineGetCallStatus = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGetCallStatus"), GetType(TSPI_lineGetCallStatus_Delegate))
		TSPI_lineHold = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineHold"), GetType(TSPI_lineHold_Delegate))
		TSPI_lineMakeCall = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineMakeCall"), GetType(TSPI_lineMakeCall_Delegate))
		TSPI_lineNegotiateTSPIVersion = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineNegotiateTSPIVersion"), GetType(TSPI_lineNegotiateTSPIVersion_Delegate))
		TSPI_lineOpen = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineOpen"), GetType(TSPI_lineOpen_Delegate))
		TSPI_linePark = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_linePark"), GetType(TSPI_linePark_Delegate))
		TSPI_lineRedirect = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineRedirect"), GetType(TSPI_lineRedirect_Delegate))
		TSPI_lineSetupConference = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineSetupConference"), GetType(TSPI_lineSetupConference_Delegate))
		TSPI_lineSetupTransfer = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineSetupTransfer"), GetType(TSPI_lineSetupTransfer_Delegate))
		TSPI_lineUnhold = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineUnhold"), GetType(TSPI_lineUnhold_Delegate))
		TSPI_lineUnpark = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineUnpark"), GetType(TSPI_lineUnpark_Delegate))
		TSPI_providerInit = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_providerInit"), GetType(TSPI_providerInit_Delegate))
		TSPI_providerShutdown = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_providerShutdown"), GetType(TSPI_providerShutdown_Delegate))

		Return True

	End Function


	''' <summary>
	''' Closes only the line; the provider stays initialised and loaded, so a later Open skips
	''' TSPI_providerInit. The close result is ignored and SUCCESS is always returned.
	''' </summary>
	Public Function Close() As dbResult
		On Error GoTo L0
		GoTo L1
L0:		DealError(Err.Description & " @ CiscoDevice.Close")
		Resume Next
L1:
		Dim lResult As Integer

		If m_Line > 0 Then
			lResult = TSPI_lineClose(m_Line)
			m_Line = 0
		End If

		Return New dbResult("SUCCESS")

	End Function

	''' <summary>
	''' Returns a Snapshot packet whose State is "ONHOOK" only when the address has no active, held
	''' or pending-held calls; otherwise the packet has no State.
	''' </summary>
	Public Function Snapshot() As dbResult
		On Error GoTo L0
		GoTo L1
L0:		DealError(Err.Description & " @ CiscoDevice.Snapshot")
		Resume Next
L1:
		Dim lResult As Integer
		Dim las As New TapiCommon.LINEADDRESSSTATUS
		Dim Snap As New dbPacket("Snapshot")

		' Nothing here means Init never bound the exports, so there is no provider session.
		If TSPI_lineGetAddressStatus Is Nothing Then
			Return New dbResult("FAILURE", "NOSESSION")
		End If

		' dwTotalSize tells the provider how large a structure it may fill.
		las.dwTotalSize = 1064
		lResult = TSPI_lineGetAddressStatus(m_Line, 0, las)
		If lResult = 0 Then
			' Example: active 0, held 1, pending 0 gives a total held count of 1, so State is left
			' unset; all three at 0 gives ONHOOK.
			If las.dwNumOnHoldCalls + las.dwNumOnHoldPendCalls <= 0 AndAlso las.dwNumActiveCalls <= 0 Then
				Snap.Value("State") = "ONHOOK"
			End If

			DiagnosticsOutput("Snapshot: " & Address, las.dwNumActiveCalls, las.dwNumOnHoldCalls, las.dwNumOnHoldPendCalls)

			Return New dbResult("SUCCESS", Snap)
		End If

		Return New dbResult("FAILURE")

	End Function

	''' <summary>
	''' Releases the provider's handle for a call; the Integer id is passed where the delegate
	''' expects a UInteger handle.
	''' </summary>
	Public Sub CloseCall(iCall As Integer)
		On Error GoTo L0
		GoTo L1
L0:		DealError(Err.Description & " @ CiscoDevice.CloseCall")
		Resume Next
L1:
		Call TSPI_lineCloseCall(iCall)

	End Sub

	''' <summary>
	''' Thread-pool callback used to run a command later; state must be a dbPacket whose Delay is in
	''' milliseconds. A missing or 0 delay does nothing, and the command's result is discarded.
	''' </summary>
	Public Sub ConnectionCommandDelay(state As Object)
		On Error GoTo L0
		GoTo L1
L0:		DealError(Err.Description & " @ CiscoDevice.ConnectionCommandDelay")
		Resume Next
L1:
		Dim PktIn As dbPacket = state
		Dim Delay As Integer = PktIn.Value("Delay", 0)

		If Delay = 0 Then Exit Sub

		Threading.Thread.Sleep(Delay)
		ConnectionCommand(PktIn)

	End Sub


	Public Function ConnectionCommand(Packet As dbPacket) As dbResult
		On Error GoTo L0
		GoTo L1
' Unlike the other methods, an error here ends the command and returns FAILURE with the error text
' instead of resuming.
L0:		DealError(Err.Description & " @ CiscoDevice.ConnectionCommand")
		Return New dbResult("FAILURE", "UNDERLYING", Err.Description)
L1:
		Dim lResult As Integer
		Dim iConsult As Integer
		Dim dest As String = DigitsOnly(Packet.Value("Destination"))
		Dim iCid As Integer
		Dim params As New TapiCommon.LINECALLPARAMS
		Dim sConnection As String
		Dim Conn As Connection
		Dim js As Integer

		sConnection = Packet.Value("Connection", "")
		' The call id is the text after the first "-", e.g. "201-12345" gives 12345; with no dash
		' InStr returns 0, so the whole string is parsed, and an empty value gives 0.
		iCid = Val(Mid(sConnection, InStr(sConnection, "-") + 1))
		sConnection = Packet.Value("Consultation", "")
		iConsult = Val(Mid(sConnection, InStr(sConnection, "-") + 1))

		' Commands are matched case-insensitively; a command with no case leaves lResult at 0 and
		' so reports SUCCESS.
		Select Case UCase(Packet.Value("Command"))

			Case "ANSWER"
				lResult = TSPI_lineAnswer(RequestId, iCid, "", 0)

			Case "CONFERENCECOMPLETE"
				' CONFERENCECOMPLETE and TRANSFERCOMPLETE make the same call: mode 1, with the
				' original and consultation calls and js receiving the conference handle.
				lResult = TSPI_lineCompleteTransfer(RequestId, iCid, iConsult, 0, js, 1)

			Case "DEFLECT"
				lResult = TSPI_lineRedirect(RequestId, iCid, dest, 0)

			Case "DIAL"
				' Both branches dial the same way; when the raw Destination ends in "X", a
				' TransferComplete is also queued 500 ms later with Connection and Consultation
				' swapped, e.g. Connection "201-5" and Consultation "201-7" give
				' Connection=201-7,Consultation=201-5.
				If Right(Packet.Value("Destination"), 1) = "X" Then
					lResult = TSPI_lineDial(RequestId, iCid, dest, 0)
					Threading.ThreadPool.QueueUserWorkItem(AddressOf ConnectionCommandDelay, New dbPacket("Packet", "Command=TransferComplete,Delay=500,Connection=" & Packet.Value("Consultation", "") & ",Consultation=" & Packet.Value("Connection", "")))
				Else
					lResult = TSPI_lineDial(RequestId, iCid, dest, 0)

				End If

			Case "HANGUP"
				' Hanging up is refused with WRONGSTATE while the connection is held or held for
				' transfer; an unknown connection proceeds to the drop.
				Conn = gEquipment.GetConnection(Packet.Value("Device"), Packet.Value("Device") & "-" & iCid)
				If Not Conn Is Nothing AndAlso (Conn.Value("State") = "HELD" Or Conn.Value("State") = "HELDXFER") Then
					Return New dbResult("FAILURE", "WRONGSTATE")
				End If
				lResult = TSPI_lineDrop(RequestId, iCid, "", 0)

			Case "HOLD"
				lResult = TSPI_lineHold(RequestId, iCid)

			Case "MAKECALL", "FEATURE"

				' A new application call id replaces any parsed Connection; it must be at least
				' 10000 because it indexes iCallIds from 10000, e.g. 10003 uses slot 3.
				iCid = GetNewCallId()
				If gEquipment.m_Debug > 0 Then DiagnosticsOutput("#MakeCall", "Id: " & iCid)

				If iCid < 10000 Then
					If gEquipment.m_Debug > 0 Then DiagnosticsOutput("#MakeCall", "Wrong state")
					Return New dbResult("FAILURE", "WRONGSTATE")
				End If

				' The lock covers both the provider call and the table write, so the shared
				' m_MakeCall output and the id-to-handle slot are updated together; the new id is
				' passed as htCall.
				SyncLock (iCallIds_Sync)
					If gEquipment.m_Debug > 0 Then DiagnosticsOutput("#MakeCall", "SyncIn")
					lResult = TSPI_lineMakeCall(RequestId, m_Line, iCid, m_MakeCall, dest, 0, 0)

					iCallIds(iCid - 10000) = m_MakeCall

					If gEquipment.m_Debug > 0 Then DiagnosticsOutput("#MakeCall", "Cid: " & iCid, "New: " & m_MakeCall, "Ires: " & lResult)
					If gEquipment.m_Debug > 0 Then DiagnosticsOutput("#MakeCall", "SyncOut")
				End SyncLock

			Case "PICKUP"
				Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

			' Drops the consultation call, then unholds the original connection 500 ms later
			' through ConnectionCommandDelay.
			Case "TRANSFERCANCEL"
				lResult = TSPI_lineDrop(RequestId, iConsult, "", 0)
				Threading.ThreadPool.QueueUserWorkItem(AddressOf ConnectionCommandDelay, New dbPacket("Packet", "Command=Unhold,Delay=500,Connection=" & Packet.Value("Connection", "")))

			Case "SETUPTRANSFER", "TRANSFERBLIND"

				' The consultation call gets its own application id with the same 10000 floor and
				' iCallIds slot rule as MAKECALL.
				iConsult = GetNewCallId()
				If gEquipment.m_Debug > 0 Then DiagnosticsOutput("#SetupTransfer", "Id: " & iConsult)

				If iConsult < 10000 Then
					If gEquipment.m_Debug > 0 Then DiagnosticsOutput("#SetupTransfer", "Wrong state")
					Return New dbResult("FAILURE", "WRONGSTATE")
				End If

				m_XferDest = ""
				SyncLock (iCallIds_Sync)
					If gEquipment.m_Debug > 0 Then DiagnosticsOutput("#SetupTransfer", "SyncIn")

					' Sets up the transfer on the original call; the provider writes the
					' consultation handle to m_ConsultCall, which goes into the consultation's
					' slot.
					lResult = TSPI_lineSetupTransfer(RequestId, iCid, iConsult, m_ConsultCall, params)
					iCallIds(iConsult - 10000) = m_ConsultCall

					m_MakeCall = iCid
					' Asynchronous TSPI functions return a positive request id when accepted, so
					' only then is the destination kept, e.g. "2005" for TRANSFERBLIND becomes
					' "2005X".
					If lResult > 0 Then
						m_XferDest = dest & IIf(UCase(Packet.Value("Command")) = "TRANSFERBLIND", "X", "")
					End If
					If gEquipment.m_Debug > 0 Then DiagnosticsOutput("#MakeCall", "Cid: " & iCid, "New: " & m_MakeCall, "Ires: " & lResult)

					If gEquipment.m_Debug > 0 Then DiagnosticsOutput("#SetupTransfer", "SyncIn")
				End SyncLock

			Case "UNHOLD"
				lResult = TSPI_lineUnhold(RequestId, iCid)

			' SENDMESSAGE has no action, so it reports SUCCESS with lResult at 0.
			Case "SENDMESSAGE"
			Case "SENDDTMF"
				' DTMF digits are sent as given, without the DigitsOnly filtering applied to
				' Destination.
				lResult = TSPI_lineDial(RequestId, iCid, Packet.Value("DTMF"), 0)

			Case "TRANSFERCOMPLETE"
				lResult = TSPI_lineCompleteTransfer(RequestId, iCid, iConsult, 0, js, 1)

		End Select

		' Zero and positive values, including asynchronous request ids, count as success; an
		' invalid call handle maps to NOTAVAILABLE, and other errors are returned in hex, e.g. -1
		' gives "Error: FFFFFFFF".
		If lResult >= 0 Then
			Return New dbResult("SUCCESS")
		ElseIf lResult = TapiDef.LINEERR_INVALCALLHANDLE Then
			Return New dbResult("FAILURE", "NOTAVAILABLE")
		Else
			Return New dbResult("FAILURE", "UNDERLYING", "Error: " & Hex(lResult))
		End If

	End Function

	''' <summary>
	''' Issues request ids for asynchronous TSPI calls. The Static counter belongs to each instance
	''' and the lock makes its increment atomic; values run 1 to 999, and after 999 the counter
	''' returns 1.
	''' </summary>
	Public Function RequestId() As Integer
		Static lRequestId As Integer = 0
		Static lSync As New Object
		SyncLock lSync
			lRequestId = lRequestId + 1
			If lRequestId >= 1000 Then lRequestId = 1
			Return lRequestId
		End SyncLock
	End Function

	''' <summary>
	''' Builds a Call packet from the provider's call info and status, or returns Nothing for
	''' conference-origin calls, so callers must handle Nothing.
	''' </summary>
	Public Function GetCallInfo(hDevice As Long) As dbPacket
		On Error GoTo L0
		GoTo L1
L0:		DealError(Err.Description & " @ CiscoDevice.GetCallInfo")
		Resume Next
L1:
		Dim Res As Long
		Dim Info As New TapiCommon.LINECALLINFO
		Dim status As New TapiCommon.LINECALLSTATUS
		Dim lOffset As Integer
		Dim sCall As String
		Dim [Call] As New dbPacket("Call")

		' The total sizes tell the provider the capacity of each structure it fills.
		Info.dwTotalSize = &H51C

		Res = TSPI_lineGetCallInfo(hDevice, Info)

		status.dwTotalSize = &H218
		Res = TSPI_lineGetCallStatus(hDevice, status)

		' Each provider offset minus lOffset is used as the 1-based start position within
		' Info.Text, e.g. an offset of &H136 gives position 3.
		lOffset = &H133

		If Info.dwOrigin = TapiCommon.LineCallOrigin.LINECALLORIGIN_CONFERENCE Then
			Return Nothing
		End If

		' Only the listed reasons set Cause; direct calls and any other reason leave it unset.
		Select Case Info.dwReason
			Case TapiCommon.LineCallReason.LINECALLREASON_DIRECT
			Case TapiCommon.LineCallReason.LINECALLREASON_PICKUP : [Call].Value("Cause") = "PICKUP"
			Case TapiCommon.LineCallReason.LINECALLREASON_UNPARK : [Call].Value("Cause") = "UNPARK"
			Case TapiCommon.LineCallReason.LINECALLREASON_REDIRECT : [Call].Value("Cause") = "REDIRECT"
			Case TapiCommon.LineCallReason.LINECALLREASON_REMINDER : [Call].Value("Cause") = "RECALL"
			Case TapiCommon.LineCallReason.LINECALLREASON_TRANSFER : [Call].Value("Cause") = "TRANSFER"
		End Select

		' Only the outbound bit decides direction; every other origin is reported as IN.
		If (Info.dwOrigin And TapiCommon.LineCallOrigin.LINECALLORIGIN_OUTBOUND) > 0 Then
			[Call].Value("Direction") = "OUT"
		Else
			[Call].Value("Direction") = "IN"
		End If
		[Call].Value("RelatedCall") = Info.dwRelatedCallID

		' Only the low 12 bits are used, and no Trunk is written when they are all set (4095);
		' e.g. dwTrunk &H1005 gives "5".
		If (Info.dwTrunk And &HFFF) <> 4095 Then
			[Call].Value("Trunk") = CStr(Info.dwTrunk And &HFFF) & ""
		End If

		' Any state not listed, including idle or disconnected, is reported as CONNECTED.
		Select Case status.dwCallState
			Case TapiCommon.LineCallState.LINECALLSTATE_OFFERING : [Call].Value("QuickState") = "RINGING"
			Case TapiCommon.LineCallState.LINECALLSTATE_DIALTONE, TapiCommon.LineCallState.LINECALLSTATE_DIALING : [Call].Value("QuickState") = "DIALTONE"
			Case TapiCommon.LineCallState.LINECALLSTATE_ONHOLD : [Call].Value("QuickState") = "HELD"
			Case Else : [Call].Value("QuickState") = "CONNECTED"
		End Select

		If Info.dwCallerIDOffset > 0 Then
			sCall = getCallText(New String(Info.Text), Info.dwCallerIDOffset - lOffset, Info.dwCallerIDSize)

			' A caller number beginning with TapiCommon.m_Trunk loses that prefix, e.g. m_Trunk
			' "9" turns "9555123" into "555123"; an empty m_Trunk leaves the number unchanged.
			If Len(TapiCommon.m_Trunk) > 0 And Left(sCall, Len(TapiCommon.m_Trunk)) = TapiCommon.m_Trunk Then sCall = Mid(sCall, Len(TapiCommon.m_Trunk) + 1)
			[Call].Value("CallerTel") = sCall

			If Info.dwCallerIDNameOffset > 0 Then
				[Call].Value("CallerName") = Proper(getCallText(New String(Info.Text), Info.dwCallerIDNameOffset - lOffset, Info.dwCallerIDNameSize), False)
			End If
		End If

		If Info.dwCalledIDOffset > 0 Then
			[Call].Value("CalledTel") = getCallText(New String(Info.Text), Info.dwCalledIDOffset - lOffset, Info.dwCalledIDSize)
			If Info.dwCalledIDNameOffset > 0 Then
				[Call].Value("CalledName") = Proper(getCallText(New String(Info.Text), Info.dwCalledIDNameOffset - lOffset, Info.dwCalledIDNameSize), False)
			End If
		End If

		If Info.dwConnectedIDOffset > 0 Then
			[Call].Value("ConnectedTel") = getCallText(New String(Info.Text), Info.dwConnectedIDOffset - lOffset, Info.dwConnectedIDSize)
			If Info.dwConnectedIDNameOffset > 0 Then
				[Call].Value("ConnectedName") = Proper(getCallText(New String(Info.Text), Info.dwConnectedIDNameOffset - lOffset, Info.dwConnectedIDNameSize), False)
			End If
		End If

		If Info.dwRedirectingIDOffset > 0 Then
			[Call].Value("RedirectingTel") = getCallText(New String(Info.Text), Info.dwRedirectingIDOffset - lOffset, Info.dwRedirectingIDSize)
			If Info.dwRedirectingIDNameOffset > 0 Then
				[Call].Value("RedirectingName") = Proper(getCallText(New String(Info.Text), Info.dwRedirectingIDNameOffset - lOffset, Info.dwRedirectingIDNameSize), False)
			End If
		End If

		If Info.dwRedirectionIDOffset > 0 Then
			[Call].Value("RedirectionTel") = getCallText(New String(Info.Text), Info.dwRedirectionIDOffset - lOffset, Info.dwRedirectionIDSize)
			If Info.dwRedirectionIDNameOffset > 0 Then
				[Call].Value("RedirectionName") = Proper(getCallText(New String(Info.Text), Info.dwRedirectionIDNameOffset - lOffset, Info.dwRedirectionIDNameSize), False)
			End If
		End If

		' Call is "Address-handle", e.g. "201-12345", the form ConnectionCommand parses back by
		' taking the text after the dash.
		[Call].Value("Connection") = hDevice
		[Call].Value("Call") = Address & "-" & hDevice

		Return [Call]

	End Function

	''' <summary>
	''' Reads up to iLength characters, taking every second character from iStart and stopping at
	''' the first Chr(0); e.g. iStart 3 and iLength 3 read positions 3, 5 and 7. Positions past the
	''' end of sText give empty strings rather than Chr(0), so reading continues without adding
	''' text.
	''' </summary>
	Private Function getCallText(sText As String, iStart As Integer, iLength As Integer)
		Dim sRes As String = ""
		Dim sTemp As String

		For x As Integer = 1 To iLength
			sTemp = Mid(sText, iStart, 1)
			If sTemp = Chr(0) Then Exit For
			sRes = sRes & sTemp
			iStart = iStart + 2
		Next x

		Return sRes

	End Function

End Class
