Imports System.Threading
Imports UCClient
Imports UCClient.Common
Imports UCClient.Interfaces

''' <summary>
''' Drives a PBX link over one asynchronous TCP session. Connect opens the socket, and the CONNECTED
''' event sends an 'a' handshake. Incoming 'A' reports fill Devices until a count of &amp;HFFFF
''' marks the directory complete. Later reports flow through m_Session_AsyncData, SamsungReceived,
''' ProcessSamsung and ProcessCall, which turn them into device and connection events, while client
''' commands go out through SendRequest. Nearly every method uses On Error GoTo with DealError and
''' Resume Next, so a failing statement is reported and execution carries on with the statement
''' after it.
''' </summary>
Public Class Equipment
	Implements IEquipment

	''' <summary>
	''' One directory entry built from an 'A' report. Type holds a name chosen in ProcessSamsung:
	''' EXT, ANALOG, VM, TRUNK, GROUP, TRUNKGROUP, "?" or empty.
	''' </summary>
	Structure SamsungDevice
		Public Address As String
		Public Type As String
		Public Monitored As Boolean
		Public Unplugged As Boolean

		Public Overrides Function ToString() As String
			' For example, an unplugged extension at address 201 gives "201: EXT (Unplugged)".
			Return Address & ": " & Type & IIf(Unplugged, " (Unplugged)", "")
		End Function
	End Structure

	''' <summary>
	''' Written only by ProcessSamsung on 'A' reports, where a known key is removed and added again.
	''' Read by GetDirectory, Monitor, Unmonitor, Snapshot and IsTrunk.
	''' </summary>
	Dim Devices As New Dictionary(Of String, SamsungDevice) 'Key is extension Address

	''' <summary>
	''' WithEvents ties the session's AsyncEvent, AsyncResponse and AsyncData to the handlers below.
	''' Connect assigns a new session each time it runs.
	''' </summary>
	Dim WithEvents m_Session As UCClient.ClientTcpSession

	Dim m_Ip As String = ""
	''' <summary>
	''' True when UseMUX is set in the configuration. It selects default port 6000 instead of 5002,
	''' and the other of the two handshake byte strings sent on CONNECTED.
	''' </summary>
	Dim m_OSLink As Boolean = False
	Dim m_Port As Integer
	''' <summary>
	''' Ends the KeepAlive_Worker loop. Disconnect sets it, and the session's CONNECTIONFAILED and
	''' DISCONNECTED events clear it again.
	''' </summary>
	Dim m_Quit As Boolean = False

	''' <summary>
	''' The receive buffer starts as a single zero byte, so the leading-zero check in
	''' m_Session_AsyncData passes while nothing is buffered. m_BufferLen counts only the valid
	''' bytes, which can be one fewer than the array length.
	''' </summary>
	Dim m_Buffer(0) As Byte
	Dim m_BufferLen As Integer = 0

	''' <summary>
	''' SamsungReceived takes this lock so decoded frames are handled one at a time.
	''' </summary>
	Dim EventSynch As New Object

	Dim TrunkAccess As String = ""

	' Thread protection
	Dim mrSend As New Object

	''' <summary>
	''' Connection table. Index 0 is never used, because every search starts at 1. A cleared slot is
	''' replaced by an empty Connection whose blank Id marks it free for reuse, and the array only
	''' ever grows, one slot at a time.
	''' </summary>
	Public Connections(0) As Connection
	''' <summary>
	''' Shared sequence number stamped on every equipment, device and connection event. It counts up
	''' to 100000 and then wraps back to 1.
	''' </summary>
	Dim EventNo As Integer = 0

	Protected m_Id As String = ""

	Public m_Debug As Integer = 0
	Public m_DebugDir As String = ""

	''' <summary>
	''' Initialize replaces this packet wholesale, and Connect reads Ip, UseMUX and SamsPort from
	''' it.
	''' </summary>
	Friend m_Config As New dbPacket
	'Monitor queing for the protocol
	Dim MonitorWait As Boolean = False
	''' <summary>
	''' Monitor requests queued by MonitorWaitCheck as "device,classtype;" entries, e.g.
	''' "201,EXT;202,EXT;".
	''' </summary>
	Dim MonitorTodo As String = ""

	'Snapshot queing for protocol
	Dim SnapshotWait As Boolean = False
	''' <summary>
	''' Snapshot requests queued by SnapshotWaitCheck as "device;" entries.
	''' </summary>
	Dim SnapshotTodo As String = ""

	Dim m_Disconnect As Boolean = False
	'----------------------------------------------------------------------------

	Dim m_EventPool As Boolean = False

	''' <summary>
	''' Shows the configuration form modally with ConfigTemp set to the given packet. Once the
	''' dialog closes, it returns whatever ConfigTemp then holds, wrapped in a SUCCESS result.
	''' </summary>
	Public Function Configure(ByVal Config As dbPacket) As dbResult Implements IEquipment.Configure
		On Error GoTo ErrorHandler
		Dim frmConfig As New frmConfig
		ConfigTemp = Config
		frmConfig.ShowDialog()
		frmConfig.Dispose()
		Return New dbResult("SUCCESS", ConfigTemp)
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ Configure")
		Resume Next
	End Function

	''' <summary>
	''' Always returns PENDING because the socket opens asynchronously. The equipment reports
	''' CONNECTED only later, when the directory download ends with an 'A' report whose count is
	''' &amp;HFFFF.
	''' </summary>
	Public Function Connect() As dbResult Implements IEquipment.Connect
		On Error GoTo ErrorHandler
		Dim Packet As New dbPacket

		m_OSLink = IsTrue(m_Config.Value("UseMUX", "0"))

		m_Ip = Trim(m_Config.Value("Ip", ""))
		m_Port = Val(m_Config.Value("SamsPort", IIf(m_OSLink, "6000", "5002")))

		' A "host:port" value in Ip overrides SamsPort. For example, "pbx:7000" gives m_Ip "pbx"
		' and m_Port 7000.
		If InStr(m_Ip, ":") > 0 Then
			m_Port = Val(Mid(m_Ip, InStr(m_Ip, ":") + 1))
			m_Ip = Left(m_Ip, InStr(m_Ip, ":") - 1)
		End If

		m_Session = New ClientTcpSession(m_Ip, m_Port, "Connect", TcpSession.ClientSessionType.Asynchronous, False)

		PostEquipmentInformation("Connecting to " & m_Ip & ":" & m_Port)

		Return New dbResult("PENDING")
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ Connect")
		Resume Next
	End Function

	''' <summary>
	''' Keeps the calling thread in 30-second sleeps until m_Quit is set. The flag is checked only
	''' between sleeps, so the loop can run up to 30 s after Disconnect.
	''' </summary>
	Public Sub KeepAlive_Worker(ByVal state As Object)
		On Error GoTo ErrorHandler
		' Hold communication monitor thread in a loop until m_Quit is set
		While Not m_Quit

			' Idle
			Thread.Sleep(30000)

		End While
		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ KeepAlive_Worker")
		Resume Next
	End Sub

	Public Function Disconnect() As dbResult Implements IEquipment.Disconnect
		On Error GoTo ErrorHandler
		PostEquipmentInformation("Disconnecting")
		' m_Quit is set before the session closes. The session's DISCONNECTED event then posts the
		' DISCONNECTED state and clears the flag again.
		m_Quit = True
		m_Session.Close()
		Return New dbResult("SUCCESS")
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ Disconnect")
		Resume Next
	End Function

	''' <summary>
	''' Builds 'S' requests addressed to the four-character encoded device followed by a zero byte.
	''' The PBX's answer arrives later as a 'Q' report, so every supported feature returns PENDING.
	''' </summary>
	Public Function FeatureCommand(ByVal Packet As dbPacket) As dbResult Implements IEquipment.FeatureCommand
		On Error GoTo ErrorHandler
		Dim Device As String
		Dim sState As String
		Dim ReqId As String = Packet.Value("RequestId", "")


		Select Case UCase(Packet.Value("Feature"))
			Case "DND"
				Device = Packet.Value("Device")
				sState = Packet.Value("State")
				' Sends state byte 1 for any value IsTrue accepts and 0 otherwise. ProcessSamsung
				' reads the same byte back from the 'Q'/'D' report to post DndState.
				SendRequest("S", -1, EncodeDevice(Packet.Value("Device")), EncodeHex("00"), "D", ChrW(IIf(IsTrue(sState), 1, 0)))

			Case "FORWARD"
				Device = Packet.Value("Device")
				sState = UCase(Packet.Value("State"))
				' An empty State or "OFF" cancels forwarding. Any other State is used as the
				' destination, sent after the 0x11 type byte, which is the same code the 'Q'/'F'
				' report decodes as all-calls forwarding.
				If Len(sState) = 0 Or sState = "OFF" Then
					' Cancel forwarding
					SendRequest("S", -1, EncodeDevice(Packet.Value("Device")), EncodeHex("00"), "F", EncodeHex("10 ff ff ff ff 00 ff"))
				Else
					' Set all-call forwarding
					SendRequest("S", -1, EncodeDevice(Packet.Value("Device")), EncodeHex("00"), "F", Chr(17), EncodeDevice(sState), EncodeHex("00 ff"))
				End If

			' Name changes do not use the TCP session. They go through dorvaRo, which is first
			' initialised with the current configuration.
			Case "CHANGENAME"
				dorvaRo.ProgramChangeInit(m_Config)
				dorvaRo.ProgramChangeName(Packet.Value("Device"), Packet.Value("Name"))

			Case Else
				Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
		End Select

		Return New dbResult("PENDING")
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ FeatureCommand")
		Resume Next
	End Function

	''' <summary>
	''' Only CONFIGURATION and CAPABILITIES are recognised, compared case-insensitively. Any other
	''' name returns Nothing.
	''' </summary>
	Public Function GetProperty(ByVal sProperty As String) As Object Implements IEquipment.GetProperty
		On Error GoTo ErrorHandler

		Select Case UCase(sProperty)
			Case "CONFIGURATION"
				Return m_Config
			Case "CAPABILITIES"
				Return New dbPacket("Capabilities", "Agent=No,AgentLogin=,AgentLogout=,BlindTransfer=Yes,ClearHold=Yes,Conference=Yes,Deflect=Yes,Pickup=Yes,VoiceMail=Yes,Volume=No")
		End Select

		Return Nothing
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ GetProperty")
		Resume Next
	End Function

	Public Sub SetProperty(ByVal sProperty As String, ByVal oValue As Object) Implements IEquipment.SetProperty
		On Error GoTo ErrorHandler
		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ GetProperty")
		Resume Next
	End Sub

	''' <summary>
	''' Must run before Connect, because Connect reads its address and mode from m_Config.
	''' </summary>
	Public Function Initialize(ByVal Config As dbPacket) As dbResult Implements IEquipment.Initialize
		On Error GoTo ErrorHandler

		m_Config = Config

		TrunkAccess = m_Config.Value("TrunkAccess", Nothing)

		Return New dbResult("SUCCESS")
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ Initialize")
		Resume Next
	End Function

	''' <summary>
	''' Sorts the directory learned from 'A' reports into Trunks, Groups and Extensions sub-packets,
	''' each entry carrying only the address as ShortName. Unplugged entries are left out, as are
	''' entries of type TRUNKGROUP, "?" or empty.
	''' </summary>
	Public Function GetDirectory() As dbResult Implements IEquipment.GetDirectory
		On Error GoTo ErrorHandler
		Dim Ext As dbPacket
		Dim Devs As New dbPacket("Directory")
		Dim Exts As dbPacket = Devs.SubPacket("Extensions", True)
		Dim Trs As dbPacket = Devs.SubPacket("Trunks", True)
		Dim Grps As dbPacket = Devs.SubPacket("Groups", True)


		SyncLock Devices
			For Each dev As SamsungDevice In Devices.Values

				' Skip unplugged devices
				If dev.Unplugged Then Continue For

				Select Case dev.Type
					Case "TRUNK"
						Ext = New dbPacket("Trunk")
						Ext.Value("ShortName") = dev.Address
						Trs.Append(Ext)

					Case "GROUP"
						Ext = New dbPacket("Group")
						Ext.Value("ShortName") = dev.Address
						Grps.Append(Ext)

					Case "EXT", "ANALOG", "VM"
						Ext = New dbPacket("Extension")
						Ext.Value("ShortName") = dev.Address
						Exts.Append(Ext)

					Case Else
				End Select

			Next
		End SyncLock

		Return New dbResult("SUCCESS", Devs)
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ GetDirectory")
		Resume Next
	End Function

	''' <summary>
	''' Class type "DG" is answered ONLINE without any directory lookup. Other devices must be in
	''' Devices: they get an immediate ONHOOK update, then a Snapshot query whose 'Q' reply supplies
	''' the actual hook and message-waiting state.
	''' </summary>
	Public Function Monitor(ByVal sDevice As String, ByVal sClassType As String, ByVal sUserId As String) As dbResult Implements IEquipment.Monitor
		On Error GoTo ErrorHandler
		Dim Ext As Equipment.SamsungDevice


		If sClassType = "DG" Then
			PostDeviceEvent("Update", sDevice, New dbValues("State=ONLINE"))
			Return New dbResult("SUCCESS")
		End If

		If Devices.TryGetValue(sDevice, Ext) Then
			PostEquipmentInformation("Monitoring: " & sDevice)
			Ext.Monitored = True
			PostDeviceEvent("Update", sDevice, New dbValues("State=ONHOOK"))
			Snapshot(sDevice)
			Return New dbResult("SUCCESS")
		Else
			PostEquipmentInformation("Monitor failed: " & sDevice)
			Return New dbResult("FAILURE", "NOENTITY")
		End If

		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ Monitor")
		Resume Next
	End Function

	''' <summary>
	''' Sends a 'Q' request only for EXT and ANALOG entries. Unknown or other devices send nothing,
	''' yet PENDING is returned in every case.
	''' </summary>
	Public Function Snapshot(ByVal sDevice As String) As dbResult Implements IEquipment.Snapshot
		On Error GoTo ErrorHandler
		Dim Ext As Equipment.SamsungDevice


		If Devices.TryGetValue(sDevice, Ext) Then
			Select Case Ext.Type
				Case "EXT", "ANALOG"
					' Request hook (and message-waiting) status
					SendRequest("Q", -1, Left(EncodeDevice(sDevice), 4), EncodeHex("00 7a 00"))
			End Select
		End If

		Return New dbResult("PENDING")
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ Snapshot")
		Resume Next
	End Function

	''' <summary>
	''' Returns NOENTITY for devices missing from the directory; otherwise posts OFFLINE for the
	''' device.
	''' </summary>
	Public Function Unmonitor(ByVal sDevice As String, ByVal sUserId As String) As dbResult Implements IEquipment.Unmonitor
		On Error GoTo ErrorHandler
		Dim Ext As Equipment.SamsungDevice


		If Devices.TryGetValue(sDevice, Ext) Then
			Ext.Monitored = False
			PostDeviceEvent("Update", sDevice, New dbValues("State=OFFLINE"))
			Return New dbResult("SUCCESS")
		Else
			Return New dbResult("FAILURE", "NOENTITY")
		End If

		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ Unmonitor")
		Resume Next
	End Function

	''' <summary>
	''' AGENTLOGIN requires an Agent value and strips every "A" from it, so "A12" becomes "12".
	''' AGENTLOGIN and AGENTLOGOUT return PENDING; any other command returns COMMANDNOTSUPPORTED.
	''' </summary>
	Public Function AgentCommand(ByVal Packet As dbPacket) As dbResult Implements IEquipment.AgentCommand
		On Error GoTo ErrorHandler
		Dim Dev As String = Packet.Value("Device")
		Dim Agent, ACDGroup, ReqId As String
		Dim TempState As New dbPacket

		Agent = Packet.Value("Agent")
		ACDGroup = Packet.Value("AcdGroup")
		ReqId = Packet.Value("RequestId", "")


		Select Case UCase(Packet.Value("Command"))
			Case "AGENTLOGIN"
				If Len(Agent) = 0 Then Return New dbResult("FAILURE", "MISSINGPARAMETER")
				Agent = Replace(Agent, "A", "")

				Dev = Packet.Value("Device")

			Case "AGENTLOGOUT"
				Dev = Packet.Value("Device")

			Case Else
				Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
		End Select

		Return New dbResult("PENDING")
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ AgentCommand")
		Resume Next
	End Function

	''' <summary>
	''' Maps each client command to one or two protocol requests, and the results arrive later as
	''' connection events. Connection values are "device-handle" strings encoded by
	''' EncodeConnection, and Destination is reduced by DigitsOnly to digits, * and #.
	''' </summary>
	Public Function ConnectionCommand(ByVal Packet As dbPacket) As dbResult Implements IEquipment.ConnectionCommand
		On Error GoTo ErrorHandler
		Dim Dest As String = DigitsOnly(Packet.Value("Destination"))
		Dim ReqId As String = Packet.Value("RequestId", "")
		Dim Conn As String = Packet.Value("Connection", "")
		Dim Cnsl As String = Packet.Value("Consultation", "")

		Select Case UCase(Packet.Value("Command"))
			Case "RESET"
				' RESET sends nothing to the PBX. The "*" connection id makes PostConnectionEvent
				' clear every stored connection of the device.
				PostConnectionEvent(Packet.Value("Device"), "*", "CLEARED")

			Case "ANSWER"
				SendRequest("F", -1, EncodeConnection(Conn))

			' VB cases do not fall through, so CONFERENCECOMPLETE sends nothing and still returns
			' PENDING.
			Case "CONFERENCECOMPLETE"
			Case "DEFLECT"
				' The length character is taken from Dest, and EncodeDevice follows with four
				' characters. For example, Dest "12" gives a length of 2 and then codes 1, 2, 255,
				' 255.
				SendRequest("V", -1, EncodeConnection(Conn), ChrW(Len(Dest)), EncodeDevice(Dest))

			Case "HANGUP"
				' Hang-up carries only the device part of the connection plus a trailing zero
				' byte, as does the 'O' request in TRANSFERCANCEL.
				SendRequest("N", -1, EncodeConnection(Conn, True) & Chr(0))

			Case "HOLD"
				SendRequest("H", -1, EncodeConnection(Conn))

			Case "MAKECALL", "FEATURE"
				SendRequest("D", -1, EncodeDevice(Packet.Value("Device")), EncodeHex("00"), ChrW(Len(Dest)), EncodeDevice(Dest))

				'TransferCancel - If connection is still on hold then resume it on the originating line.
				'  Otherwise drop the consult call.

			Case "PICKUP"
				Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

			' If the consultation connection is still CONNECTED, it is dropped with 'O'. Otherwise
			' an 'L' request with two zero bytes goes to the device.
			Case "TRANSFERCANCEL"
				Dim Connection As Connection = GetConnection(Packet.Value("Device"), Cnsl)
				If Connection.Value("State") = "CONNECTED" Then
					SendRequest("O", -1, EncodeConnection(Conn, True) & Chr(0))
				Else
					SendRequest("L", -1, EncodeDevice(Packet.Value("Device")), EncodeHex("00 00"))
				End If


			' The 'L' hold request must go out before the 'D' dial request. Both are framed and
			' sent at once, one after the other.
			Case "SETUPTRANSFER"
				' Put consultation call on hold
				SendRequest("L", -1, EncodeDevice(Packet.Value("Device")), EncodeHex("00"))
				' New consultation call
				SendRequest("D", -1, EncodeDevice(Packet.Value("Device")), EncodeHex("00"), ChrW(Len(Dest)), EncodeDevice(Dest))


			Case "UNHOLD"
				SendRequest("R", -1, EncodeConnection(Conn))

			Case "SENDMESSAGE"

			' DTMF text is taken raw, without DigitsOnly. EncodeDevice turns any non-digit into
			' code 0 and sends at most four characters.
			Case "SENDDTMF"
				'---SCA_435 Dialed digits not sent all at once
				Dest = Packet.Value("DTMF")

				SendRequest("M", -1, EncodeDevice(Packet.Value("Device")), EncodeHex("00"), ChrW(Len(Dest)), EncodeDevice(Dest))

			' Uses the same 'L' request as a hold, but followed by the destination and a final
			' byte of 1.
			Case "TRANSFERBLIND"
				' Dial and transfer in one protocol command
				SendRequest("L", -1, EncodeDevice(Packet.Value("Device")), EncodeHex("00"), ChrW(Len(Dest)), EncodeDevice(Dest), Chr(1))

			Case "TRANSFERCOMPLETE"
				SendRequest("T", -1, EncodeDevice(Packet.Value("Device")), EncodeHex("00"))

			Case Else

		End Select

		Return New dbResult("PENDING")
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ ConnectionCommand")
		Resume Next
	End Function

	'###############################################################################
	'###    Equipment Information Processing
	'###############################################################################

	Private Sub m_Session_AsyncEvent(ByVal sEventCategory As String, ByVal sEvent As String, ByVal xPacket As dbPacket) Handles m_Session.AsyncEvent
		On Error GoTo ErrorHandler

		' On CONNECTED, the 'a' handshake is sent, using one of two fixed byte strings chosen by
		' m_OSLink. Both failure events post the DISCONNECTED state and clear m_Quit.
		Select Case UCase(sEvent)
			Case "CONNECTED"
				If m_OSLink Then
					SendRequest("a", -1, EncodeHex("ff ff ff ff 03 01 08 03 02 01 01"))
				Else
					SendRequest("a", -1, EncodeHex("ff ff ff ff 20 02 02 20 02 01 81"))
				End If

			Case "CONNECTIONFAILED"
				PostEquipmentInformation("Connection failed")
				PostEquipmentState("DISCONNECTED")
				m_Quit = False

			Case "DISCONNECTED"
				PostEquipmentInformation("Disconnected")
				PostEquipmentState("DISCONNECTED")
				m_Quit = False
		End Select
		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ m_Session_AsyncEvent")
		Resume Next
	End Sub

	Private Sub m_Session_AsyncResponse(ByVal sRequestId As String, ByVal xResult As dbResult) Handles m_Session.AsyncResponse
		On Error GoTo ErrorHandler
		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ m_Session_AsyncResponse")
		Resume Next
	End Sub

	' Receives Device events from PBX
	Private Sub m_Session_AsyncData(ByVal Bytes() As Byte) Handles m_Session.AsyncData
		On Error GoTo ErrorHandler
		Dim PacketLen As Integer
		Dim RemainingBuffer() As Byte
		Dim NewPacket() As Byte
		Dim sCmd As String = ""
		Dim I As Integer


		' Accumulate packet in buffer
		ReDim Preserve m_Buffer(UBound(Bytes) + m_BufferLen)
		' The array was just grown to the old m_BufferLen plus the new byte count. The new data is
		' appended after the valid bytes, overwriting the spare slot left by earlier trims.
		Bytes.CopyTo(m_Buffer, m_BufferLen)
		m_BufferLen += Bytes.Length


		' Process complete packets and Errors
		For I = 1 To 1000
			'# Character 0 = 0x00  ("End Of Message")
			'#   Characters 1 thru 3 = Packet Length Low/High bytes
			'#      Byte 1 of High = 0x2
			'#      Byte 2 of High = Req/Evt 'other hi bytes
			'#         ie:  0x02 (Req Code) blah/Device/ID/blah
			'#              0x0e (Evt Code) blah/ID/blah
			'#      Byte 1 of Low = Packet Type Code
			'#      Byte 2 of Low = Request/Event ID/Error
			'#   Characters 2 thru to the length above = Command data
			'# Next packet is a number of characters that may be anywhere from
			'#   a few to in excess of 100.


			' Test for "Error"
			If m_Buffer(0) <> 0 Then
				' A frame must start with a zero byte. Anything else discards the whole buffer,
				' including bytes of later frames, and processing resumes with the next arrival.
				m_Buffer = New Byte(0) {}
				m_BufferLen = 0
				Exit For
			End If

			' Test for minimum packet length
			If m_BufferLen <= 2 Then
				' Two or fewer bytes cannot hold the length bytes plus a command byte, so the loop
				' waits for more data.
				Exit For
			End If

			' Find packet length
			PacketLen = (m_Buffer(0) And 15) * &H100 + m_Buffer(1)
			If m_BufferLen - 2 < PacketLen Then PacketLen = PacketLen


			' Copy packet (including length)
			ReDim NewPacket(PacketLen - 1)
			' Math.Min keeps the copy inside the array when the frame is still incomplete. Such a
			' partial copy is dropped by the check that follows, and the buffer is left as it was
			' until more bytes arrive.
			Array.Copy(m_Buffer, 2, NewPacket, 0, Math.Min(m_Buffer.Length - 2, PacketLen))

			' Check for more packets
			If m_BufferLen - PacketLen - 2 < 0 Then Exit Sub

			' Trim packet from buffer
			If m_BufferLen <= 0 Or PacketLen = 0 Then
				' A zero length in the header drops everything that is buffered.
				ReDim RemainingBuffer(0)
				m_BufferLen = 0
			Else
				' Continuing the example: m_BufferLen goes from 10 to 3, leaving 00 03 x. The next
				' pass reads PacketLen 3, finds 3-3-2 below zero and returns, keeping those bytes
				' for the next arrival.
				m_BufferLen -= PacketLen + 2
				' The upper bound leaves one extra zero slot. When exactly one frame was buffered,
				' the next pass therefore sees a leading zero and stops at the length check
				' instead of discarding.
				ReDim RemainingBuffer(Math.Max(0, m_BufferLen))
				Array.Copy(m_Buffer, PacketLen + 2, RemainingBuffer, 0, m_BufferLen)
			End If
			m_Buffer = RemainingBuffer

			' The frame is cut from the buffer before it is handled, so the loop moves on to the
			' next frame. At most 1000 frames are handled per arrival.
			SamsungReceived(NewPacket)
		Next
		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ m_Session_AsyncData")
		Resume Next
	End Sub

	''' <summary>
	''' Empty frames are dropped. The first byte becomes the command letter, and EventSynch makes
	''' frames from separate receive callbacks run one at a time.
	''' </summary>
	Sub SamsungReceived(ByVal Bytes() As Byte)
		On Error GoTo ErrorHandler

		If Bytes.Length = 0 Then Exit Sub

		SyncLock EventSynch
			ProcessSamsung(ChrW(Bytes(0)), Bytes)
		End SyncLock
		Exit Sub
ErrorHandler:
		DealError(Err.Description & "  @  SamsungReceived")
		Resume Next
	End Sub

	''' <summary>
	''' All frames share one header layout: bytes 1–2 hold a big-endian count or id, and a device
	''' number starts at byte 3. For 'A' and 'Q' frames, byte 8 holds a type or subtype code.
	''' </summary>
	Sub ProcessSamsung(ByVal sCmd As String, ByVal Bytes() As Byte)
		On Error GoTo ErrorHandler
		Dim iLen, iCount As Integer
		Dim sDevice, sDialed As String
		Dim sMatch As String
		Dim sMessage As String

		Dim SD As SamsungDevice

		iCount = GetInteger(Bytes, 1)
		sDevice = GetDevice(Bytes, 3)

		'Code to handle response packets converted from Commandstream
		Select Case sCmd
			Case "a"
				'connection with PBX established.

			Case "A"
				' Extension status report
				If iCount = &HFFFF Then

					' An 'A' report with count &HFFFF ends the directory download. Only then does
					' the equipment state become CONNECTED, with the number of devices learned.
					PostEquipmentState("CONNECTED")
					PostEquipmentInformation("Connected")
					PostEquipmentInformation("Directory downloaded: " & Devices.Count & " devices")

				Else
					' ----- New Extension discovery
					Select Case Bytes(8)

						Case &H1
							sMessage = "ANALOG"
						Case &H2
							sMessage = "EXT"
						Case &H3
							sMessage = "VM"
						Case &H5
							sMessage = "TRUNK"

						Case &H6, &H8, &HA
							sMessage = "GROUP"

						Case &HB
							sMessage = "TRUNKGROUP"

						Case &HC
							sMessage = "ANALOG"

						Case &HD
							sMessage = "?"
						Case &HE
							sMessage = "?"

						Case &HF  'Hold Queue
							sMessage = "EXT"

						Case &H10
							sMessage = "TRUNK"

						Case &H11
							sMessage = "ANALOG"
						Case &H12
							sMessage = "EXT"

						Case Else
							sMessage = ""
					End Select


					' A later report for a known address replaces its entry. Byte 9 equal to &HF
					' marks the device unplugged, and GetDirectory leaves such devices out.
					SD = New SamsungDevice
					SD.Address = sDevice
					SD.Type = sMessage
					SD.Unplugged = (Bytes(9) = &HF)
					If Devices.ContainsKey(sDevice) Then Devices.Remove(sDevice)
					Devices.Add(sDevice, SD)

				End If

			Case "F"

			Case "Q"
				' Device status report (Hook state, etc.)
				Select Case Bytes(8)
					' In the DND reply, byte 9 equal to 1 means ON; any other value means OFF.
					Case Asc("D")
						' DND status
						PostDeviceEvent("Update", sDevice, New dbValues("DndState=" & IIf(Bytes(9) = 1, "ON", "OFF")))

					Case Asc("F")
						' Byte 9 holds the forwarding kind. 0x10 posts OFF, and 0x11 posts the
						' destination decoded from byte 10 as ForwardState. Other kinds post
						' nothing.
						Select Case CInt(Bytes(9))

							Case &H10 'Cancel forwarding
								'No forwarding type or destination
								PostDeviceEvent("Update", sDevice, New dbValues("ForwardState=OFF"))

							Case &H11 'All calls forward
								sMessage = GetDevice(Bytes, 10, 4)
								PostDeviceEvent("Update", sDevice, New dbValues("ForwardState=" & sMessage))


							Case &H12  'Forward when busy
								'Bytes[10] - final destination
								'Bytes[11] - intermediate destination

							Case &H13
								'Bytes(10) - final destination
								'Bytes(11) - intermediate destination
							Case &H14  'Forward when no answer
						End Select

					Case Asc("X")
						'Hook-state report
						'Hook State protocol &H58'X'
						' b0      = on- or off-hook status change
						' b1      = b1 = 0, off-hook; b1 = 1, on-hook
						' b2      = b2 = 0, no connection change; b2 = 1, connection change
						' b3      = b3 = 0, no device change; b3 = 1, device change
						' b4      = b4 = 0, no mask; b4 = 1, masked device
						' b5      = b5 = 0, no caller ID data; b5 = 1, caller ID data
						' b6      = (reserved)
						' b7      = Telephone Line Operation state
						' b8 - 9  = Hours
						' b10- 11 = Minutes
						' b12- 13 = Seconds
						' b14 - 15 = External connection information (b14 = 0, external
						'            connection 0; b14 = 0, external connection
						'            1; b15 = 0, external connection 0; b15 = 1,
						'            external connection 1)
						'-------------------------------------------------------------------


					Case Asc("z")

						' Extension information/configuration

						sDialed = GetDevice(Bytes, 16, 4) 'Dialed number
						sMatch = GetText(Bytes, 21, 16)
						sMessage = GetText(Bytes, 123, 11) 'device label

						' Without a device number, the extension-info reply posts nothing.
						If Len(sDevice) = 0 Then
							Exit Sub
						End If

						' An all-uppercase label is passed through Proper; a mixed-case label is
						' kept as received.
						If sMessage = UCase(sMessage) Then sMessage = Proper(sMessage, False)
						Dim vals As New dbPacket("Values")
						vals.Value("Name") = sMessage
						' The extension-info reply carries message waiting at byte 11, DND at byte
						' 14 and an 11-byte label at byte 123. All three are posted together as
						' one UPDATE.
						vals.Value("MessageState") = IIf(Bytes(11) = 1, "ON", "OFF")
						vals.Value("DndState") = IIf(Bytes(14) = &H1, "ON", "OFF")
						PostDeviceEvent("UPDATE", sDevice, vals)
						sMessage = ""

					Case Asc("Z")

						'Bytes(10) = Message waiting status
						PostDeviceEvent("Update", sDevice, New dbValues("MessageState=" & IIf(Bytes(10) = 1, "ON", "OFF")))

					Case Else
						sDevice = sDevice

				End Select


			' These letters are call-progress reports. ProcessCall turns them into connection
			' events, and only that path maintains the Connections table.
			Case "c", "D", "E", "H", "h", "I", "N", "R", "S", "T", "V", "W", "q", "Y"

				' Process Switch connection commands
				ProcessCall(sDevice, sCmd, Bytes)

			Case "Z"
				iLen = GetInteger(Bytes, 7)
				sCmd = ZTrim(GetText(Bytes, 9, iLen))
				Exit Sub

			Case Else
				sCmd = sCmd

		End Select
		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ ProcessSamsung")
		Resume Next
	End Sub

	''' <summary>
	''' Reads the far party from byte 8 and maps the command letter to a state for each side. It
	''' then posts both through the five-argument PostConnectionEvent, except the transfer letters,
	''' which post their own events and return early.
	''' </summary>
	Sub ProcessCall(ByVal sDevice As String, ByVal sCmd As String, ByVal Bytes() As Byte)
		On Error GoTo ErrorHandler
		Dim sState As String = ""
		Dim sOtherDevice As String = sDevice
		Dim sOtherState As String = ""
		Dim Params As New dbPacket
		Dim iPos As Integer
		Dim sThirdDevice As String

		sOtherDevice = GetDevice(Bytes, 8, 4)

		Select Case sCmd

			Case "c" 'Phone is Ringing
				sState = "RINGING"

			Case "D"
				' The 'D' report holds the lengths of called number, called name, caller number
				' and caller name in bytes 16–19, with the values stored back to back from byte
				' 20. Lengths 3, 4, 2, 5 put CalledTel at 20–22, CalledName at 23–26, CallerTel at
				' 27–28 and CallerName at 29–33.
				sState = "RINGBACK"
				sOtherState = "RINGING"

				'Parameters for sending caller and called tels to UCB
				Params.Value("CalledTel") = GetDevice(Bytes, 20, Bytes(16))
				iPos += Bytes(16)
				Params.Value("CalledName") = GetText(Bytes, 20 + iPos, Bytes(17))
				iPos += Bytes(17)
				Params.Value("CallerTel") = GetDevice(Bytes, 20 + iPos, Bytes(18))
				iPos += Bytes(18)
				Params.Value("CallerName") = GetText(Bytes, 20 + iPos, Bytes(19))

			Case "E"
				sState = "CONNECTED"
				sOtherState = "CONNECTED"

			Case "F"
				Exit Sub

			Case "h"
				sState = "HELD"

			Case "H"
				' Byte 12 equal to 1 means a plain hold; any other value gives HELDXFER.
				If Bytes(12) = 1 Then
					sState = "HELD"
				Else
					sState = "HELDXFER"
				End If

			Case "I"
				sState = "DIALTONE"

			Case "N"
				sState = "CLEARED"
				' A cleared call also clears the far side, unless the far side is a trunk, which
				' keeps its own connection.
				If Not IsTrunk(sOtherDevice) Then sOtherState = "CLEARED"

			Case "R"
				sState = "CONNECTED"

			Case "S" 'Dialed digits sidebar
				' The UPDATE state makes PostConnectionEvent keep each connection's current State
				' and only add CalledTel. That number starts at byte 13, with its length in byte
				' 12.
				sState = "UPDATE"
				sOtherState = "UPDATE"

				Params.Value("CalledTel") = GetDevice(Bytes, 13, Bytes(12))

			Case "T", "V"
				' Transfer reports name a third party at byte 12. Legs are looked up in both
				' directions, e.g. "201-202" stored on 201 or "202-201" stored on 202. The first
				' leg's values are reused for the joined leg, with Id blanked.
				sThirdDevice = GetDevice(Bytes, 12, 4)

				'Monitored facility
				Dim myConnection As Connection = GetConnection(sDevice, sDevice & "-" & sOtherDevice)
				Dim otherConnection As Connection = GetConnection(sDevice, sDevice & "-" & sThirdDevice)

				If myConnection Is Nothing Then
					myConnection = GetConnection(sOtherDevice, sOtherDevice & "-" & sDevice)

				End If
				If otherConnection Is Nothing Then
					otherConnection = GetConnection(sThirdDevice, sThirdDevice & "-" & sDevice)
				End If

				If Not myConnection Is Nothing Then
					Params = myConnection.Clone("")
					Params.Value("Id") = ""
				End If

				sState = "CONNECTED"
				sOtherState = "CONNECTED"


				If Not otherConnection Is Nothing Then
					' If the third party's leg is still RINGBACK, the joined call is posted as
					' RINGBACK on one side and RINGING on the other, instead of CONNECTED on both.
					If UCase(otherConnection.Value("State")) = "RINGBACK" Then
						'The other connection is ringing; call state should be ringback
						sState = "RINGBACK"
						sOtherState = "RINGING"
					End If
				End If

				' 'T' clears both legs of sDevice and joins sOtherDevice to the third party. 'V'
				' clears the third party's leg to sDevice and joins the third party to
				' sOtherDevice.
				If sCmd = "T" Then
					PostConnectionEvent(sDevice, sOtherDevice, "CLEARED", "CLEARED", Params)
					PostConnectionEvent(sDevice, sThirdDevice, "CLEARED", "CLEARED", Params)
					PostConnectionEvent(sOtherDevice, sThirdDevice, sState, sOtherState, Params)
				Else
					PostConnectionEvent(sThirdDevice, sDevice, "CLEARED", "CLEARED", Params)
					PostConnectionEvent(sThirdDevice, sOtherDevice, sState, sOtherState, Params)
				End If
				Exit Sub

			Case "W" 'Contains text that might say DELIVERING or something similar.
				sState = "NETWORK"
				sOtherState = "NETWORK"

			Case "Y"
				sState = "DISCONNECTED"
				sOtherState = "DISCONNECTED"

				Params.Value("Cause") = "FAILED"

				' Uses the same layout as 'D' shifted by one byte: the lengths are in bytes 17–20
				' and the values start at byte 21.
				Params.Value("CalledTel") = GetDevice(Bytes, 21, Bytes(17))
				iPos += Bytes(17)
				Params.Value("CalledName") = GetText(Bytes, 21 + iPos, Bytes(18))
				iPos += Bytes(18)
				Params.Value("CallerTel") = GetDevice(Bytes, 21 + iPos, Bytes(19))
				iPos += Bytes(19)
				Params.Value("CallerName") = GetText(Bytes, 21 + iPos, Bytes(20))

			Case "q"

				'Query state for a connection from sDevice
				Exit Sub

			Case Else
				Exit Sub

		End Select

		PostConnectionEvent(sDevice, sOtherDevice, sState, sOtherState, Params)
		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ ProcessCall")
		Resume Next
	End Sub


	''' <summary>
	''' Posts one report as two connection events, one for each side, with ids of the form
	''' "device-other". A trunk side uses "trunk-" instead, and the trunk number is added as Call or
	''' Trunk. xVals itself is modified. Example: 201 in RINGBACK to 202 in RINGING gives "201-202"
	''' on 201 and "202-201" on 202; if 202 is a trunk, the second id becomes "202-".
	''' </summary>
	Public Sub PostConnectionEvent(ByVal sDevice As String, ByVal sOther As String, ByVal sState As String, ByVal sOtherState As String, ByVal xVals As dbPacket)
		On Error GoTo ErrorHandler
		Dim bDeviceIsTrunk As Boolean = IsTrunk(sDevice)
		Dim bOtherIsTrunk As Boolean = IsTrunk(sOther)


		If bOtherIsTrunk Then xVals.Value("Call") = sOther

		' PreviousConnection "device-" lets the four-argument overload rename an existing
		' "device-" record, such as a DIALTONE line, to the new id instead of creating a second
		' record.
		xVals.Value("PreviousConnection") = sDevice & "-"
		' If the device already has a connection in RINGBACK state, no second RINGBACK record is
		' posted; the other side is still posted.
		If sState = "RINGBACK" Then
			'Don't post ringback if a ringback connection already exists
			If Not GetConnection(sDevice, "#RINGBACK") Is Nothing Then GoTo NoOtherEvent
		End If

		'Post an event for the connection to sDevice
		PostConnectionEvent(sDevice, sDevice & "-" & IIf(bDeviceIsTrunk, "", sOther), sState, xVals)
NoOtherEvent:

		'For all calls, remove virtual connection unless it is to trunk or network
		If Len(sOther) > 0 And Not bDeviceIsTrunk Then
			' Next, any leftover "device-" record is cleared, unless the device is a trunk, since
			' a trunk's own id has that form.
			PostConnectionEvent(sDevice, sDevice & "-", "CLEARED", Nothing)
		End If

		' With no state given for the far side, only the device's side is posted.
		If Len(sOtherState) = 0 Then Exit Sub


		If bOtherIsTrunk Then xVals.Value("Trunk") = sOther

		xVals.Value("PreviousConnection") = sOther & "-"
		' Post an event for the connection to sOther
		PostConnectionEvent(sOther, sOther & "-" & IIf(bOtherIsTrunk, "", sDevice), sOtherState, xVals)
		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ PostConnectionEvent2")
		Resume Next
	End Sub

	''' <summary>
	''' Reads two bytes big-endian. For example, 01 02 gives 258, and FF FF gives 65535, the
	''' &amp;HFFFF end-of-directory count.
	''' </summary>
	Function GetInteger(ByVal Bytes() As Byte, ByVal iIndex As Integer) As Integer
		Return CInt(Bytes(iIndex)) * 256 + CInt(Bytes(iIndex + 1))
	End Function

	''' <summary>
	''' Each byte below 0x0F is written as its decimal value, so 02 00 01 FF gives "201". Decoding
	''' stops at the first byte of 0x0F or above, or after iMaxLen characters. Four 0x0F bytes at
	''' the very start give "VM".
	''' </summary>
	Function GetDevice(ByVal Bytes() As Byte, ByVal iIndex As Integer, Optional ByVal iMaxLen As Integer = 4) As String
		Dim sTmp As String = ""

		Do While iIndex <= UBound(Bytes)

			'If end of string marker, return
			If Bytes(iIndex) >= &HF Then
				'Quadruple 0x0F is VM string
				If Len(sTmp) Then
					Exit Do

				ElseIf Bytes(iIndex) = &HF AndAlso Bytes(iIndex + 1) = &HF AndAlso Bytes(iIndex + 2) = &HF AndAlso Bytes(iIndex + 3) = &HF Then
					Return "VM"

				Else
					Exit Do
				End If
			End If

			sTmp &= CStr(Bytes(iIndex))
			If Len(sTmp) >= iMaxLen Then Exit Do
			iIndex += 1
		Loop

		Return sTmp
	End Function


	''' <summary>
	''' Takes up to iLen bytes as characters, stopping early at the end of the array, then passes
	''' the text through ZTrim.
	''' </summary>
	Function GetText(ByVal Bytes() As Byte, ByVal iIndex As Integer, ByVal iLen As Integer) As String
		Dim sText As String = ""

		Do While iIndex <= UBound(Bytes) And iLen > 0
			sText &= ChrW(Bytes(iIndex))
			iIndex += 1
			iLen -= 1
		Loop

		Return ZTrim(sText)
	End Function

	''' <summary>
	''' Only directory entries of type TRUNK count. Unknown addresses, empty strings and TRUNKGROUP
	''' entries return False.
	''' </summary>
	Public Function IsTrunk(ByVal sDevice As String) As Boolean
		Dim Dev As SamsungDevice


		If Len(sDevice) = 0 Then Return False
		If Not Devices.TryGetValue(sDevice, Dev) Then Return False

		Return Dev.Type = "TRUNK"
	End Function

	''' <summary>
	''' Frame layout: length high, length low, 2, type, id high, id low, data. The length covers
	''' everything after the two length bytes. Example: type "F" with five data characters gives
	''' length 9 and the frame 0, 9, 2, "F", 255, 255 followed by the data. An id of -1 becomes
	''' &amp;HFFFF, and every caller here passes -1.
	''' </summary>
	Sub SendRequest(ByVal sType As String, ByVal iId As Integer, ByVal ParamArray sDatas() As String)
		On Error GoTo ErrorHandler
		Dim sData As String = ""
		Dim iLen As Integer
		Dim sPart As String

		For Each sPart In sDatas

			sData &= sPart
		Next

		iLen = Len(sData) + 4

		If iId = -1 Then iId = &HFFFF

		sData = ChrW(Int(iLen / 256)) & ChrW(iLen Mod 256) & Chr(2) & sType & ChrW(Int(iId / 256)) & ChrW(iId Mod 256) & sData


		' Send string to PBX interface
		SyncLock mrSend
			' The send lock keeps frames from concurrent commands from interleaving on the socket.
			m_Session.Send(sData)
		End SyncLock

		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ SendRequest")
		Resume Next
	End Sub

	'USED BY THE SAMSUNG PRIVATE PROTOCOL
	Function EncodeHex(ByVal sHex As String) As String
		' Each space-separated hex pair becomes one character with that code. For example, "00 7a
		' 00" gives three characters with codes 0, 0x7A and 0.
		On Error GoTo ErrorHandler
		Dim aParts() As String, sPart As String

		aParts = sHex.Split(" ")
		sHex = ""
		For Each sPart In aParts
			sHex &= ChrW(CInt("&h" & sPart))
		Next

		Return sHex
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ EncodeHex")
		Resume Next
	End Function

	''' <summary>
	''' Each character becomes the character whose code equals its digit, so Val turns non-digits
	''' such as * or # into 0. The result is cut or padded with ÿ (code 255) to exactly four
	''' characters: "201" gives codes 2, 0, 1, 255.
	''' </summary>
	Function EncodeDevice(ByVal sDevice As String) As String
		On Error GoTo ErrorHandler
		Dim sBuf As String = ""

		Do While Len(sDevice)
			sBuf &= ChrW(CInt(Val(Left(sDevice, 1))))
			sDevice = Mid(sDevice, 2)
		Loop

		Return Left(sBuf & "ÿÿÿÿ", 4)
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ EncodeDevice")
		Resume Next
	End Function

	''' <summary>
	''' Splits "device-handle" at the first "-"; a value with no "-" has an empty handle. The device
	''' digits are encoded, padded with two ÿ, cut to four and followed by a zero byte, and
	''' bDeviceOnly returns just that prefix. Otherwise the handle digits follow, padded with two ÿ
	''' and cut to nine: "201-12" gives codes 2, 0, 1, 255, 0, 1, 2, 255, 255.
	''' </summary>
	Function EncodeConnection(ByVal sConn As String, Optional ByVal bDeviceOnly As Boolean = False) As String
		On Error GoTo ErrorHandler
		Dim sDev, sHdle As String
		Dim sBuf As String = ""

		sDev = Left(sConn, InStr(sConn & "-", "-") - 1)
		sHdle = Mid(sConn, InStr(sConn & "-", "-") + 1)

		Do While Len(sDev)
			sBuf &= ChrW(CInt(Val(Left(sDev, 1))))
			sDev = Mid(sDev, 2)
		Loop

		sBuf = Left(sBuf & "ÿÿ", 4) & Chr(0)
		If bDeviceOnly Then Return sBuf

		Do While Len(sHdle)
			sBuf &= ChrW(CInt(Val(Left(sHdle, 1))))
			sHdle = Mid(sHdle, 2)
		Loop

		sBuf = Left(sBuf & "ÿÿ", 9)
		Return sBuf
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ EncodeConnection")
		Resume Next
	End Function

	''' <summary>
	''' Raised by RaisePoolEvent or RaiseDelayEvent with a packet that carries Event, Entity and
	''' EventNo, often on a thread-pool thread.
	''' </summary>
	Public Event EquipmentEvent(ByVal xPacket As dbPacket) Implements IEquipment.EquipmentEvent

	''' <summary>
	''' The text goes to DiagnosticsOutput at any debug level above 0, and to the "All" log from
	''' level 3. It is then posted as an Information event.
	''' </summary>
	Public Sub PostEquipmentInformation(ByVal sText As String)
		On Error GoTo ErrorHandler
		Dim xInfo As New dbPacket
		xInfo.Value("Values\Text") = sText

		If m_Debug > 0 Then DiagnosticsOutput(sText, "", "", "")

		DebugOutput("All", "Info: " & sText)
		PostEquipmentEvent("Information", xInfo)
		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ PostEquipmentInformation")
		Resume Next
	End Sub

	''' <summary>
	''' Errors are marked Translate=1 and logged under "Error".
	''' </summary>
	Public Sub PostEquipmentError(ByVal sText As String)
		On Error GoTo ErrorHandler
		Dim xInfo As New dbPacket
		xInfo.Value("Values\Text") = sText
		xInfo.Value("Translate") = "1"
		DebugOutput("Error", sText)
		PostEquipmentEvent("Error", xInfo)
		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ PostEquipmentError")
		Resume Next
	End Sub

	Sub PostEquipmentState(ByVal sState As String)
		On Error GoTo ErrorHandler
		Dim vFields As New dbPacket

		vFields.Value("Values\State") = sState
		DebugOutput("All", "State: " & sState)
		PostEquipmentEvent("Update", vFields)
		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ PostEquipmentState")
		Resume Next
	End Sub

	''' <summary>
	''' Works on a clone of Vars and stamps EventNo, Event and Entity EQUIPMENT. The event is always
	''' queued to the thread pool, so the order between queued events is up to the pool.
	''' </summary>
	Public Sub PostEquipmentEvent(ByVal sEvent As String, Optional ByVal Vars As dbPacket = Nothing)
		On Error GoTo ErrorHandler

		If Vars Is Nothing Then Vars = New dbPacket Else Vars = Vars.Clone("")

		EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
		Vars.Value("EventNo") = EventNo

		Vars.Value("Event") = sEvent
		Vars.Value("Entity") = "EQUIPMENT"

		DebugOutput("Event", sEvent & ": " & Vars.OuterXml)
		ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ PostEquipmentEvent")
		Resume Next
	End Sub

	''' <summary>
	''' Unlike PostEquipmentEvent, this writes EventNo, Event, Entity DEVICE and Device directly
	''' into the caller's Vars. An empty device posts nothing.
	''' </summary>
	Public Sub PostDeviceEvent(ByVal sEvent As String, ByVal sDevice As String, Optional ByVal Vars As dbPacket = Nothing)
		On Error GoTo ErrorHandler

		If Vars Is Nothing Then Vars = New dbPacket
		If Len(sDevice) = 0 Then Exit Sub

		EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
		Vars.Value("EventNo") = EventNo

		Vars.Value("Event") = sEvent
		Vars.Value("Entity") = "DEVICE"
		Vars.Value("Device") = sDevice

		DebugOutput(sDevice, sEvent & ": " & Vars.OuterXml)
		ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ PostDeviceEvent")
		Resume Next
	End Sub

	''' <summary>
	''' Finds or creates the Connections record for ConnId, applies the state change and raises one
	''' CONNECTION event. Lookup tries an exact Id first, then renames the record named by
	''' PreviousConnection (an id, or "#STATE" for the device's record in that state), and notes the
	''' first free slot. A missing record is created unless _NoCreate is set, or unless the state is
	''' UPDATE with no PreviousConnection.
	''' </summary>
	Public Sub PostConnectionEvent(ByVal sDevice As String, ByVal ConnId As String, ByVal sState As String, Optional ByVal Vars As dbPacket = Nothing)
		On Error GoTo ErrorHandler
		Dim Seq As Integer
		Dim iEvts As Integer
		Dim sDialed As String


		If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Exit Sub

		'Fill tbParams if it has not been created before
		If Vars Is Nothing OrElse Not Vars.Valid Then
			Vars = New dbPacket
		Else
			Vars = Vars.Clone("")
		End If

		'Serves as compatibility for sState of "Delta"/"New" = "Update"
		'Serves as compatbility for sState of "Changed" = "Update" with the "changed" packet
		If UCase(sState) = "CLEARED" Then
			' CLEARED becomes a Remove event, and "_X" becomes a Private event with Private\State
			' X. Every other state becomes an Update event, with State set unless the state is
			' "UPDATE".
			Vars.Value("Event") = "Remove"

		ElseIf Left(sState, 1) = "_" Then
			Vars.Value("Event") = "Private"
			Vars.Value("Private\State") = Mid(sState, 2)
		Else
			Vars.Value("Event") = "Update"
			If UCase(sState) <> "UPDATE" Then Vars.Value("State") = sState
		End If

		Vars.Value("Device") = sDevice

		Dim oldConnId As String = Vars.Value("PreviousConnection")

		' Search conn entry in array
		If Len(ConnId) > 0 Then
			iEvts = 0

			For Seq = 1 To UBound(Connections)
				If Connections(Seq).Id = ConnId Then Exit For

				If Len(oldConnId) > 0 Then
					' A record matching the previous id, or a "#STATE" match on device and state,
					' is renamed to ConnId. The search then ends with Seq pointing at that record.
					If Connections(Seq).Id = oldConnId Then

					ElseIf Left(oldConnId, 1) = "#" Then
						If Connections(Seq).Value("Device") = sDevice _
							AndAlso Connections(Seq).Value("State") = Mid(oldConnId, 2) Then
						Else
							GoTo NoMatchByHdle
						End If
					Else
						GoTo NoMatchByHdle
					End If

					Connections(Seq).Value("Id") = ConnId
					Exit For
				End If


NoMatchByHdle:
				' Look for a cleared connection (no entry)
				If UCase(sState) = "CLEARED" Then

					' Search for all connections to specified device
					If ConnId = "*" And Len(Connections(Seq).Id) > 0 Then
						' With ConnId "*", each live record of the device is cleared by a
						' recursive call; sDevice "*" clears every device. iEvts -1 then ends the
						' call after the loop.
						If sDevice = "*" Or Connections(Seq).Value("Device") = sDevice Then
							PostConnectionEvent(Connections(Seq).Value("Device"), Connections(Seq).Id, "CLEARED")

							iEvts = -1
						End If
					End If
				End If

				' iEvts keeps the first free slot, which is reused below before the array is
				' grown.
				If iEvts = 0 AndAlso Len(Connections(Seq).Id) = 0 Then iEvts = Seq
			Next

			' Base on attribute "NoCreate" to determine whether to add a new connection
			'   entry or not.
			If iEvts = -1 Then Exit Sub

			'NEW CONNID
			If Seq > UBound(Connections) Then

				If IsTrue(Vars.Value("_NoCreate")) Then Exit Sub
				' UPDATE cannot create a record without a previous id. When one is given, the new
				' record is posted as CREATED.
				If UCase(sState) = "UPDATE" Then
					If Len(oldConnId) = 0 Then Exit Sub
					sState = "CREATED"
				End If

				If iEvts > 0 Then
					Seq = iEvts
				Else
					ReDim Preserve Connections(Seq)
					Connections(Seq) = New Connection
				End If

				Connections(Seq).Value("DynamicId") = Vars.Value("DynamicId")
				Connections(Seq).Value("Id") = ConnId
				Connections(Seq).Value("Start") = Now
				Connections(Seq).Value("Device") = sDevice

				Connections(Seq).Created = Now

			End If
		End If

		' A HIDDEN record ignores every state except CLEARED.
		If sState <> "CLEARED" AndAlso Connections(Seq).Value("State") = "HIDDEN" Then Exit Sub


		' Dialed digits are appended to DialedDigits unless the call is already CONNECTED; Force
		' overrides that. No event is raised here; SendDialedDigit posts the digits after a
		' 3-second pause.
		If UCase(sState) = "DIALEDDIGIT" Then   ' Dialed digit

			'----- MULTI-DIGIT BUG AND FORCED DIGIT UPDATE FIXES
			If IsTrue(Vars.Value("Force")) Or UCase(Connections(Seq).Value("State")) <> "CONNECTED" Then
				Connections(Seq).Value("DialedDigits") = Connections(Seq).Value("DialedDigits") & Vars.Value("Digit")
				Connections(Seq).Value("_DigitXfer") = "1"
			End If

			ThreadPool.QueueUserWorkItem(AddressOf SendDialedDigit, Connections(Seq))
			Exit Sub

		ElseIf UCase(sState) = "ACTIVE" Then
			' Find any other connected device and change into "HELDXFER" and send event
			sState = "UPDATE"
			' ACTIVE is posted as UPDATE. The device's other CONNECTED records move to HELDXFER,
			' and if this record was HELD or HELDXFER, the outgoing State is set to CONNECTED.
			Vars.Value("State") = sState

			For Each conn As Connection In Connections
				If conn Is Nothing Then Continue For

				If conn.Value("Device") = sDevice And conn.Value("State") = "CONNECTED" And conn.Id <> ConnId Then
					PostConnectionEvent(sDevice, conn.Id, "HELDXFER")

				ElseIf conn.Value("Device") = sDevice _
					And (conn.Value("State") = "HELD" Or conn.Value("State") = "HELDXFER") _
					And conn.Id = ConnId Then

					Vars.Value("State") = "CONNECTED"
				End If
			Next

		ElseIf UCase(sState) = "CONNECTED" Then
			' Send dialed digits already dialed prior to connection
			sDialed = Connections(Seq).Value("DialedDigits")
			' Digits collected before the call connected are sent once as CalledTel, then cleared
			' from the record.
			If Len(sDialed) > 0 Then
				Vars.Value("CalledTel") = sDialed
				Connections(Seq).Value("DialedDigits") = ""
			End If

		End If

		' Id is blanked in Vars, and Device and DynamicId are set from the record before the
		' merge.
		Vars.Value("Id") = ""
		Vars.Value("Device") = sDevice
		Vars.Value("DynamicId") = Connections(Seq).Value("DynamicId")

		' Merge parameters with existing data
		Connections(Seq).Merge(Vars, False)

		' A real state is stored on the record. For UPDATE or an empty state, the event instead
		' carries the record's current State, so every event has one.
		If Len(sState) > 0 And UCase(sState) <> "UPDATE" Then
			Connections(Seq).Value("State") = sState
		Else
			Vars.Value("State") = Connections(Seq).Value("State")
		End If

		If UCase(sState) = "CLEARED" Then
			' The cleared slot becomes an empty Connection with a blank Id. GetConnection skips
			' such slots, and the search above reuses them.
			Connections(Seq) = New Connection


		ElseIf UCase(sState) = "HIDDEN" Then
			' HIDDEN keeps the record but tells listeners to remove it.
			Vars.Value("Event") = "Remove"
		End If

		EventNo = IIf(EventNo = 100000, 1, EventNo + 1)

		Vars.Value("EventNo") = EventNo

		Vars.Value("Entity") = "CONNECTION"
		Vars.Value("Connection") = ConnId

		' From debug level 5, each connection gets its own log file, with / : * < > in the id
		' replaced by _. For example, "201-202" logs to "Conn201-202.txt".
		If m_Debug > 4 And ConnId <> "*" Then
			My.Computer.FileSystem.WriteAllText(m_DebugDir & "Conn" _
			 & Replace(Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_"), "*", "_"), "<", "_"), ">", "_") & ".txt", _
			 Now.ToLongTimeString & "." & Now.Millisecond & ": " & Vars.OuterXml & vbCrLf, True)
		End If

		' DontSend updates the stored record but raises no event.
		If IsTrue(Vars.Value("DontSend")) Then Exit Sub

		' A positive Delay, in milliseconds, goes through RaiseDelayEvent on a pool thread.
		' Otherwise the event is raised synchronously on the caller's thread, unless m_EventPool
		' is set.
		If Val(Vars.Value("Delay")) > 0 Then
			ThreadPool.QueueUserWorkItem(AddressOf RaiseDelayEvent, Vars)
			Exit Sub
		ElseIf m_EventPool Then
			ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
			Exit Sub
		Else
			RaisePoolEvent(Vars)
		End If

		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ PostConnectionEvent")
		Resume Next
	End Sub

	''' <summary>
	''' Considers only live records of sDevice, meaning those with a non-empty Id. "#STATE" returns
	''' the first record in that State, e.g. "#RINGBACK", unless sDevice itself starts with "#", in
	''' which case ConnId is matched literally. Returns Nothing when nothing matches.
	''' </summary>
	Public Function GetConnection(ByVal sDevice As String, ByVal ConnId As String) As Connection
		On Error GoTo ErrorHandler
		Dim Seq As Integer


		If Len(sDevice) = 0 OrElse Len(ConnId) = 0 Then Return Nothing

		For Seq = 1 To UBound(Connections)
			If Connections(Seq) Is Nothing OrElse Len(Connections(Seq).Id) = 0 Then Continue For

			If Connections(Seq).Value("Device") <> sDevice Then Continue For

			' Search for any connection with requested state
			If Left(ConnId, 1) = "#" AndAlso Left(sDevice, 1) <> "#" Then
				If Connections(Seq).Value("State") = Mid(ConnId, 2) Then Return Connections(Seq)

			Else
				' Otherwise look for standard hDevice 'handle' lookup
				If Connections(Seq).Id = ConnId Then Return Connections(Seq)
			End If
		Next

		Return Nothing
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ GetConnection")
		Resume Next
	End Function

	''' <summary>
	''' Compares the numeric prefix of each Id with hDevice, because Val stops at the first
	''' non-digit: Id "12-5" matches handle 12. A zero handle returns Nothing.
	''' </summary>
	Public Function GetConnection(ByVal sDevice As String, ByVal hDevice As UInt32) As Connection
		On Error GoTo ErrorHandler
		Dim Seq As Integer


		If Len(sDevice) = 0 OrElse hDevice = 0 Then Return Nothing

		For Seq = 1 To UBound(Connections)
			If Connections(Seq) Is Nothing OrElse Len(Connections(Seq).Id) = 0 Then Continue For

			If Connections(Seq).Value("Device") <> sDevice Then Continue For

			If Val(Connections(Seq).Id & "") = hDevice Then Return Connections(Seq)
		Next

		Return Nothing
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ GetConnection")
		Resume Next
	End Function

	''' <summary>
	''' Serves both as a ThreadPool callback and as a direct call, so handlers run on whichever
	''' thread invokes it.
	''' </summary>
	Public Sub RaisePoolEvent(ByVal state As Object)
		On Error GoTo ErrorHandler
		Dim Packet As dbPacket = CType(state, dbPacket)

		RaiseEvent EquipmentEvent(Packet)
		Exit Sub
ErrorHandler:
		DealError(Err.Description & "  @  RaisePoolEvent")
		Resume Next
	End Sub

	''' <summary>
	''' Blocks its pool thread for Delay milliseconds before raising the event.
	''' </summary>
	Public Sub RaiseDelayEvent(ByVal state As Object)
		On Error GoTo ErrorHandler
		Dim Packet As dbPacket = CType(state, dbPacket)

		System.Threading.Thread.Sleep(Packet.Value("Delay"))

		RaiseEvent EquipmentEvent(Packet)

		Exit Sub
ErrorHandler:
		DealError(Err.Description & "  @  RaiseDelayEvent")
		Resume Next
	End Sub

	''' <summary>
	''' Waits Delay milliseconds in the same way, then runs the packet through ConnectionCommand on
	''' that pool thread.
	''' </summary>
	Public Sub RaiseDelayCommand(ByVal state As Object)
		On Error GoTo ErrorHandler
		Dim Packet As dbPacket = CType(state, dbPacket)

		System.Threading.Thread.Sleep(Packet.Value("Delay"))
		ConnectionCommand(Packet)
		Exit Sub
ErrorHandler:
		DealError(Err.Description & "  @  RaiseDelayCommand")
		Resume Next
	End Sub

	''' <summary>
	''' Each queued call takes a snapshot of DialedDigits and waits 3 s on an event nothing sets. It
	''' posts CalledTel, with the record's State, only if the call has not connected and no digit
	''' was added in the meantime. Example: "5" then "55" within 3 s: the first worker sees length 2
	''' against 1 and exits, and the second posts "55".
	''' </summary>
	Public Sub SendDialedDigit(ByVal state As Object)
		On Error GoTo ErrorHandler
		Dim Connection As Connection = CType(state, Connection)
		Dim Digit As String = Connection.Value("DialedDigits")

		If Len(Digit) = 0 Then Exit Sub

		Dim MRE As New Threading.ManualResetEvent(False)

		MRE.WaitOne(3000, False)

		If UCase(Connection.Value("Values\State")) = "CONNECTED" Then Exit Sub

		'---In case more digits were added to the connection during wait
		If Len(Digit) <> Len(Connection.Value("DialedDigits")) Then Exit Sub

		PostConnectionEvent(Connection.Value("Device"), Connection.Id, Connection.Value("State"), New dbValues("CalledTel=" & Digit))
		Exit Sub
ErrorHandler:
		DealError(Err.Description & "  @  SendDialedDigit")
		Resume Next
	End Sub

	''' <summary>
	''' Keeps 0–9, * and #. With AllowSpace, it also keeps . ( ) + when the next non-space character
	''' is a digit, and collapses runs of spaces to one, never leading. "(12) 34" stays "(12) 34"
	''' with AllowSpace and becomes "1234" without.
	''' </summary>
	Protected Function DigitsOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
		On Error GoTo ErrorHandler
		Dim sBuf As String = ""

		Do While Len(Txt)
			If InStr("0123456789*#", Left$(Txt, 1)) Then sBuf &= Left$(Txt, 1)
			If AllowSpace And InStr(".()+", Left$(Txt, 1)) And _
				InStr("0123456789", Left$(Trim(Mid$(Txt, 2, 10)) & "x", 1)) > 0 Then
				sBuf &= Left$(Txt, 1)
			End If

			If AllowSpace And Left$(Txt, 1) = " " And Right$(" " & sBuf, 1) <> " " Then sBuf &= " "
			Txt = Mid$(Txt, 2)
		Loop

		Return sBuf
		Exit Function
ErrorHandler:
		DealError(Err.Description & "  @  basGlobal.DigitsOnly")
		Resume Next
	End Function

	''' <summary>
	''' Keeps letters of either case, since vbTextCompare ignores case. With AllowSpace, runs of
	''' spaces collapse to one: "a1  b" becomes "a b".
	''' </summary>
	Protected Function AlphaOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
		On Error GoTo ErrorHandler
		Dim sBuf As String = ""

		' Strip non alpha digits
		Do While Len(Txt) > 0
			If InStr("abcdefghijklmnopqrstuvwxyz", Left$(Txt, 1), vbTextCompare) Then _
				sBuf = sBuf & Left$(Txt, 1)
			If AllowSpace And Left$(Txt, 1) = " " And Right$(" " & sBuf, 1) <> " " Then sBuf = sBuf & " "
			Txt = Mid$(Txt, 2)
		Loop

		Return sBuf
		Exit Function
ErrorHandler:
		DealError(Err.Description & "  @  basGlobal.AlphaOnly")
		Resume Next
	End Function

	''' <summary>
	''' When idle, the first call sets MonitorWait and returns False, so the caller goes ahead.
	''' While waiting, later calls are queued and return True. "#Next" pops the oldest entry into
	''' sDevice and sClassType and returns False, or clears MonitorWait and returns True once the
	''' queue is empty. From "201,EXT;202,EXT;" it pops "201" and "EXT", leaving "202,EXT;".
	''' </summary>
	Public Function MonitorWaitCheck(ByRef sDevice As String, ByRef sClassType As String) As Boolean
		On Error GoTo ErrorHandler
		'Sets MonitorWait to true if it is false and builds a todo string
		'  that will contain all of the extensions that will monitored. This way
		'  only one context will be created with all of the extensions added to the
		'  context once.  Many extensions should use the same context.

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
			MonitorTodo = MonitorTodo & sDevice & "," & sClassType & ";"
			Return True
		End If
		MonitorWait = True
		Return False
		Exit Function
ErrorHandler:
		DealError(Err.Description & " @ Equipment.MonitorWaitCheck")
		Resume Next
	End Function

	''' <summary>
	''' Follows the same queue protocol as MonitorWaitCheck, with "device;" entries and no class
	''' type.
	''' </summary>
	Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean
		On Error GoTo eh
		'Sets SnapshotWait to true if it is false and builds a todo string
		'  that will contain all of the extensions that will monitored. This way
		'  only one context will be created with all of the extensions added to the
		'  context once.  Many extensions should use the same context.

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
		Exit Function
eh:
		DealError(Err.Description & " @ Equipment.SnapshotWaitCheck")
		Resume Next
	End Function

	''' <summary>
	''' Logs only from debug level 3. The file is "Dev" plus the device, with / changed to _, * to -
	''' and @ to _, so "All" gives "DevAll.txt" in m_DebugDir. A file over 10,000,000 bytes is
	''' deleted, then the line is appended.
	''' </summary>
	Public Sub DebugOutput(ByVal sDevice As String, ByVal sText As String)
		On Error GoTo ErrorHandler
		If m_Debug < 3 Then Exit Sub

		'---- Do not get caught in exception loops
		On Error Resume Next

		' From here on, On Error Resume Next replaces the handler, so logging failures are ignored
		' instead of being passed to DealError.
		Dim sFile As String
		sFile = m_DebugDir & "Dev" & Replace(Replace(sDevice, "/", "_"), "*", "-") & ".txt"
		sFile = Replace(sFile, "@", "_")

		'Delete file if it is greater than 10 MB
		If System.IO.File.Exists(sFile) Then
			If FileLen(sFile) > 10000000 Then Kill(sFile)
		End If


		My.Computer.FileSystem.WriteAllText(sFile, Now.ToString & "  " & sText & vbCrLf, True)
		Exit Sub
ErrorHandler:
		DealError(Err.Description & " @ Equipment.DebugOutput")
		Resume Next
	End Sub

	''' <summary>
	''' Setting any level points m_DebugDir at "Log\" under the application folder and creates that
	''' folder. Until then m_DebugDir is empty, and log files land relative to the current
	''' directory.
	''' </summary>
	Public Property DebugMode As Integer Implements IEquipment.DebugMode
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
