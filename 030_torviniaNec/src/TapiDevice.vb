' Wraps one telephony line for a device address and turns command packets into line-level provider
' calls, reporting each outcome as a dbResult. Open obtains the line handle kept in m_Line and
' registers LineEvent as the callback. Close releases that handle, and Snapshot, ConnectionCommand
' and FeatureCommand all act on it, so Open has to succeed first. Calls are named by
' "Address-number" connection strings. A new call reserves an id from GetNewCallId, and its
' iCallIds slot is filled under iCallIds_Sync. Some commands schedule a follow-up command on the
' thread pool, which ConnectionCommandDelay runs after a pause.
Imports System.threading
Imports UCClient

Partial Public Class TapiDevice
	''' <summary>
	''' Open trims this to its last four characters when it is longer than eight, e.g. "0123456789"
	''' becomes "6789". It is the device key for connection lookups and posted events.
	''' </summary>
	Public Address As String = ""
	Public Name As String = ""
	Public ClassType As String
	Friend m_Index As Integer = 0

	''' <summary>
	''' Receives the call handle from TSPI_lineMakeCall and is zeroed when that request fails.
	''' SETUPTRANSFER overwrites it with the held call.
	''' </summary>
	Friend m_MakeCall As Integer
	''' <summary>
	''' Last dialed destination, with the trunk prefix removed.
	''' </summary>
	Friend m_LastDest As String = ""
	''' <summary>
	''' Line handle; zero means the line is not open.
	''' </summary>
	Friend m_Line As Integer
	''' <summary>
	''' Kept in a field so the callback delegate given to TSPI_lineOpen stays referenced for the
	''' object's lifetime.
	''' </summary>
	Friend m_LineEvent As Interfaces.LineEvent_Delegate = AddressOf LineEvent

	''' <summary>
	''' A line that is already open is kept as is and reported as SUCCESS. Without gEquipment it
	''' fails with NOSESSION, and with a negative index it fails with NOENTITY.
	''' </summary>
	Public Function Open(ByVal iIndex As Integer) As dbResult
		On Error GoTo PROC_ERR

		If m_Line > 0 Then Return New dbResult("SUCCESS")
		If gEquipment Is Nothing Then Return New dbResult("FAILURE", "NOSESSION")

		If iIndex < 0 Then Return New dbResult("FAILURE", "NOENTITY")
		m_Index = iIndex
		m_Line = 0

		Dim lOpenResult As Integer = -1
		If Len(Address) > 8 Then Address = Right(Address, 4)

		' The index is passed as both device arguments. On a nonzero result the handle is cleared
		' and the code is returned in hex.
		lOpenResult = TSPI_lineOpen(iIndex, iIndex, m_Line, gEquipment.m_Version, m_LineEvent)
		If lOpenResult <> 0 Then
			m_Line = 0
			Return New dbResult("FAILURE", "UNDERLYING", "Error: " & Hex(lOpenResult))
		End If

		' Requests status notifications for the new line; the result of this call is not checked.
		lOpenResult = TSPI_lineSetStatusMessages(m_Line, &H1FFFFFF, &H1FF)

		GoTo SKIP_CTI_CHECK

		Dim cmd As String = "STA_INFO/" & CStr(m_Index + 1)
		lOpenResult = TSPI_lineDevSpecific(Address, m_Line, 0, 0, System.Text.Encoding.ASCII.GetBytes(cmd), Len(cmd))
SKIP_CTI_CHECK:



		Return New dbResult("SUCCESS")

		Dim aCallList As New LINECALLLIST
		Dim nRes As Integer = TSPI_lineGetNewCalls(m_Line, 0, 1, aCallList)
		Dim lPtr As Integer
		For lPtr = 1 To aCallList.dwCallsNumEntries

		Next lPtr

		Return New dbResult("SUCCESS")

		Exit Function
' On a runtime error DealError logs it with the method tag, and Resume Next carries on at the
' statement after the one that failed instead of leaving the function.
PROC_ERR:
		DealError(Err.Description & " @ TapiDevice.Open")
		Resume Next
	End Function
	''' <summary>
	''' Clears the handle whatever TSPI_lineClose returns and always reports SUCCESS, also when the
	''' line was never open.
	''' </summary>
	Public Function Close() As dbResult
		On Error GoTo PROC_ERR

		If m_Line > 0 Then
			Dim lCloseResult As Integer = TSPI_lineClose(m_Line)
			m_Line = 0
		End If


		Return New dbResult("SUCCESS")

		Exit Function
PROC_ERR:
		DealError(Err.Description & " @ TapiDevice.Close")
		Resume Next
	End Function
	Public Function Snapshot() As dbResult
		On Error GoTo PROC_ERR

		Dim nRes As Integer
		Dim lAddressStatus As New LINEADDRESSSTATUS
		Dim aRes As dbResult
		Dim pReply As New dbPacket("Snapshot")
		Dim sState As String = ""

		If TSPI_lineGetAddressStatus Is Nothing Then Return New dbResult("FAILURE", "NOSESSION")
		If m_Line = 0 Then Return New dbResult("FAILURE", "NOTHOSTED")

		' The size field is set before the query so the provider knows how much of the buffer it
		' may fill.
		lAddressStatus.dwTotalSize = 1064

		' Holding gEquipment.EventSynch keeps this query from interleaving with other code that
		' takes the same lock.
		SyncLock (gEquipment.EventSynch)
			nRes = TSPI_lineGetAddressStatus(m_Line, 0, lAddressStatus)
			If nRes = 0 Then
				' No forward entries gives OFF/OFF, and mode &H10000 gives DND ON. Modes 1, 2 and
				' 4 give a forward to the destination text, or DND ON when that text is empty. Any
				' other mode gives OFF/OFF.
				If lAddressStatus.dwForwardNumEntries = 0 Then
					pReply.Value("DndState") = "OFF"
					pReply.Value("ForwardState") = "OFF"
				ElseIf lAddressStatus.dwForwardMode = &H10000 Then
					pReply.Value("DndState") = "ON"
					pReply.Value("ForwardState") = "OFF"
				ElseIf lAddressStatus.dwForwardMode = 1 Or lAddressStatus.dwForwardMode = 2 Or lAddressStatus.dwForwardMode = 4 Then
					' The destination offset is shifted by 88 and made 1-based before indexing
					' mem; e.g. an offset of 100 reads from position 13.
					If lAddressStatus.dwDestAddressSize > 0 Then sState = getCallText(lAddressStatus.mem, lAddressStatus.dwDestAddressOffset - 88 + 1, lAddressStatus.dwDestAddressSize)
					If Len(sState) = 0 Then
						pReply.Value("DndState") = "ON"
						pReply.Value("ForwardState") = "OFF"
					Else
						pReply.Value("DndState") = "OFF"
						pReply.Value("ForwardState") = sState
					End If
				Else
					pReply.Value("DndState") = "OFF"
					pReply.Value("ForwardState") = "OFF"
				End If

				aRes = New dbResult("SUCCESS", pReply)
				Return aRes
			End If
			aRes = New dbResult("FAILURE")
		End SyncLock
		Return aRes

		Exit Function

PROC_ERR:
		DealError(Err.Description & " @ TapiDevice.Snapshot")
		Resume Next
	End Function
	''' <summary>
	''' Thread-pool callback: it waits Delay milliseconds, clears Delay and runs the packet through
	''' ConnectionCommand, whose result is discarded. A packet with no delay or a zero delay does
	''' nothing.
	''' </summary>
	Friend Sub ConnectionCommandDelay(ByVal state As Object)
		On Error GoTo PROC_ERR

		Dim pCall As dbPacket = state
		Dim nDelay As Integer = pCall.Value("Delay", 0)
		If nDelay = 0 Then Exit Sub
		System.Threading.Thread.Sleep(nDelay)
		pCall.Value("Delay") = ""
		ConnectionCommand(pCall)

		Exit Sub
PROC_ERR:
		DealError(Err.Description & " @ TapiDevice.ConnectionCommandDelay")
		Resume Next
	End Sub
	Public Function ConnectionCommand(ByVal Packet As dbPacket) As dbResult
		On Error GoTo PROC_ERR

		Dim nRes As Integer
		Dim nDummy As Integer
		Dim nConfCall As Integer
		Dim aRes As dbResult
		Dim sDest As String = DigitsOnly(Packet.Value("Destination"), False)

		If gEquipment.m_Debug >= 5 Then DiagnosticsOutput("ConnCmd", Packet.DebugOutput(""), "", "")

		Dim pCall As dbPacket = Nothing
		Dim sCall As String = Packet.Value("Connection", "")
		' The text after the first hyphen is parsed, so "201-10045" gives 10045. Without a hyphen
		' InStr returns 0 and the whole string is parsed, and an empty value gives 0.
		Dim nCall As Integer = Val(Mid(sCall, InStr(sCall, "-") + 1))
		sCall = Packet.Value("Consultation", "")
		Dim nConsult As Integer = Val(Mid(sCall, InStr(sCall, "-") + 1))

		' With no connection given, these commands act on the device's connected call. HANGUPDIAL
		' instead takes the call at dial tone and becomes HANGUP, so the Select below drops it.
		If nCall = 0 Then
			Select Case UCase(Packet.Value("Command"))
				Case "TRANSFERBLIND", "HANGUP", "HOLD", "SETUPTRANSFER"
					pCall = gEquipment.GetConnection(Address, "#CONNECTED")
					If pCall IsNot Nothing Then nCall = pCall.Value("Connection")
				Case "HANGUPDIAL"
					pCall = gEquipment.GetConnection(Address, "#DIALTONE")
					If pCall Is Nothing Then Return New dbResult("FAILURE")
					nCall = pCall.Value("Connection")
					Packet.Value("Command") = "HANGUP"
			End Select
		End If
		Select Case UCase(Packet.Value("Command"))
			Case "ANSWER"
				nRes = TSPI_lineAnswer(RequestId, nCall, "", 0)
				' On result LINEERR_INVALCALLHANDLE a CLEARED event is posted for the call, and the reply
				' becomes NOTAVAILABLE.
				If nRes = LINEERR_INVALCALLHANDLE Then gEquipment.PostConnectionEvent(Address, Address & "-" & nCall, "CLEARED", Nothing)
			Case "CONFERENCECOMPLETE"
				nRes = TSPI_lineCompleteTransfer(RequestId, nCall, nConsult, 0, nConfCall, 2)
			Case "DEFLECT"
				' On result &H8000001C this jumps straight to ALL_DONE, which reports that code as
				' an UNDERLYING failure.
				nRes = TSPI_lineRedirect(RequestId, nCall, sDest, 0)
				If nRes = &H8000001C Then
					GoTo ALL_DONE
					nRes = TSPI_lineBlindTransfer(RequestId, nCall, sDest, 0)
				ElseIf nRes = LINEERR_INVALCALLHANDLE Then
					gEquipment.PostConnectionEvent(Address, Address & "-" & nCall, "CLEARED", Nothing)
				End If
			Case "DIAL"
DO_DIAL:
				If 1 = 1 Then GoTo TRUNKED_DIAL
				sDest = "$000" & Mid(sDest, 2)
TRUNKED_DIAL:
				' A destination ending in "X" is dialed, and then a TransferComplete joining the
				' held connection with this one is queued to run 500 ms later.
				If Right(Packet.Value("Destination"), 1) = "X" Then
					nRes = TSPI_lineDial(RequestId, nCall, sDest, 0)
					Threading.ThreadPool.QueueUserWorkItem(AddressOf ConnectionCommandDelay, New dbPacket("Packet", "Command=TransferComplete,Delay=500,Connection=" & Packet.Value("HeldConnection", "") & ",Consultation=" & Packet.Value("Connection", "")))
					GoTo ALL_DONE
				End If
				nRes = TSPI_lineDial(RequestId, nCall, sDest, 0)
			Case "HANGUP"
				' An invalid handle posts CLEARED so the stale call is removed, and ALL_DONE
				' reports NOTAVAILABLE.
				nRes = TSPI_lineDrop(RequestId, nCall, "", 0)
				If nRes = LINEERR_INVALCALLHANDLE Then gEquipment.PostConnectionEvent(Address, Address & "-" & nCall, "CLEARED", Nothing)
			Case "HOLD"
				' Without TSPI_lineHold, nRes stays 0 and HOLD reports SUCCESS.
				If TSPI_lineHold Is Nothing Then GoTo SKIP_HOLD
				GoTo DO_HOLD
				nRes = TSPI_linePark(RequestId, nCall, 2, "", "")
				GoTo SKIP_HOLD
DO_HOLD:
				nRes = TSPI_lineHold(RequestId, nCall)
				If (0 And nRes >= 0) Then Threading.ThreadPool.QueueUserWorkItem(AddressOf ConnectionCommandDelay, New dbPacket("Packet", "Command=HangupDial,Delay=500,Connection=0"))
SKIP_HOLD:
			Case "BARGE"
				' The result of CustomCommand is returned directly, bypassing ALL_DONE.
				Return gEquipment.CustomCommand(Me, Packet)

			Case "MAKECALL", "FEATURE"
				' An empty digit string ends in NODESTINATION, also for the value "VM".
				If Len(sDest) = 0 Then
					sDest = Packet.Value("Destination")
					If sDest = "VM" Then
						GoTo NODEST
						Dim sVmCommand As String = "DCSU"
						nRes = -1
						nRes = TSPI_lineDevSpecific(0, m_Line, 0, 0, System.Text.Encoding.ASCII.GetBytes(sVmCommand), Len(sVmCommand))
						Return New dbResult("SUCCESS")
						GoTo DO_MAKECALL
					End If

NODEST:
					Return New dbResult("FAILURE", "NODESTINATION")
				End If
DO_MAKECALL:
				' Ids below 10000 are refused with DATAERROR. An accepted id indexes iCallIds at
				' id-10000, so 10003 uses slot 3.
				nCall = GetNewCallId()
				If nCall < 10000 Then Return New dbResult("FAILURE", "DATAERROR")
				GoTo DO_MAKECALL_LOCAL
DO_MAKECALL_TRUNK:
				If Left(sDest, 1) = m_Trunk Then
					sDest = "$000" & Mid(sDest, 2)
				End If
				GoTo SKIP_MAKECALL
DO_MAKECALL_LOCAL:
				GoTo SKIP_MAKECALL
				If (Len(m_Trunk) = 0 And Len(sDest) <= 4) Then sDest = "**" & sDest
SKIP_MAKECALL:
				SyncLock (iCallIds_Sync)
					nRes = TSPI_lineMakeCall(RequestId, m_Line, nCall, m_MakeCall, sDest, 0, 0)
					If nRes < 0 Then m_MakeCall = 0
					iCallIds(nCall - 10000) = m_MakeCall
					' With m_Trunk "0" and sDest "0123" this stores "123". An empty m_Trunk
					' matches every destination and keeps sDest unchanged.
					m_LastDest = IIf(Left(sDest, Len(m_Trunk)) = m_Trunk, Mid(sDest, Len(m_Trunk) + 1), sDest)
					' DIALING is posted only when a call handle came back.
					If m_MakeCall <> 0 Then gEquipment.PostConnectionEvent(Address, Address & "-" & m_MakeCall, "DIALING", Nothing)
				End SyncLock
				If (nRes = &H80000049 And 0) Then Return New dbResult("FAILURE", "NOPERMISSION", "No PBX licensed")
				' On &H8000004B, if a call is already at dial tone, control jumps into DIAL and
				' dials on that call's handle.
				If nRes = &H8000004B Then
					Dim cCall As dbPacket = gEquipment.GetConnection(Address, "#DIALTONE")
					If Not cCall Is Nothing Then
						nCall = cCall.Value("Connection")
						If nCall Then GoTo DO_DIAL
					End If
				End If

			Case "FASTCALL"
				GoTo SKIP_FASTCALL
				Dim p As New dbPacket
				p.Value("_AnalogDial") = sDest
				Return New dbResult("SUCCESS", p)
SKIP_FASTCALL:
				Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

			Case "PICKUP"
				Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

			Case "TRANSFERCANCEL"
				' When both handles are the same the call is only unheld. Otherwise the
				' consultation is dropped and an Unhold of the original connection is queued for
				' 500 ms later.
				If nCall = nConsult Then
					nRes = TSPI_lineUnhold(RequestId, nCall)
				Else
					If nConsult Then
						nRes = TSPI_lineDrop(RequestId, nConsult, "", 0)
						DiagnosticsOutput("ccId: " & nConsult & "=" & nRes, "", "", "")
					End If
					Threading.ThreadPool.QueueUserWorkItem(AddressOf ConnectionCommandDelay, New dbPacket("Packet", "Command=Unhold,Delay=500,Connection=" & Packet.Value("Connection", "")))
				End If

			Case "TRANSFERBLIND"
				' When blind transfer is missing or returns LINEERR_OPERATIONUNAVAIL, a consultation transfer is
				' set up, and the "/" suffix marks the consult record as blind.
				If TSPI_lineBlindTransfer Is Nothing Then GoTo DO_PICKUP
DO_BLIND:
				If 1 = 1 Then GoTo SKIP_TRUNK_BLIND
				sDest = "$000" & Mid(sDest, 2)
SKIP_TRUNK_BLIND:
				nRes = TSPI_lineBlindTransfer(RequestId, nCall, sDest, 0)
				If nRes = LINEERR_OPERATIONUNAVAIL Then GoTo DO_PICKUP
			Case "TRANSFERVM"
				GoTo SKIP_TRANSFERVM
				Dim pCommand As String = "DCSr" & sDest

				nRes = -1
				nRes = TSPI_lineDevSpecific(0, m_Line, 0, 0, System.Text.Encoding.ASCII.GetBytes(pCommand), Len(pCommand))
SKIP_TRANSFERVM:
			Case "SETUPTRANSFER"
' Reserves a consultation id and stores the returned consult handle in its iCallIds slot.
' m_MakeCall becomes the held call. iCallIds_Sync stays held while m_ConsultCalls is locked.
DO_PICKUP:
				nConsult = GetNewCallId()
				If nConsult < 10000 Then Return New dbResult("FAILURE", "DATAERROR")
				SyncLock (iCallIds_Sync)
					nRes = TSPI_lineSetupTransfer(RequestId, nCall, nConsult, nDummy, IntPtr.Zero)
					iCallIds(nConsult - 10000) = nDummy
					m_MakeCall = nCall
					' The consult record is kept only for a positive result (zero does not
					' qualify) together with a nonzero handle.
					If (nRes > 0 And nDummy <> 0) Then
						SyncLock (gEquipment.m_ConsultCalls)

							Dim pConsultPacket As New dbPacket("Consult" & nDummy)
							pConsultPacket.Value("Device") = Address
							pConsultPacket.Value("HeldConnection") = Address & "-" & nCall
							pConsultPacket.Value("Destination") = sDest & IIf(UCase(Packet.Value("Command")) = "TRANSFERBLIND", "/", "")
							gEquipment.m_ConsultCalls.SubPacket("Consult" & nDummy, True) = pConsultPacket
						End SyncLock
					End If
				End SyncLock

				GoTo ALL_DONE

			Case "UNHOLD"
				' Without TSPI_lineUnhold, nRes stays 0 and SUCCESS is reported. A &H8000001C
				' result falls to the end of the case and is reported as a failure.
				If TSPI_lineUnhold Is Nothing Then GoTo ALL_DONE
				nRes = TSPI_lineUnhold(RequestId, nCall)
				If nRes = &H8000001C Then
					GoTo DO_ANSWER
					nRes = TSPI_lineAnswer(RequestId, nCall, "", 0)
				ElseIf nRes = LINEERR_INVALCALLHANDLE Then
					gEquipment.PostConnectionEvent(Address, Address & "-" & nCall, "CLEARED", Nothing)
				End If
DO_ANSWER:
			Case "SENDMESSAGE"
				GoTo ALL_DONE
			Case "SENDDTMF"
				nRes = TSPI_lineGenerateDigits(nCall, 0, 2, Packet.Value("DTMF"), 0)
			Case "SNAPSHOT"
				' nRes stays 0, so SNAPSHOT always reports SUCCESS here.
				gEquipment.Snapshot(Address)
			Case "TRANSFERCOMPLETE"
				' Differs from CONFERENCECOMPLETE only in the final mode argument, 1 here and 2
				' there.
				nRes = TSPI_lineCompleteTransfer(RequestId, nCall, nConsult, 0, nConfCall, 1)
			Case "TRANSFERCOMPLETESH"
				' Finds the consultation connection. If it is CONNECTED, the transfer is
				' completed. Otherwise, when its called number is known, the consultation is
				' dropped, the held call is unheld and a blind transfer to that number is queued
				' for 500 ms later. If no connection matches, the result is NOTAVAILABLE.
				sCall = Packet.Value("Consultation", "")
				nRes = LINEERR_INVALCALLHANDLE
				Dim nConn As Integer
				For nConn = 1 To UBound(gEquipment.Connections)
					If gEquipment.Connections(nConn).Id = sCall Then
						If gEquipment.Connections(nConn).Value("State") = "CONNECTED" Then
							nRes = TSPI_lineCompleteTransfer(RequestId, nCall, nConsult, 0, nConfCall, 1)
						Else
							sDest = gEquipment.Connections(nConn).Value("CalledTel")
							If Len(sDest) > 0 Then
								nRes = TSPI_lineDrop(RequestId, nConsult, "", 0)
								If nRes >= 0 Then nRes = TSPI_lineUnhold(RequestId, nCall)
								If nRes >= 0 Then Threading.ThreadPool.QueueUserWorkItem(AddressOf ConnectionCommandDelay, New dbPacket("Packet", "Command=TransferBlind,Delay=500,Connection=" & Packet.Value("Connection", "") & ",Destination=" & sDest))
							End If
						End If
						Exit For
					End If
				Next nConn

		End Select

' A nonnegative result is SUCCESS and an invalid handle is NOTAVAILABLE. Anything else becomes
' UNDERLYING with hex text, e.g. &H8000004B gives "Error: 8000004B".
ALL_DONE:
		If gEquipment.m_Debug >= 5 Then DiagnosticsOutput("ConnRes", Hex(nRes), "", "")
		If nRes >= 0 Then aRes = New dbResult("SUCCESS") : Return aRes
		If nRes = LINEERR_INVALCALLHANDLE Then aRes = New dbResult("FAILURE", "NOTAVAILABLE") : Return aRes
		aRes = New dbResult("FAILURE", "UNDERLYING", "Error: " & Hex(nRes))
		Return aRes

		Exit Function
PROC_ERR:
		DealError(Err.Description & " @ TapiDevice.ConnectionCommand")
		Resume Next
	End Function
	''' <summary>
	''' DND and FORWARD build a forward list that is sent with TSPI_lineForward, while FORWARD off
	''' cancels forwarding instead. CHANGENAME is passed to CustomCommand.
	''' </summary>
	Public Function FeatureCommand(ByVal Packet As dbPacket) As dbResult
		On Error GoTo PROC_ERR

		Dim nRes As Integer
		Dim sDevice As String = ""
		Dim sState As String = ""

		Dim fwd As New LINEFORWARDLIST

		GoTo SKIP_FEATURECOMMAND
		Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
SKIP_FEATURECOMMAND:


		GoTo SKIP_FEATURES
		Return gEquipment.CustomCommand(Me, Packet)
SKIP_FEATURES:

		Select Case UCase(Packet.Value("Feature"))
			Case "DND"
				sDevice = Packet.Value("Device")
				sState = Packet.Value("State")
				' DND on sends one mode-1 entry with no destination, and DND off sends an empty
				' list.
				If (Len(sState) = 0 Or UCase(sState) = "OFF") Then
					fwd.dwNumEntries = 0
				Else
					fwd.dwNumEntries = 1
					fwd.dwForwardMode = 1
				End If
			Case "FORWARD"
				sDevice = Packet.Value("Device")
				sState = Packet.Value("State")
				If (Len(sState) = 0 Or UCase(sState) = "OFF") Then
					nRes = TSPI_lineForwardCancel(RequestId, m_Line, 1, 0, 0, 0, 0, 0, 0)
					GoTo CHECK_RESULT
				End If

				' The destination text is placed in mem by AddNextData and located at 40 plus the
				' returned value. Its size counts two bytes per character, so "2001" is 8 bytes.
				ReDim fwd.mem(400)
				fwd.dwNumEntries = 1
				fwd.dwForwardMode = 1
				fwd.dwDestAddressOffset = 40 + AddNextData(True, fwd.mem, 0, sState)
				fwd.dwDestAddressSize = Len(sState) * 2

			Case "AVAILABILITY"
				' SUCCESS when the configuration disables availability, otherwise
				' COMMANDNOTSUPPORTED; USERSTATE below behaves the same way.
				If IsTrue(gEquipment.m_Config.Value("AvailabilityDisable")) Then Return New dbResult("SUCCESS")
				GoTo SKIP_AVAILABILITY
				DiagnosticsOutput("Av: " & Address & "," & gEquipment.m_Config.Value("AvailabilityDisable"), "", "", "")
				Dim sCommand As String

				Select Case UCase(Packet.Value("Availability"))
					Case "BUSY"
						sCommand = "DCSV1"
					Case "AWAY"
						sCommand = "DCSV2"
					Case Else
						sCommand = "DCSV" & ChrW(Val(Packet.Value("Availability")))
				End Select

				nRes = -1
				nRes = TSPI_lineDevSpecific(0, m_Line, 0, 0, System.Text.Encoding.ASCII.GetBytes(sCommand), Len(sCommand))
				GoTo CHECK_RESULT
SKIP_AVAILABILITY:
				Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

			Case "USERSTATE"
				If IsTrue(gEquipment.m_Config.Value("UserStateDisable")) Then Return New dbResult("SUCCESS")
				GoTo SKIP_USERSTATE
				Dim sCommand As String

				Select Case UCase(Packet.Value("UserState"))
					Case "ONLINE", "OFFLINE"
						Return New dbResult("FAILURE", "WRONGSTATE")
					Case "BUSY"
						sCommand = "DCSV1"
					Case "AWAY"
						sCommand = "DCSV2"
					Case Else
						sCommand = "DCSV" & ChrW(Val(Packet.Value("UserState")))
				End Select

				nRes = -1
				nRes = TSPI_lineDevSpecific(0, m_Line, 0, 0, System.Text.Encoding.ASCII.GetBytes(sCommand), Len(sCommand))
				GoTo CHECK_RESULT
SKIP_USERSTATE:
				Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

			Case "CHANGENAME"
				Return gEquipment.CustomCommand(Me, Packet)

			Case Else
				Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
		End Select

		' Only DND and FORWARD-on reach this point, with the total size set before the request.
		fwd.dwTotalSize = 432
		nRes = TSPI_lineForward(RequestId, m_Line, 1, 0, fwd, 0, 0, 0, 0)

CHECK_RESULT:
		If nRes >= 0 Then
			Return New dbResult("SUCCESS")
		End If
		Return New dbResult("FAILURE", "UNDERLYING", "Error: " & Hex(nRes))


		Exit Function
PROC_ERR:
		DealError(Err.Description & " @ FeatureCommand")
		Resume Next
	End Function
	''' <summary>
	''' Static locals in an instance method belong to each TapiDevice. Ids cycle from 1 to 999:
	''' after 999 the counter reaches 1000 and is reset to 1.
	''' </summary>
	Public Function RequestId() As Integer
		Static lOldId As Integer = 0
		Static lSync As New Object
		SyncLock lSync
			lOldId += 1
			If (lOldId >= 1000) Then lOldId = 1
			Return lOldId
		End SyncLock
	End Function
End Class
