' Simulates a telephone system for a client host, keeping every live call leg as a Connection
' record in the Connections array and reporting changes as EquipmentEvent packets. Host commands
' such as ConnectionCommand, FeatureCommand and AgentCommand turn requests into state steps
' through ConnectionEvent and LinkedConnectionEvent. Those steps all end in PostConnectionEvent,
' which creates, updates or frees a slot and then raises the event. Device and equipment events go
' out through the thread pool instead. Only devices registered by Monitor take part in call
' events. Once Connect has read the settings stored by Initialize, a one-second timer moves calls
' on by itself and can also generate random calls.
Imports UCClient
Imports System.Threading

Public Class Equipment
    Implements UCClient.Interfaces.IEquipment

	''' <summary>
	''' Slot 0 is never filled; lookups run from index 1. A cleared leg is replaced by an empty
	''' Connection whose Id is blank, and later legs reuse that slot before the array grows.
	''' </summary>
	Public Connections(0) As Connection
	''' <summary>
	''' Sequence number stamped on every outgoing packet. It counts up to 100000 and then restarts
	''' at 1.
	''' </summary>
	Private EventNo As Integer = 0
	Protected m_Id As String = ""

	Public m_Debug As Integer = 0
	Public m_DebugDir As String = ""
	Friend m_Config As New dbPacket

	''' <summary>
	''' Queue state used by MonitorWaitCheck: while the flag is True, further requests are parked in
	''' MonitorTodo as "device,class;" entries.
	''' </summary>
	Private MonitorWait As Boolean = False
	Private MonitorTodo As String = ""
	Private SnapshotWait As Boolean = False
	Private SnapshotTodo As String = ""
	Private m_Disconnect As Boolean = False
	''' <summary>
	''' Never set elsewhere in this class, so connection events without a Delay are raised on the
	''' calling thread.
	''' </summary>
	Private m_EventPool As Boolean = False

	Public Event EquipmentEvent(ByVal Vars As dbPacket) Implements Interfaces.IEquipment.EquipmentEvent

	' Interface Variable
	Private m_Auto As Boolean
	Private m_AutoExts As String = "*"
	Private m_Numbers() As String
	Private m_Step As Integer = 10
	''' <summary>
	''' Registry of monitored devices in the form "(201)(202)". Membership is always tested with the
	''' brackets included, so "20" does not match "201".
	''' </summary>
	Private Monitors As String = ""
	Private m_Devices As Entities

	''' <summary>
	''' Sends the text to DiagnosticsOutput when any debug level is set, and to the "All" log file
	''' through DebugOutput, which writes only at level 3 or above.
	''' </summary>
	Public Sub PostEquipmentInformation(ByVal sText As String)
		On Error GoTo MyError


		Dim Vars As New dbPacket
		Vars.value("Values\Text") = sText
		If m_Debug > 0 Then DiagnosticsOutput(sText, "", "", "")
		DebugOutput("All", "Info: " & sText)
		PostEquipmentEvent("Information", Vars)
		Exit Sub

MyError:
		DealError(Err.Description & " @ PostEquipmentInformation")
		Resume Next
	End Sub

	''' <summary>
	''' The Translate flag travels in the packet to the event receiver; this class does not read it.
	''' </summary>
	Public Sub PostEquipmentError(ByVal sText As String)
		On Error GoTo MyError

		Dim Vars As New dbPacket
		Vars.value("Values\Text") = sText
		Vars.value("Translate") = "1"
		DebugOutput("Error", sText)
		PostEquipmentEvent("Error", Vars)
		Exit Sub

MyError:
		DealError(Err.Description & " @ PostEquipmentError")
		Resume Next
	End Sub

	Public Sub PostEquipmentState(ByVal sState As String)
		On Error GoTo MyError

		Dim Vars As New dbPacket
		Vars.value("Values\State") = sState
		DebugOutput("All", "State: " & sState)
		PostEquipmentEvent("Update", Vars)
		Exit Sub

MyError:
		DealError(Err.Description & " @ PostEquipmentState")
		Resume Next
	End Sub

	''' <summary>
	''' Stamps EventNo, Event and Entity onto the packet returned by Clone rather than the caller's
	''' object, then raises the event on a thread-pool thread. The ThreadPool does not guarantee the
	''' order in which queued events are raised.
	''' </summary>
	Public Sub PostEquipmentEvent(ByVal sEvent As String, Optional ByVal Vars As dbPacket = Nothing)
		On Error GoTo MyError

		If Vars Is Nothing Then
			Vars = New dbPacket
		Else
			Vars = Vars.Clone("")
		End If

		' Wrap example: 99999 becomes 100000, and the next call returns 1.
		EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
		Vars.value("EventNo") = EventNo
		Vars.value("Event") = sEvent
		Vars.value("Entity") = "EQUIPMENT"

		DebugOutput("Event", sEvent & ": " & Vars.OuterXml)

		ThreadPool.QueueUserWorkItem(AddressOf Me.RaisePoolEvent, Vars)

		Exit Sub

MyError:
		DealError(Err.Description & " @ PostEquipmentEvent")
		Resume Next
	End Sub

	''' <summary>
	''' Unlike PostEquipmentEvent, the caller's packet is stamped and queued as it is. Each caller
	''' here therefore passes a freshly built packet. An empty device name drops the event.
	''' </summary>
	Public Sub PostDeviceEvent(ByVal sEvent As String, ByVal sDevice As String, Optional ByVal Vars As dbPacket = Nothing)
		On Error GoTo MyError


		If Vars Is Nothing Then Vars = New dbPacket
		If Len(sDevice) = 0 Then Exit Sub

		EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
		Vars.value("EventNo") = EventNo
		Vars.value("Event") = sEvent
		Vars.value("Entity") = "DEVICE"
		Vars.value("Device") = sDevice

		DebugOutput(sDevice, sEvent & ": " & Vars.OuterXml)
		ThreadPool.QueueUserWorkItem(AddressOf Me.RaisePoolEvent, Vars)
		Exit Sub

MyError:
		DealError(Err.Description & " @ PostDeviceEvent")
		Resume Next
	End Sub

	''' <summary>
	''' Central state machine for call legs. It finds or creates the slot for ConnId, applies the
	''' state rules, merges the packet into the record and raises a CONNECTION event. A state of
	''' "CLEARED" frees the slot, and a leading underscore marks a private state that is reported
	''' without changing the stored State.
	''' </summary>
	Public Sub PostConnectionEvent(ByVal sDevice As String, ByVal ConnId As String, ByVal sState As String, Optional ByVal Vars As dbPacket = Nothing)
		On Error GoTo MyError

		Dim x As Integer, y As Integer, bNeedsEvent As Boolean, bDoneConf As Boolean
		If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Exit Sub

		' The packet is cloned so that the keys set below do not alter the object the caller still
		' holds.
		If Vars Is Nothing OrElse Vars.Valid = False Then
			Vars = New dbPacket
		Else
			Vars = Vars.Clone("")
		End If
		If UCase(sState) = "CLEARED" Then
			Vars.value("Event") = "Remove"
		ElseIf Left(sState, 1) = "_" Then
			Vars.value("Event") = "Private"
			Vars.value("Private\State") = Mid(sState, 2)
		Else
			Vars.value("Event") = "Update"
			If UCase(sState) <> "UPDATE" Then Vars.value("State") = sState
		End If


		Vars.value("Device") = sDevice

		Dim Conn As Connection, FromConn As String, ToDevice As String, ToConn As String, TransConn As String, HidConn As String, HidState As String
		' PreviousConnection lets a new Id take over an existing leg. Either it names the old Id,
		' or it has the form "#STATE", which adopts the first leg on this device in that state.
		HidConn = CType(Vars.value("PreviousConnection"), String)

		If Len(ConnId) > 0 Then

			y = 0
			' The loop ends either on a match, with x at that slot, or past the end, with x =
			' UBound + 1. After the loop, x therefore marks "found" or "not found". Meanwhile y
			' records the first empty slot seen before a match.
			For x = 1 To UBound(Connections)
				If Connections(x).Id = ConnId Then '** Already exists
					Exit For
				ElseIf Len(HidConn) > 0 Then
					' Skips the rename unless this slot's Id equals PreviousConnection, or
					' PreviousConnection is "#STATE" and both the device and state match. When the
					' rename happens, the slot keeps its history under the new Id.
					If Connections(x).Id <> HidConn AndAlso (Left(HidConn, 1) <> "#" OrElse (Connections(x).value("Device") <> sDevice OrElse Connections(x).value("State") <> Mid(HidConn, 2))) Then GoTo NextX
					Connections(x).value("Id") = ConnId
					Exit For
				End If
NextX:
				' Wildcard clear: a ConnId of "*" clears every leg with an Id on sDevice, or on
				' all devices when sDevice is also "*". Each leg is cleared by a recursive call,
				' and y = -1 makes this outer call stop afterwards without raising an event of its
				' own.
				If UCase(sState) = "CLEARED" Then
					If ConnId = "*" And Len(Connections(x).Id) > 0 Then
						If sDevice = "*" Or Connections(x).value("Device") = sDevice Then
							PostConnectionEvent(Connections(x).value("Device"), Connections(x).Id, "CLEARED")
							y = -1
						End If
					End If
				End If
				If y = 0 AndAlso Len(Connections(x).Id) = 0 Then
					y = x
				End If
			Next

			' Wildcard clear already done by the recursive calls; nothing is left to report for
			' "*".
			If y = -1 Then Exit Sub

			' Not found. Plain updates never create a leg unless a PreviousConnection is given,
			' and in that case the state is reported as CREATED. _NoCreate suppresses creation
			' entirely.
			If x > UBound(Connections) Then '** Not Found
				If IsTrue(Vars.value("_NoCreate")) Then Exit Sub
				If UCase(sState) = "UPDATE" Then
					If Len(HidConn) = 0 Then Exit Sub
					sState = "CREATED"
				End If
				' Reuses the first empty slot if one was seen. Otherwise x is already UBound + 1,
				' so ReDim Preserve grows the array by exactly one.
				If y > 0 Then
					x = y
				Else
					ReDim Preserve Connections(x)
					Connections(x) = New Connection
				End If
				Connections(x).value("DynamicId") = Vars.value("DynamicId")
				Connections(x).value("Id") = ConnId
				Connections(x).value("Start") = Now
				Connections(x).value("Device") = sDevice

				Connections(x).Created = Now
			End If
		End If

		' A HIDDEN leg ignores everything except CLEARED. The comparison here is case-sensitive,
		' unlike the UCase tests around it.
		If sState <> "CLEARED" AndAlso Connections(x).value("State") = "HIDDEN" Then Exit Sub

		' Digits are only collected while the leg is not CONNECTED, unless Force is set. No event
		' is raised here; SendDialedDigit reports the collected digits after a pause.
		If UCase(sState) = "DIALEDDIGIT" Then
			If IsTrue(Vars.value("Force")) Or UCase(Connections(x).value("State")) <> "CONNECTED" Then
				Connections(x).value("DialedDigits") = Connections(x).value("DialedDigits") & Vars.value("Digit")
				Connections(x).value("_DigitXfer") = "1"
			End If
			ThreadPool.QueueUserWorkItem(AddressOf Me.SendDialedDigit, Connections(x))
			Exit Sub
		ElseIf UCase(sState) = "ACTIVE" Then
			sState = "UPDATE"
			Vars.value("State") = sState
			For Each Conn In Connections
				If Conn Is Nothing Then
				ElseIf Conn.value("Device") = sDevice And Conn.value("State") = "CONNECTED" And Conn.Id <> ConnId Then
					PostConnectionEvent(sDevice, Conn.Id, "HELDXFER")
				ElseIf Conn.value("Device") = sDevice And (Conn.value("State") = "HELD" Or Conn.value("State") = "HELDXFER") And Conn.Id = ConnId Then
					Vars.value("State") = "CONNECTED"
				End If
			Next
		ElseIf UCase(sState) = "CONNECTED" Then
			' Digits collected while dialling become the CalledTel of the connected leg, and the
			' buffer is emptied so they are not reported twice.
			FromConn = CType(Connections(x).value("DialedDigits"), String)
			If Len(FromConn) > 0 Then
				Vars.value("CalledTel") = FromConn
				Connections(x).value("DialedDigits") = ""
			End If
		End If

		Vars.value("Id") = ""
		Vars.value("Device") = sDevice
		Vars.value("DynamicId") = Connections(x).value("DynamicId")
		Connections(x).Merge(Vars, False)

		' An empty or UPDATE state leaves the stored State untouched and copies it into the
		' packet, so receivers always see the current state.
		If Len(sState) > 0 And UCase(sState) <> "UPDATE" Then
			Connections(x).value("State") = sState
		Else
			Vars.value("State") = Connections(x).value("State")
		End If
		' The clearing branch drops the record itself from the array and leaves a blank slot for
		' reuse. Earlier code holding the old object still sees its last values. HIDDEN keeps the
		' record but tells receivers to remove it.
		If UCase(sState) = "CLEARED" Then
			Connections(x) = New Connection
		ElseIf UCase(sState) = "HIDDEN" Then
			Vars.value("Event") = "Remove"
		End If
		EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
		Vars.value("EventNo") = EventNo

		Vars.value("Entity") = "CONNECTION"

		Vars.value("Connection") = ConnId
		' At debug level 5 or higher, each connection gets its own log file. Characters that
		' cannot appear in file names are replaced with underscores.
		If m_Debug > 4 And ConnId <> "*" Then My.Computer.FileSystem.WriteAllText(m_DebugDir & "Conn" & Replace(Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_"), "*", "_"), "<", "_"), ">", "_") & ".txt", Now.ToLongTimeString & "." & Now.Millisecond & ": " & Vars.OuterXml & vbCrLf, True)
		If IsTrue(Vars.value("DontSend")) Then Exit Sub

		' A positive Delay hands the packet to RaiseDelayEvent on a pool thread, so later
		' synchronous events can overtake it. This is what spaces out the scripted sequences in
		' ConnectionCommand.
		If Val(Vars.value("Delay")) > 0 Then
			ThreadPool.QueueUserWorkItem(AddressOf Me.RaiseDelayEvent, Vars)
		ElseIf m_EventPool Then
			ThreadPool.QueueUserWorkItem(AddressOf Me.RaisePoolEvent, Vars)
		Else
			RaisePoolEvent(Vars)
		End If

		Exit Sub

MyError:
		DealError(Err.Description & " @ PostConnectionEvent")
		Resume Next
	End Sub

	''' <summary>
	''' Returns the first leg on sDevice matching ConnId, or Nothing. A ConnId such as "#CONNECTED"
	''' matches by state instead of Id, unless the device name itself begins with "#".
	''' </summary>
	Public Function GetConnection(ByVal sDevice As String, ByVal ConnId As String) As Connection
		On Error GoTo MyError

		Dim x As Integer
		If Len(sDevice) = 0 OrElse Len(ConnId) = 0 Then Exit Function

		For x = 1 To UBound(Connections)
			If Not Connections(x) Is Nothing AndAlso Len(Connections(x).Id) Then
				If Connections(x).value("Device") <> sDevice Then GoTo NextX
				If Left(ConnId, 1) = "#" AndAlso Left(sDevice, 1) <> "#" Then
					If Connections(x).value("State") = Mid(ConnId, 2) Then
						Return Connections(x)
					End If
				ElseIf Connections(x).Id = ConnId Then
					Return Connections(x)
				End If
			End If
NextX:
		Next
		Exit Function

MyError:
		DealError(Err.Description & " @ GetConnection")
		Resume Next
	End Function

	''' <summary>
	''' Overload for numeric handles: the Id is read with Val and compared with hDevice. A zero
	''' handle is rejected before the search.
	''' </summary>
	Public Function GetConnection(ByVal sDevice As String, ByVal hDevice As UInt32) As Connection
		On Error GoTo MyError

		Dim x As Integer
		If Len(sDevice) = 0 OrElse hDevice = 0 Then Exit Function

		For x = 1 To UBound(Connections)
			If Not Connections(x) Is Nothing AndAlso Len(Connections(x).Id) Then
				If Connections(x).value("Device") <> sDevice Then GoTo NextX
				If Val(Connections(x).Id & "") = hDevice Then
					Return Connections(x)
				End If
			End If
NextX:
		Next
		Exit Function

MyError:
		DealError(Err.Description & " @ GetConnection")
		Resume Next
	End Function

	''' <summary>
	''' Entry point shared by the thread-pool queue and direct calls. The state object must be a
	''' dbPacket.
	''' </summary>
	Public Sub RaisePoolEvent(ByVal state As Object)
		On Error GoTo MyError

		Dim Vars As dbPacket = state
		RaiseEvent EquipmentEvent(Vars)
		Exit Sub

MyError:
		DealError(Err.Description & "  @  RaisePoolEvent")
		Resume Next
	End Sub

	''' <summary>
	''' Runs on a pool thread and blocks it for Delay milliseconds before raising the event.
	''' </summary>
	Public Sub RaiseDelayEvent(ByVal state As Object)
		On Error GoTo MyError

		Dim Vars As dbPacket = CType(state, dbPacket)
		Thread.Sleep(Vars.value("Delay"))
		RaiseEvent EquipmentEvent(Vars)
		Exit Sub

MyError:
		DealError(Err.Description & "  @  RaiseDelayEvent")
		Resume Next
	End Sub

	''' <summary>
	''' Pool-thread counterpart for commands: waits for Delay milliseconds, then runs the packet
	''' through ConnectionCommand.
	''' </summary>
	Public Sub RaiseDelayCommand(ByVal state As Object)
		On Error GoTo MyError

		Dim Packet As dbPacket = CType(state, dbPacket)
		Thread.Sleep(Packet.value("Delay"))
		ConnectionCommand(Packet)
		Exit Sub

MyError:
		DealError(Err.Description & "  @  RaiseDelayCommand")
		Resume Next
	End Sub

	''' <summary>
	''' Debounces dialled digits. Each digit queues one call, which waits 3 seconds. If the length
	''' of DialedDigits has changed in the meantime, a newer call will report the digits instead.
	''' Example: the worker queued at "12" sees "123" after the wait and returns, leaving the "123"
	''' worker to post CalledTel=123.
	''' </summary>
	Public Sub SendDialedDigit(ByVal state As Object)
		On Error GoTo MyError

		Dim wait As Threading.ManualResetEvent, Conn As Connection, Digits As String
		Conn = CType(state, Connection)
		Digits = CType(Conn.value("DialedDigits"), String)
		If Len(Digits) = 0 Then Exit Sub
		' The event is never signalled, so WaitOne acts purely as a 3-second timeout.
		wait = New Threading.ManualResetEvent(False)
		wait.WaitOne(3000, False)
		wait.Close()
		If UCase(Conn.value("State")) = "CONNECTED" Then Exit Sub
		If Len(Digits) <> Len(Conn.value("DialedDigits")) Then Exit Sub
		PostConnectionEvent(Conn.value("Device"), Conn.Id, Conn.value("State"), New dbValues("CalledTel=" & Digits))

		Exit Sub

MyError:
		DealError(Err.Description & "  @  SendDialedDigit")
		Resume Next
	End Sub

	''' <summary>
	''' Keeps 0-9, "*" and "#". With AllowSpace, it also keeps ".", "(", ")" and "+" when the next
	''' non-blank character is a digit, and collapses runs of spaces to one, never leading. Example:
	''' "+44 (20) 7946" stays as it is with AllowSpace, and becomes "44207946" without it.
	''' </summary>
	Protected Function DigitsOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
		On Error GoTo MyError

		' --------------------------------------------------
		' SUB:		DigitsOnly
		'
		' PURPOSE:	Return string containing just digits
		' --------------------------------------------------

		Dim sTxt As String, sChar As String, bPreSpace As Boolean, bPlusOrParen As Boolean
		sTxt = ""

		Do While Len(Txt)
			sChar = Left(Txt, 1)
			If InStr("0123456789*#", sChar) Then
				sTxt = sTxt & sChar
			ElseIf AllowSpace And InStr(".()+", sChar) And InStr("0123456789", Left(Trim(Mid(Txt, 2, 10)) & "x", 1)) > 0 Then
				sTxt = sTxt & sChar
			End If
			' Right(" " & sTxt, 1) is a space when sTxt is empty or already ends in a space. This
			' is what stops leading and doubled spaces.
			If AllowSpace And sChar = " " And Right(" " & sTxt, 1) <> " " Then sTxt = sTxt & " "
			Txt = Mid(Txt, 2)
		Loop

		Return sTxt

MyError:
		DealError(Err.Description & "  @  basGlobal.DigitsOnly")
		Resume Next
	End Function

	''' <summary>
	''' Keeps letters a-z in either case, using the text comparison. With AllowSpace, it keeps
	''' single spaces by the same rule as DigitsOnly.
	''' </summary>
	Protected Function AlphaOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
		On Error GoTo MyError

		' --------------------------------------------------
		' SUB:		AlphaOnly
		'
		' PURPOSE:	Return string containing just alphabetic chars
		' --------------------------------------------------

		Dim sTxt As String

		sTxt = ""
		Do While Len(Txt) > 0
			If InStr("abcdefghijklmnopqrstuvwxyz", Left(Txt, 1), CompareMethod.Text) Then sTxt = sTxt & Left(Txt, 1)
			If AllowSpace And Left(Txt, 1) = " " And Right(" " & sTxt, 1) <> " " Then sTxt = sTxt & " "
			Txt = Mid(Txt, 2)
		Loop

		Return sTxt

MyError:
		DealError(Err.Description & "  @  basGlobal.AlphaOnly")
		Resume Next
	End Function

	''' <summary>
	''' Serialises monitor requests. The first caller gets False and proceeds. Callers arriving
	''' while one is pending are queued and get True. Passing "#Next" pops the next queued entry
	''' into sDevice and sClassType and returns False, or returns True and releases the lock when
	''' the queue is empty. Example: a queue "201,DE;202,DE;" yields 201 and DE and leaves
	''' "202,DE;".
	''' </summary>
	Public Function MonitorWaitCheck(ByRef sDevice As String, ByRef sClassType As String) As Boolean
		On Error GoTo myError

		If sDevice = "#Next" Then
			sDevice = Left(MonitorTodo, InStr(MonitorTodo & ";", ";") - 1)
			MonitorTodo = Mid(MonitorTodo, InStr(MonitorTodo & ";", ";") + 1)
			sClassType = Mid(sDevice, InStr(sDevice & ",", ",") + 1)
			sDevice = Left(sDevice, InStr(sDevice & ",", ",") - 1)
			If Len(sDevice) = 0 Then
				MonitorWait = False
				Return True
			End If
		Else
			If MonitorWait Then
				MonitorTodo = MonitorTodo & sDevice & "," & sClassType & ";"
				Return True
			End If
		End If
		' Reached by a first caller or by a successful pop. In both cases the lock stays held
		' until a "#Next" finds the queue empty.
		MonitorWait = True
		Return False

myError:
		DealError(Err.Description & " @ Equipment.MonitorWaitCheck")
		Resume Next

	End Function

	''' <summary>
	''' Same queue-and-release protocol as MonitorWaitCheck, for snapshot requests. Entries carry
	''' only the device.
	''' </summary>
	Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean
		On Error GoTo myError

		If sDevice = "#Next" Then
			sDevice = Left(SnapshotTodo, InStr(SnapshotTodo & ";", ";") - 1)
			SnapshotTodo = Mid(SnapshotTodo, InStr(SnapshotTodo & ";", ";") + 1)
			If Len(sDevice) = 0 Then
				SnapshotWait = False
				Return True
			End If
		Else
			If SnapshotWait Then
				SnapshotTodo = SnapshotTodo & sDevice & ";"
				Return True
			End If
		End If
		SnapshotWait = True
		Return False

myError:
		DealError(Err.Description & " @ Equipment.SnapshotWaitCheck")
		Resume Next

	End Function

	''' <summary>
	''' Appends a timestamped line to a per-device log when the debug level is 3 or above.
	''' Characters that cannot appear in file names are replaced first.
	''' </summary>
	Public Sub DebugOutput(ByVal sDevice As String, ByVal sText As String)
		On Error GoTo MyError

		If m_Debug < 3 Then Exit Sub
		On Error Resume Next
		Dim sFileName As String

		sFileName = m_DebugDir & "Dev" & Replace(Replace(Replace(sDevice, "/", "_"), "*", "-"), ":", ".") & ".txt"
		sFileName = Replace(sFileName, "@", "_")
		' A log larger than about 10 MB is deleted before writing, so each file restarts instead
		' of growing without bound. Errors from here on are ignored.
		If IO.File.Exists(sFileName) AndAlso FileLen(sFileName) > 10000000 Then Kill(sFileName)
		My.Computer.FileSystem.WriteAllText(sFileName, CDate(Now).ToString() & "  " & sText & vbCrLf, True)

		Exit Sub

MyError:
		DealError(Err.Description & " @ Equipment.DebugOutput")
		Resume Next
	End Sub

	''' <summary>
	''' Setting the level also fixes the log folder as Log under the application directory and
	''' creates it if needed.
	''' </summary>
	Public Property DebugMode() As Integer Implements Interfaces.IEquipment.DebugMode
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


	''' <summary>
	''' The timer starts at construction and ticks every second even before Connect. Its handler
	''' does nothing until connections exist or m_Auto is set.
	''' </summary>
	Private WithEvents gTimer As New System.Threading.Timer(AddressOf Timer_Tick, True, 1000, 1000)
	''' <summary>
	''' Always reports FAILURE, echoing back the packet it was given.
	''' </summary>
	Public Function Configure(ByVal Config As dbPacket) As UCClient.dbResult Implements Interfaces.IEquipment.Configure
		On Error GoTo myError

		Return New dbResult("FAILURE", Config)

myError:
		DealError(Err.Description & " @ Configure")
		Resume Next
	End Function

	''' <summary>
	''' Reads the generator settings from the packet stored by Initialize, so Initialize must come
	''' first; otherwise m_Config is the empty default packet. The timer is then restarted.
	''' </summary>
	Public Function Connect() As UCClient.dbResult Implements Interfaces.IEquipment.Connect
		On Error GoTo MyError

		Dim sTel As String
		PostEquipmentInformation("Connected")
		PostEquipmentState("CONNECTED")

		m_Auto = IsTrue(m_Config.value("UseGenerator"))
		m_AutoExts = Trim(m_Config.value("DemoExts"))
		' A Step that is missing, zero or not numeric falls back to 10. Step scales every random
		' probability in Timer_Tick.
		m_Step = Val(Trim(m_Config.value("Step")))
		If m_Step = 0 Then m_Step = 10
		Dim tNumbers As String = ""
		' Each DemoNumbers entry is reduced to dialable characters, and empty entries are dropped.
		' Example: " 0123-45 , ,(0)999" gives 012345 and 0999. If nothing survives, the built-in
		' list is used.
		For Each sTel In Trim(m_Config.value("DemoNumbers")).Split(",")
			sTel = DigitsOnly(sTel)
			If Len(sTel) > 0 Then tNumbers = tNumbers & "," & sTel
		Next
		If Len(tNumbers) > 0 Then
			m_Numbers = Mid(tNumbers, 2).Split(",")
		Else
			m_Numbers = {"01234556677", "02044445555", "0033122334455", "0049223334440"}
		End If
		gTimer.Change(1000, 1000)

		Return New dbResult("SUCCESS")

MyError:
		DealError(Err.Description & " @ Connect")
		Resume Next
	End Function

	''' <summary>
	''' m_Auto is cleared before the timer is stopped, so a tick already running stops generating
	''' and answering calls.
	''' </summary>
	Public Function Disconnect() As UCClient.dbResult Implements Interfaces.IEquipment.Disconnect
		On Error GoTo myError

		Dim PACKET As New dbPacket


		m_Auto = False
		gTimer.Change(Timeout.Infinite, Timeout.Infinite)
		PostEquipmentInformation("Disconnected")
		PostEquipmentState("DISCONNECTED")

		Return New dbResult("SUCCESS")

myError:
		DealError(Err.Description & " @ Disconnect")
		Resume Next
	End Function

	''' <summary>
	''' Builds a fixed directory and posts it as a Directory equipment event. Each optional section
	''' is added when its class code appears anywhere in DeviceClasses (DG, DP, DT or DA).
	''' </summary>
	Public Function GetDirectory() As UCClient.dbResult Implements Interfaces.IEquipment.GetDirectory
		On Error GoTo myError

		Dim Directory As New dbPacket("Packet")
		Directory.value("Extensions\Extension1\ShortName") = "201"
		Directory.value("Extensions\Extension1\Name") = "Alan Carter"
		Directory.value("Extensions\Extension2\ShortName") = "202"
		Directory.value("Extensions\Extension2\Name") = "Beth Morgan"
		Directory.value("Extensions\Extension3\ShortName") = "203"
		Directory.value("Extensions\Extension3\Name") = "Colin Hayes"
		Directory.value("Extensions\Extension4\ShortName") = "204"
		Directory.value("Extensions\Extension4\Name") = "Diana Fraser"
		If InStr(m_Config.value("DeviceClasses"), "DG") > 0 Then
			Directory.value("Groups\Group1\ShortName") = "100"
			Directory.value("Groups\Group1\Name") = "Administration"
		End If
		If InStr(m_Config.value("DeviceClasses"), "DP") > 0 Then
			Directory.value("Parks\Park1\ShortName") = "P1"
			Directory.value("Parks\Park1\Name") = "Park 1"
			Directory.value("Parks\Park2\ShortName") = "P2"
			Directory.value("Parks\Park2\Name") = "Park 2"
			Directory.value("Parks\Park3\ShortName") = "P3"
			Directory.value("Parks\Park3\Name") = "Park 3"
			Directory.value("Parks\Park4\ShortName") = "P4"
			Directory.value("Parks\Park4\Name") = "Park 4"
		End If
		If InStr(m_Config.value("DeviceClasses"), "DT") > 0 Then
			Directory.value("Trunks\Trunk1\ShortName") = "L101"
			Directory.value("Trunks\Trunk1\Name") = "Trunk 101"
			Directory.value("Trunks\Trunk2\ShortName") = "L102"
			Directory.value("Trunks\Trunk2\Name") = "Trunk 102"
		End If
		If InStr(m_Config.value("DeviceClasses"), "DA") > 0 Then
			Directory.value("Agents\Agent1\ShortName") = "101"
			Directory.value("Agents\Agent1\Name") = "Alan Carter (Agent)"
			Directory.value("Agents\Agent2\ShortName") = "102"
			Directory.value("Agents\Agent2\Name") = "Beth Morgan (Agent)"
		End If

		PostEquipmentEvent("Directory", Directory)
		Return New dbResult("SUCCESS")

myError:
		DealError(Err.Description & " @ GetDirectory")
		Resume Next
	End Function

	''' <summary>
	''' Features map to device updates. ACCOUNTCODE is routed to ConnectionCommand as SETACCOUNTCODE
	''' on the device's current CONNECTED leg, with the code taken from the State field.
	''' </summary>
	Public Function FeatureCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult Implements Interfaces.IEquipment.FeatureCommand
		On Error GoTo MyError

		Dim sDevice As String, sState As String, Vars As dbPacket

		sDevice = Packet.value("Device")
		sState = Packet.value("State")

		Select Case UCase(Packet.value("Feature"))
			Case "DND", "FORWARD", "MESSAGE"
				' The key uses the feature name as the caller spelled it, with the state
				' upper-cased. Example: Feature "Dnd" with State "on" gives DndState=ON.
				PostDeviceEvent("Update", sDevice, New dbValues(Packet.value("Feature") & "State=" & UCase(Packet.value("State"))))
				Return New dbResult("SUCCESS")
			Case "USERSTATE"
				PostDeviceEvent("Update", sDevice, New dbValues("UserState=" & UCase(Packet.value("UserState"))))
				Return New dbResult("SUCCESS")
			Case "ACCOUNTCODE"
				Vars = New dbPacket
				Vars.value("Command") = "SETACCOUNTCODE"
				Vars.value("Device") = sDevice
				Vars.value("Connection") = GetConnection(sDevice, "#CONNECTED").Id
				Vars.value("Code") = sState
				Return ConnectionCommand(Vars)
		End Select
		Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

MyError:

		DealError(Err.Description & " @ FeatureCommand")
		Resume Next
	End Function

	''' <summary>
	''' Unknown property names return Nothing. CONFIGURATION returns the stored packet object
	''' itself.
	''' </summary>
	Public Function GetProperty(ByVal sProperty As String) As Object Implements UCClient.Interfaces.IEquipment.GetProperty
		On Error GoTo MyError

		Select Case UCase(sProperty)
			Case "EXCLUSIVESTART"
				Return True
			Case "CONFIGURATION"
				Return m_Config
			Case "CAPABILITIES"
				Return New dbPacket("Capabilities", "CallFeature=No,Agent=Yes,AgentLogin=AgentId,AgentLogout=AgentId,BlindTransfer=Yes,ClearHold=Yes,Conference=No,Deflect=Yes,Pickup=Yes,VoiceMail=Yes,Volume=No,Recording=True")
		End Select

		Return Nothing

MyError:
		DealError(Err.Description & " @ GetProperty")
		Resume Next
	End Function
	Public Sub SetProperty(ByVal sProperty As String, ByVal oValue As Object) Implements UCClient.Interfaces.IEquipment.SetProperty
		On Error GoTo MyError

		Select Case UCase(sProperty)
			Case "DEVICES"
				' The device list is later searched by GetDestination, which reads it as a
				' dbPacketList.
				m_Devices = CType(oValue, Entities)
		End Select
		Exit Sub

MyError:
		DealError(Err.Description & " @ GetProperty")
		Resume Next
	End Sub

	''' <summary>
	''' Stores the packet that Connect and GetDirectory read.
	''' </summary>
	Public Function Initialize(ByVal Config As dbPacket) As UCClient.dbResult Implements Interfaces.IEquipment.Initialize
		On Error GoTo MyError

		m_Config = Config
		Return New dbResult("SUCCESS")

MyError:
		DealError(Err.Description & " @ Initialize")
		Resume Next
	End Function

	Public Function Monitor(ByVal sDevice As String, ByVal sClassType As String, ByVal sUserId As String) As UCClient.dbResult Implements Interfaces.IEquipment.Monitor
		On Error GoTo myError

		' Calling Monitor twice adds the device twice. Unmonitor removes every copy in one
		' Replace.
		Monitors &= "(" & sDevice & ")"
		PostEquipmentInformation("Monitoring: " & sDevice)
		PostDeviceEvent("Update", sDevice, New dbValues("State=ONLINE,MessageState=OFF,DndState=OFF,ForwardState=OFF,AgentState=LOGGEDOUT"))

		Return New dbResult("SUCCESS")

myError:
		DealError(Err.Description & " @ Monitor")
		Resume Next

	End Function

	''' <summary>
	''' Derives a device state from its legs. An unmonitored device starts as UNKNOWN and a
	''' monitored one as ONHOOK. RINGING wins at once, and HELD outranks every other state. Example:
	''' legs CONNECTED then HELD give HELD; HELD then CONNECTED also give HELD.
	''' </summary>
	Public Function Snapshot(ByVal sDevice As String) As UCClient.dbResult Implements Interfaces.IEquipment.Snapshot
		On Error GoTo myError

		Dim Conn As Connection, sState As String
		sState = "ONHOOK"
		If InStr(Monitors, "(" & sDevice & ")") = 0 Then
			sState = "UNKNOWN"
		End If
		For Each Conn In Connections
			If Conn Is Nothing Then
			ElseIf sDevice = Conn.value("Device") Then
				If Conn.value("State") = "RINGING" Then
					sState = "RINGING" : Exit For
				ElseIf Conn.value("State") = "HELD" Then
					sState = "HELD"
				ElseIf sState <> "HELD" Then
					sState = "OFFHOOK"
				End If
			End If
		Next
		PostDeviceEvent("Update", sDevice, New dbValues("State=" & sState))

		Return New dbResult("SUCCESS")

myError:
		DealError(Err.Description & " @ Snapshot")
		Resume Next

	End Function

	Public Function Unmonitor(ByVal sDevice As String, ByVal sUserId As String) As UCClient.dbResult Implements Interfaces.IEquipment.Unmonitor
		On Error GoTo myError

		' Removes the bracketed entry. Legs already on the device stay in Connections, but
		' ConnectionEvent will no longer act on them.
		Monitors = Replace(Monitors, "(" & sDevice & ")", "")
		Return New dbResult("SUCCESS")

myError:
		DealError(Err.Description & " @ Unmonitor")
		Resume Next

	End Function

	''' <summary>
	''' Both the device and the agent must be monitored. Logins and logouts are reported against the
	''' device, and state changes against the agent entity.
	''' </summary>
	Public Function AgentCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult Implements Interfaces.IEquipment.AgentCommand
		On Error GoTo MyError

		Dim sDevice As String, sAgent As String, sAcdGroup As String
		sDevice = Packet.value("Device")
		sAgent = Packet.value("Agent")
		sAcdGroup = Packet.value("AcdGroup")

		If InStr(Monitors, "(" & sDevice & ")") = 0 Then
			Return New dbResult("FAILURE", "NOENTITY")
		End If
		If InStr(Monitors, "(" & sAgent & ")") = 0 Then
			Return New dbResult("FAILURE", "INVALIDUSER")
		End If

		Dim Vars As New dbPacket
		Select Case UCase(Packet.value("Command"))
			Case "AGENTLOGIN"
				Vars = New dbPacket
				Vars.value("Agent") = sAgent
				Vars.value("AcdGroup") = sAcdGroup
				PostDeviceEvent("AgentLogin", sDevice, Vars)
				Return New dbResult("SUCCESS")
			Case "AGENTSTATE"
				Vars = New dbPacket
				Vars.value("AcdGroup") = sAcdGroup
				Vars.value("AgentState") = Packet.value("AgentState")
				PostDeviceEvent("Update", sAgent, Vars)
				Return New dbResult("SUCCESS")
			Case "AGENTLOGOUT"
				Vars = New dbPacket
				Vars.value("Agent") = sAgent
				Vars.value("AcdGroup") = sAcdGroup
				PostDeviceEvent("AgentLogout", sDevice, Vars)
				Return New dbResult("SUCCESS")
			Case Else
				Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
		End Select

MyError:
		DealError(Err.Description & " @ AgentCommand")
		Resume Next
	End Function

	''' <summary>
	''' Executes call-control commands against the simulated legs. ACall is the leg named by
	''' Connection, and BCall is the consultation leg. Both default to empty records when not found.
	''' Most steps go through ConnectionEvent, so they do nothing on unmonitored devices.
	''' </summary>
	Public Function ConnectionCommand(ByVal Packet As dbPacket) As UCClient.dbResult Implements Interfaces.IEquipment.ConnectionCommand
		On Error GoTo MyError

		Dim sACallDevice As String, ACallConn As String, sACallConsult As String, Command As String, sDest As String, sMethod As String
		Dim sBCallDevice As String
		Dim ACall As Connection, BCall As Connection, OtherCall As Connection, Conn As Connection
		Dim bMonitor As Boolean, bTrunk As Boolean, Vars As dbPacket, ParkPacket As dbPacket

		sACallDevice = Packet.value("Device")
		ACallConn = Packet.value("Connection")
		sACallConsult = Packet.value("Consultation")
		Command = UCase(Packet.value("Command"))
		sDest = Packet.value("Destination")

		sMethod = ""
		Vars = New dbPacket("Packet")

		ACall = New Connection
		BCall = New Connection
		bTrunk = False
		' Static locals keep their values between calls for this instance. New Ids take the last
		' six digits: ConnNo 7 gives "N000007", and after 999999 the Ids repeat.
		Static ConnNo As Object = 0
		Static CallNo As Object = 0

		If Len(sACallDevice) = 0 Then Return New dbResult("FAILURE", "MISSINGPARAMETER")
		' Only commands that act on an existing leg need Connection. The test is a text search on
		' the list, so it ignores case.
		If InStr(",MAKECALL,FEATURE,PICKUP,RESET", Command, CompareMethod.Text) = 0 Then
			If Len(ACallConn) = 0 Then Return New dbResult("FAILURE", "MISSINGPARAMETER")
			' The consultation leg is matched by its Id or, for "*", by any leg on the device
			' whose state does not contain "Held". When several match, the last one wins.
			For Each Conn In Connections
				If Conn Is Nothing Then
				ElseIf Conn.Id = ACallConn Then
					ACall = Conn
				ElseIf Conn.Id = sACallConsult Or (sACallConsult = "*" And Conn.value("Device") = sACallDevice And InStr(Conn.value("State", ""), "Held", CompareMethod.Text) = 0) Then
					sACallConsult = Conn.Id
					BCall = Conn
				End If
			Next
		End If

		' Park destinations begin with "P" and keep their letters. All other destinations are
		' reduced to digits, "*" and "#".
		If Left(sDest, 1) <> "P" Then sDest = DigitsOnly(sDest)

		Select Case Command
			Case "RESET"
				ConnectionEvent(sACallDevice, "*", "CLEARED", Nothing)

			Case "MAKECALL", "FEATURE"

				' Fixed scripted sequence: one call rings, connects and is put on transfer hold
				' after a 2-second delay. A second call then starts dialling after 1 second.
				If sDest = "###111" Then
					'** Simulate Ringback on All
					ConnNo += 1 : ACallConn = "N" & Right("000000" & ConnNo, 6)
					CallNo += 1 : Vars.value("CallerTel") = "01632960787" : Vars.value("CalledTel") = "8102" : Vars.value("DynamicId") = "SIP/001565793ad4_3-00025698" : Vars.value("Call") = "GAMMA2-00025694" : Vars.value("Trunk") = "GAMMA2"
					ConnectionEvent(sACallDevice, ACallConn, "RINGING", Vars)
					ConnectionEvent(sACallDevice, ACallConn, "CONNECTED", Vars)
					Vars.value("Delay") = "2000"
					ConnectionEvent(sACallDevice, ACallConn, "HELDXFER", Vars)

					ConnNo += 1 : ACallConn = "N" & Right("000000" & ConnNo, 6)
					CallNo += 1 : Vars.value("CallerTel") = "2111" : Vars.value("CalledTel") = "8213" : Vars.value("DynamicId") = "SIP/001565793ad4-000256a7"
					Vars.value("Delay") = "1000"
					ConnectionEvent(sACallDevice, ACallConn, "DIALING", Vars)
				ElseIf Left(sDest, 1) = "*" Then
					sDest = Mid(sDest, 2)
					If sACallDevice = sDest Then Return New dbResult("FAILURE", "NODESTINATION")
					ConnNo += 1 : ACallConn = "N" & Right("000000" & ConnNo, 6)
					CallNo += 1 : Vars.value("Call") = "C" & Right("000000" & CallNo, 6)
					' Numbers of six or more digits are treated as external and get a trunk Id
					' built from "1" and the last two digits of CallNo. Example: CallNo 123 gives
					' trunk 123.
					If Len(sDest) >= 6 Then bTrunk = True
					If bTrunk Then Vars.value("Trunk") = "1" & Right("000000" & CallNo, 2)
					Vars.value("CalledTel") = sACallDevice
					Vars.value("CallerTel") = sDest
					ConnectionEvent(sACallDevice, ACallConn, "RINGING", Vars)
				Else
					' Outbound call: any CONNECTED leg on the device is held first. The new leg
					' then passes through DIALTONE, DIALING and RINGBACK.
					If sACallDevice = sDest Then Return New dbResult("FAILURE", "NODESTINATION")
					ConnectionEvent(sACallDevice, "*", "HELD", Vars, "CONNECTED")
					ConnNo += 1 : ACallConn = "N" & Right("000000" & ConnNo, 6)
					CallNo += 1 : Vars.value("Call") = "C" & Right("000000" & CallNo, 6)
					If Len(sDest) >= 6 Then bTrunk = True
					ConnectionEvent(sACallDevice, ACallConn, "DIALTONE", Vars)
					Vars.value("CallerTel") = sACallDevice : Vars.value("CalledTel") = sDest
					ConnectionEvent(sACallDevice, ACallConn, "DIALING", Vars)
					If bTrunk Then Vars.value("Trunk") = "1" & Right("000000" & CallNo, 2)
					' A group number expands to a member list. Every member except the caller gets
					' its own ringing leg under the same Call Id. An unknown number gives an empty
					' list, so only the ringback leg exists.
					sDest = GetDestination(sDest)
					If InStr(sDest, ",") > 0 Then Vars.value("_GroupCall") = "1"
					ConnectionEvent(sACallDevice, ACallConn, "RINGBACK", Vars)
					For Each sBCallDevice In sDest.Split(",")
						If Len(sBCallDevice) > 0 AndAlso sBCallDevice <> sACallDevice Then
							ConnNo += 1 : ACallConn = "N" & Right("000000" & ConnNo, 6)
							Vars.value("Device") = ""
							ConnectionEvent(sBCallDevice, ACallConn, "RINGING", Vars)
						End If
					Next
				End If

				Exit Select

			' Takes the first RINGING or PARKED leg on the target device. A copy of it rings on
			' the picking device, and the original is cleared.
			Case "PICKUP"
				ACall = Nothing
				For Each BCall In Connections
					If Not BCall Is Nothing AndAlso BCall.value("Device") = sDest Then
						If BCall.value("State") = "RINGING" OrElse BCall.value("State") = "PARKED" Then
							ACall = BCall
							Exit For
						End If
					End If
				Next
				If ACall Is Nothing Then Return New dbResult("FAILURE", "WRONGSTATE")
				ConnNo += 1 : ACallConn = "N" & Right("000000" & ConnNo, 6)
				ConnectionEvent(sACallDevice, ACallConn, "RINGING", ACall.Clone(""))
				ConnectionEvent(sDest, ACall.Id, "CLEARED", Vars)

			Case "HOLD"
				' The state filter makes HOLD act only on a CONNECTED leg and UNHOLD only on a
				' held one. Otherwise nothing happens, but SUCCESS is still returned.
				ConnectionEvent(sACallDevice, ACallConn, "HELD", Nothing, "CONNECTED")

			Case "UNHOLD"
				ConnectionEvent(sACallDevice, ACallConn, "CONNECTED", Nothing, "Held,HeldXfer")

			Case "ANSWER"
				' Answering clears the other still-ringing legs of the call before connecting the
				' rest. Done the other way round, the second pass would also connect the losing
				' group members.
				If ConnectionEvent(sACallDevice, ACallConn, "CONNECTED", Nothing, "RINGING") Then
					LinkedConnectionEvent(ACall, "CLEARED", , , "RINGING")
					LinkedConnectionEvent(ACall, "CONNECTED")
				End If
			' The far legs are cleared before this one, while this leg's Call value is still in
			' its record for LinkedConnectionEvent to match.
			Case "HANGUP"
				LinkedConnectionEvent(ACall, "CLEARED")
				ConnectionEvent(sACallDevice, ACallConn, "CLEARED", Vars)

			' Moves a ringing call: a copy rings at the destination under a new Id, and the
			' original leg is cleared.
			Case "DEFLECT"
				If ACall.value("State") <> "RINGING" Then
					Return New dbResult("FAILURE", "WRONGSTATE")
				End If
				ConnNo += 1 : ACallConn = "N" & Right("000000" & ConnNo, 6)
				ConnectionEvent(sDest, ACallConn, "RINGING", ACall.Clone(""))
				ConnectionEvent(sACallDevice, ACall.Id, "CLEARED", Vars)

			Case "SETUPTRANSFER", "SETUPCONFERENCE"
				' Puts the connected call on transfer hold, then dials the destination from the
				' same device through a recursive MakeCall. The held call is HELDXFER, so the hold
				' step of that MakeCall leaves it alone.
				sACallDevice = ACall.value("Device")
				If ConnectionEvent(sACallDevice, ACallConn, "HELDXFER", Nothing, "CONNECTED") Then
					ConnectionCommand(New dbValues("Device=" & sACallDevice & ",Destination=" & sDest & ",Command=MakeCall"))
				End If

			Case "TRANSFERBLIND"

				' Blind transfer is only allowed from CONNECTED or HELD. The copy either rings at
				' the destination or parks, and the original is cleared.
				Select Case ACall.value("State")
					Case "CONNECTED", "HELD"
					Case Else
						Return New dbResult("FAILURE", "WRONGSTATE")
				End Select

				ConnNo += 1 : ACallConn = "N" & Right("000000" & ConnNo, 6)

				If Left(sDest, 1) = "P" Then
					ParkPacket = ACall.Clone("")
					' Direction is "O" when this device was the caller and "I" otherwise.
					ParkPacket.value("ForceDirection") = IIf(sACallDevice = ACall.value("CallerTel"), "O", "I")
					ConnectionEvent(sDest, ACallConn, "PARKED", ParkPacket)
				Else
					ConnectionEvent(sDest, ACallConn, "RINGING", ACall.Clone(""))
				End If
				ConnectionEvent(sACallDevice, ACall.Id, "CLEARED", Vars)

			Case "TRANSFERCOMPLETE"
				'** This command also cleans up conferences
				Vars.value("Call") = ACall.value("Call")
				Vars.value("CalledTel") = ACall.value("CalledTel")
				Vars.value("CallerTel") = ACall.value("CallerTel")
				' The far end of the consultation call is re-reported with the held call's Call
				' and numbers, joining it to that call before the consultation leg is cleared.
				OtherCall = GetOtherConnection(BCall)
				If Not OtherCall Is Nothing Then
					ConnectionEvent(OtherCall.value("Device"), OtherCall.value("Id"), OtherCall.value("State"), Vars)
				End If

				ConnectionEvent(sACallDevice, sACallConsult, "CLEARED", Vars)
				ConnectionEvent(sACallDevice, ACallConn, BCall.value("State"), Nothing)

			' Every linked leg and both local legs are marked CONFERENCED. sDest and sMethod are
			' passed by reference and receive the last linked device and its previous state.
			Case "CONFERENCE", "CONFERENCECOMPLETE"
				LinkedConnectionEvent(BCall, "CONFERENCED", sDest, sMethod)
				LinkedConnectionEvent(ACall, "CONFERENCED", sDest, sMethod)
				ConnectionEvent(sACallDevice, sACallConsult, "CONFERENCED", Nothing)
				ConnectionEvent(sACallDevice, ACallConn, "CONFERENCED", Nothing)

			' Cancelling clears the consultation's far legs and the consultation itself, then
			' retrieves the HELDXFER call.
			Case "TRANSFERCANCEL"
				LinkedConnectionEvent(BCall, "CLEARED")
				ConnectionEvent(sACallDevice, sACallConsult, "CLEARED", Vars)
				ConnectionEvent(sACallDevice, ACallConn, "CONNECTED", Nothing, "HELDXFER")

			' Accepted and answered with SUCCESS without any change to the legs.
			Case "SENDDTMF"


			Case "SETACCOUNTCODE"
				Vars.value("AccountCode") = Packet.value("Code")
				ConnectionEvent(sACallDevice, ACallConn, "UPDATE", Vars)

			Case "UPDATECONTACT"

			Case Else
				Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
		End Select

		Return New dbResult("SUCCESS")

MyError:
		DealError(Err.Description & " @ ConnectionCommand")
		Resume Next
	End Function

	''' <summary>
	''' Resolves a dialled short name through the device list. It returns "" when there is no list
	''' or no match, and the number itself for a non-group device. For a DG group it returns the
	''' ShortNames of all devices whose Department equals the group Name, compared in upper case;
	''' for example a group with members 201 and 203 gives "201,203".
	''' </summary>
	Public Function GetDestination(ByVal sTel As String) As String
		On Error GoTo MyError

		Dim sName As String, sList As String
		Dim Device As dbPacket, ListDevice As dbPacket, conv As dbPacket
		If Not m_Devices Is Nothing Then
			For Each Device In CType(m_Devices, dbPacketList).Packet.SubPackets()

				If Device.value("ShortName") = sTel Then GoTo FoundIt
			Next

		End If
		Return ""
FoundIt:

		If Device.value("ClassType") <> "DG" Then Return sTel
		sName = UCase(Device.value("Name"))
		sList = ""
		For Each ListDevice In CType(m_Devices, dbPacketList).Packet.SubPackets()
			If UCase(ListDevice.value("Department")) = sName Then
				sList = sList & "," & ListDevice.value("ShortName")
			End If
		Next
		Return Mid(sList, 2)

MyError:
		DealError(Err.Description & " @ GetDestination")
		Resume Next
	End Function

	''' <summary>
	''' Wrapper used by the commands. It does nothing and returns False for unmonitored devices.
	''' With StatesNeeded, it acts only on a leg whose state appears in that list, and "*" is
	''' replaced by the Id of the leg found.
	''' </summary>
	Private Function ConnectionEvent(ByVal sDevice As String, ByVal sConn As String, ByVal sState As String, ByVal Packet As dbPacket, Optional ByVal StatesNeeded As String = "") As Boolean
		On Error GoTo MyError

		Dim Conn As Connection

		If InStr(Monitors, "(" & sDevice & ")") = 0 Then
			Return False
		End If

		If Len(StatesNeeded) > 0 Then
			For Each Conn In Connections
				If Conn Is Nothing Then
				ElseIf Conn.Id = sConn Or (sConn = "*" And Len(Conn.Id) > 0) AndAlso Conn.value("Device") = sDevice Then
					' The test is a case-insensitive substring search, so "Held,HeldXfer" accepts
					' both HELD and HELDXFER.
					If InStr(StatesNeeded, Conn.value("State"), CompareMethod.Text) Then
						If Packet Is Nothing Then Packet = Conn.Clone("")
						sConn = Conn.Id
						GoTo FoundIt
					End If
				End If
			Next
			Return False
		End If

FoundIt:
		PostConnectionEvent(sDevice, sConn, sState, Packet)
		Return True

MyError:
		DealError(Err.Description & " @ ConnectionEvent")
		Resume Next
	End Function

	''' <summary>
	''' Returns the first other leg sharing this leg's Call value, or Nothing.
	''' </summary>
	Public Function GetOtherConnection(ByVal Conn) As Connection
		On Error GoTo MyError

		Dim sConn As String, sCall As String, OConn As Connection
		sConn = Conn.Id
		sCall = Conn("Call")
		For Each OConn In Connections
			If OConn Is Nothing Then
			ElseIf OConn.Id = sConn Then
			ElseIf sCall = OConn.value("Call") Then
				Return OConn
			End If
		Next

		Exit Function

MyError:
		DealError(Err.Description & " @ GetOtherConnection")
		Resume Next

	End Function

	''' <summary>
	''' Posts sState to every other leg of the same call on a monitored device, optionally only
	''' those in StatesNeeded. sDevice and sLastState are passed by reference and end up holding the
	''' last leg acted on.
	''' </summary>
	Private Sub LinkedConnectionEvent(ByVal Conn As Connection, ByRef sState As String, Optional ByRef sDevice As String = "", Optional ByRef sLastState As String = "", Optional ByVal StatesNeeded As String = "")
		On Error GoTo MyError

		Dim sConn As String, sCall As String, OConn As Connection
		sConn = Conn.Id
		sCall = Conn.value("Call")
		For Each OConn In Connections
			If OConn Is Nothing Then
			ElseIf OConn.Id = sConn Then
			ElseIf sCall = OConn.value("Call") Then
				sDevice = OConn.value("Device")
				If InStr(Monitors, "(" & sDevice & ")") > 0 Then
					If Len(StatesNeeded) = 0 OrElse InStr(StatesNeeded, OConn.value("State"), CompareMethod.Text) Then
						sLastState = OConn.value("State")
						PostConnectionEvent(sDevice, OConn.Id, sState)
					End If
				End If
			End If
		Next

		Exit Sub

MyError:
		DealError(Err.Description & " @ LinkedConnectionEvent")
		Resume Next
	End Sub

	''' <summary>
	''' Runs every second on a timer thread. Legs older than 10 seconds are moved on: ringback legs
	''' connect, and in auto mode ringing legs are answered and connected legs may hang up. In auto
	''' mode a random extension may also place a new call.
	''' </summary>
	Public Sub Timer_Tick(ByVal state As Object)


		On Error GoTo MyError

		Dim x As Integer, sExt As String = "", S As String, Packet As dbPacket
		Static intIn As Integer

		' Overlapping ticks return at once, so a slow tick is never run twice at the same time.
		If intIn Then Exit Sub
		intIn = -1

		' The chance of a new call scales with Step and with the number of monitored devices.
		' Example: Step 10 with 5 devices gives 0.001 × 10 × 5 = 0.05 per tick, about one call
		' every 20 seconds.
		If m_Auto AndAlso Rnd() < 0.001 * m_Step * Occur(Monitors, "\)") Then
			If Len(m_AutoExts) > 0 Then
				sExt = m_AutoExts
			Else
				sExt = Replace(Replace(Monitors, "(", ""), ")", ",")
			End If
			' Y counts commas, with one added when the list does not end in a comma, so Y equals the
			' number of devices and the index runs from 0 to Y-1.
			Dim Y As Integer = Occur(If(Right(sExt, 1) = ",", sExt, sExt & ","), ",")
			sExt = sExt.Split(",")(Int(Rnd() * Y))
			' Names beginning with "L" (the trunk short names in the directory) never originate
			' calls.
			If Left(sExt, 1) = "L" Then sExt = ""
		End If

		For x = 0 To UBound(Connections)
			If Connections(x) Is Nothing Then GoTo NextX

			' An extension that already has a leg does not get a second generated call.
			If Connections(x).value("Device") = sExt Then sExt = ""
			If Now.Subtract(Connections(x).Created).TotalSeconds > 10 Then
				Select Case UCase(Connections(x).value("State"))
					' Group ringback waits for a member to answer instead of connecting by itself.
					Case "RINGBACK"
						If IsTrue(Connections(x).value("_GroupCall")) Then GoTo NextX
						If ConnectionEvent(Connections(x).value("Device"), Connections(x).Id, "CONNECTED", Nothing) Then
							LinkedConnectionEvent(Connections(x), "CONNECTED")
						End If
					Case "RINGING"
						If m_Auto AndAlso ConnectionEvent(Connections(x).value("Device"), Connections(x).Id, "CONNECTED", Nothing) Then
							LinkedConnectionEvent(Connections(x), "CONNECTED")
						End If
					' With Step 10, a connected leg has a 0.01 × 10 = 10% chance per tick of
					' hanging up. When DemoExts is set, only legs on those extensions are hung up.
					Case "CONNECTED"
						If m_Auto AndAlso Rnd() < 0.01 * m_Step Then
							If Len(m_AutoExts) = 0 OrElse InStr("," & m_AutoExts & ",", "," & Connections(x).value("Device") & ",") > 0 Then
								ConnectionEvent(Connections(x).value("Device"), Connections(x).Id, "CLEARED", Nothing)
								LinkedConnectionEvent(Connections(x), "CLEARED")
							End If
						End If
				End Select
			End If
NextX:
		Next

		If Len(sExt) > 0 Then
			Packet = New dbPacket
			Packet.value("Device") = sExt
			Packet.value("Command") = "Makecall"
			' Half of the generated calls get a "*" prefix, which ConnectionCommand treats as
			' inbound. The rest are outbound to a random number from the list.
			Packet.value("Destination") = IIf(Rnd() < 0.5, "*", "") & Trim(CStr(m_Numbers(Int(Rnd() * m_Numbers.Length))))
			ConnectionCommand(Packet)
		End If
		intIn = 0

		Exit Sub

MyError:
		DealError(Err.Description & " @ Timer_Tick")
		Resume Next

	End Sub

End Class
