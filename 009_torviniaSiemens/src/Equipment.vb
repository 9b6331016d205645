' Connects to a telephone switch over a CSTA-style TCP session, keeps its own table of live calls,
' and reports everything to the host as EquipmentEvent packets. Host calls such as Monitor,
' ConnectionCommand, FeatureCommand and AgentCommand build request bytes with Csta.csPack,
' register an invoke id through NextInvokeId, and send them through S5Send and S2Send. Incoming
' bytes reach m_Session_AsyncData, which splits them into frames for CstaReceived; Csta.ParseCsta
' parses each frame and ProcessCsta handles it under EventSynch. Replies go to ProcessResponse,
' which matches invoke ids back to Requests and fills Monitors. Initialize must run before
' Connect, and the session's Connected event starts the login that later brings in the keep-alive
' worker.
Imports System.Threading
Imports System.IO
Imports System.Xml

''' <summary>
''' The host drives the class through IEquipment calls and receives all output through the
''' EquipmentEvent declared in the partial class, raised only from RaisePoolEvent and
''' RaiseDelayEvent.
''' </summary>
Public Class Equipment : Implements UCClient.Interfaces.IEquipment
	''' <summary>
	''' The connection(s) to the ACD
	''' </summary>
	Public Connections(0) As Connection
	''' <summary>
	''' Stamped on every posted event and wrapped from 100000 back to 1. It is incremented from
	''' several threads without a lock.
	''' </summary>
	Dim EventNo As Integer = 0
	Protected m_Id As String = ""
	''' <summary>
	''' Debug levels as used below: above 0 sends PostEquipmentInformation text to diagnostics, 3 or
	''' more writes the per-device log files and hex traces of sent and received frames, and above 4
	''' also writes one trace file per connection.
	''' </summary>
	Public m_Debug As Integer = 0
	Public m_DebugDir As String = ""
	''' <summary>
	''' Replaced by Initialize; Connect and GetDirectory_Worker read their settings from it.
	''' </summary>
	Friend m_Config As New UCClient.dbPacket
	''' <summary>
	''' MonitorWait is True while one monitor request is still waiting for its answer, and
	''' MonitorTodo queues later requests as "device,class;" entries until ProcessResponse asks for
	''' the next one.
	''' </summary>
	Dim MonitorWait As Boolean = False
	Dim MonitorTodo As String = ""
	''' <summary>
	''' Same one-at-a-time queue as MonitorWait and MonitorTodo, for snapshots, with plain "device;"
	''' entries.
	''' </summary>
	Dim SnapshotWait As Boolean = False
	Dim SnapshotTodo As String = ""
	Dim m_Disconnect As Boolean = False
	''' <summary>
	''' While False, PostConnectionEvent raises connection events on the calling thread, so they
	''' stay in the order ProcessCsta produced them. It starts False.
	''' </summary>
	Dim m_EventPool As Boolean = False
	''' <summary>
	''' Declared WithEvents so the m_Session_AsyncEvent, AsyncResponse and AsyncData handlers below
	''' are bound to whichever session Connect creates.
	''' </summary>
	Dim WithEvents m_Session As UCClient.ClientTcpSession
	Dim m_Ip As String = ""
	Dim m_Ip2 As String = ""
	''' <summary>
	''' Credentials packed into the login packet by S5Start. Connect replaces them only when the
	''' switch type is the business type.
	''' </summary>
	Dim m_User As String = "AMHOST"
	Dim m_Password As String = "PASSWORD"
	Dim m_Dir As New UCClient.dbPacket
	Dim m_Port As Integer
	Dim m_Quit As Boolean = False
	''' <summary>
	''' Holds bytes received but not yet consumed as whole frames. m_BufferLen counts the valid
	''' bytes and can be smaller than the array.
	''' </summary>
	Dim m_Buffer(0) As Byte
	Dim m_BufferLen As Integer = 0
	Dim m_IsBusiness As Boolean = False
	Dim m_IsHoome As Boolean = False
	Dim m_IsMDS As Boolean = False
	Dim m_RemoveTrunkIn As Boolean = False
	Dim m_RemoveTrunkOut As Boolean = False
	''' <summary>
	''' Lock taken around ProcessCsta so frames from overlapping receive callbacks update
	''' Connections and Monitors one at a time.
	''' </summary>
	Dim EventSynch As New Object
	''' <summary>
	''' Node prefix that ProcessCsta strips from the front of the subject, caller and called
	''' numbers.
	''' </summary>
	Dim m_Node As String = ""
	''' <summary>
	''' Trunk access prefix stripped from caller and called numbers when m_RemoveTrunkIn or
	''' m_RemoveTrunkOut is set. A caller number equal to the prefix alone is blanked before
	''' posting.
	''' </summary>
	Dim TrunkAccess As String = ""
	''' <summary>
	''' Set False on each session connect and True by the first successful monitor answer.
	''' KeepAlive_Worker closes the session if it is still False 30 seconds after login.
	''' </summary>
	Dim m_Ready As Boolean = False
	''' <summary>
	''' Serialises the send-and-pause sequence in Monitor so bursts of monitor and status requests
	''' reach the switch spaced out.
	''' </summary>
	Dim mrSlow As New Object

	''' <summary>
	''' Maps the monitor cross-reference number returned by the switch to the monitored device.
	''' ProcessResponse fills it and removes from it, ProcessCsta reads it to find which device an
	''' event belongs to, and Unmonitor searches it by value.
	''' </summary>
	Dim Monitors As New Dictionary(Of Integer, String)
	''' <summary>
	''' Invoke id to request text, either "Kind:device" for internal requests or the host's
	''' RequestId. ProcessResponse removes each entry when its answer arrives.
	''' </summary>
	Public Requests As New Dictionary(Of Integer, String)

	''' <summary>
	''' Post information regarding the equipment, such as a successful login
	''' </summary>
	''' <param name="sText"></param>
	Public Sub PostEquipmentInformation(ByVal sText As String)
		' Every method in this class uses On Error GoTo ErrorHandler with Resume Next. A failing
		' statement is reported through DealError and execution continues with the statement after
		' it, so later lines can run with partly set values.
		On Error GoTo ErrorHandler

		Dim xPacket As New UCClient.dbPacket

		xPacket.Value("Values\Text") = sText

		' Information goes to the diagnostics output only when debugging is on, and to the shared
		' "All" device log only at level 3 or more through DebugOutput.
		If m_Debug > 0 Then DiagnosticsOutput(sText, "", "", "")
		DebugOutput("All", "Info: " & sText)

		PostEquipmentEvent("Information", xPacket)

		Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PostEquipmentInformation")
        Resume Next
    End Sub

	''' <summary>
	''' Post an equipment error
	''' </summary>
	''' <param name="sText"></param>
	''' <remarks></remarks>
	Public Sub PostEquipmentError(ByVal sText As String)
		On Error GoTo ErrorHandler

		Dim xPacket As New UCClient.dbPacket

		xPacket.Value("Values\Text") = sText
		' Only error packets carry the Translate flag set to "1".
		xPacket.Value("Translate") = "1"

		DebugOutput("Error", sText)

		PostEquipmentEvent("Error", xPacket)

		Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PostEquipmentError")
        Resume Next
    End Sub

	''' <summary>
	''' Post change in state of equipment
	''' </summary>
	''' <param name="sState"></param>
	Public Sub PostEquipmentState(ByVal sState As String)
		On Error GoTo ErrorHandler

		Dim xPacket As New UCClient.dbPacket

			' Equipment state changes leave as an equipment-level "Update" event with Values\State
			' set, the same shape ProcessCsta uses for CONNECTED and DISCONNECTED.
			xPacket.Value("Values\State") = sState
		DebugOutput("All", "State: " & sState)
        PostEquipmentEvent("Update", xPacket)

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PostEquipmentState")
        Resume Next
    End Sub

	''' <summary>
	''' Post an equipment level event (not associated with a device or connection)
	''' </summary>
	''' <param name="sEvent"></param>
	''' <param name="Vars"></param>
	Public Sub PostEquipmentEvent(ByVal sEvent As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
		On Error GoTo ErrorHandler

		' The stamping below is applied to a fresh packet or to the result of Clone, not to the
		' packet the caller passed in. This matters for callers such as ProcessDirectory, which
		' passes m_Dir.
		If Vars Is Nothing Then
			Vars = New UCClient.dbPacket
		Else
			Vars = Vars.Clone("")
		End If

		' With EventNo at 99999 the next two events get 100000 and then 1, so numbers run from 1
		' to 100000.
		EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
		Vars.Value("EventNo") = EventNo
		Vars.Value("Event") = sEvent
		Vars.Value("Entity") = "EQUIPMENT"
        DebugOutput("Event", sEvent & ": " & Vars.OuterXml)

        ' Equipment events are always raised on a pool thread, so the caller does not block on the
        ' host's handler. Pool work items may run in any order.
        ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PostEquipmentEvent")
        Resume Next
    End Sub

	''' <summary>
	''' Post a device event (i.e. Extension)
	''' </summary>
	''' <param name="sEvent"></param>
	''' <param name="sDevice"></param>
	''' <param name="Vars"></param>
	Public Sub PostDeviceEvent(ByVal sEvent As String, ByVal sDevice As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
		On Error GoTo ErrorHandler

		' Unlike the equipment and connection versions, the passed packet itself receives the
		' EventNo, Event, Entity and Device fields. A call with an empty device returns before any
		' of them are set.
		If Vars Is Nothing Then Vars = New UCClient.dbPacket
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
	''' Post a connection event (i.e. Call,0160)
	''' </summary>
	''' <param name="sDevice"></param>
	''' <param name="ConnId"></param>
	''' <param name="sState"></param>
	''' <param name="Vars"></param>
	Public Sub PostConnectionEvent(ByVal sDevice As String, ByVal ConnId As String, ByVal sState As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
		On Error GoTo ErrorHandler

		' A device and a connection id are both required. The id "*" is allowed and acts as a
		' wildcard in the search below.
		If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Exit Sub
		' Invalid packets are treated as absent. Otherwise later changes to Vars do not touch the
		' caller's packet directly.
		If Vars Is Nothing OrElse Vars.Valid = False Then
			Vars = New UCClient.dbPacket
		Else
			Vars = Vars.Clone("")
		End If

		'Slightly clunky to match up to the BCS states of updating, onhold etc to ours private states
		If UCase(sState) = "CLEARED" Then
			' State mapping: "CLEARED" becomes a Remove event, a leading underscore makes a
			' Private event with the rest as Private\State (for example "_Busy" gives "Busy"), and
			' anything else is an Update that sets State unless the state is the literal UPDATE.
			Vars.Value("Event") = "Remove"
		ElseIf Left(sState, 1) = "_" Then
			Vars.Value("Event") = "Private"
			Vars.Value("Private\State") = Mid(sState, 2)
		Else
			Vars.Value("Event") = "Update"

			If UCase(sState) <> "UPDATE" Then Vars.Value("State") = sState
		End If

		Vars.Value("Device") = sDevice
		' PreviousConnection names an existing row to rename to ConnId: either an exact id such as
		' "201-45" or "#" plus a state such as "#HELD", meaning a row on this device in that
		' state.
		Dim iCon As Integer, sPreviousConnection As String = Vars.Value("PreviousConnection")
		Dim iOrId As Integer, sUpdate As String

		Dim Con As Connection

        ' The loop below finds the row for ConnId, renames a row named by PreviousConnection, runs
        ' wildcard clears, and records in iOrId the first empty slot for reuse.
        If Len(ConnId) > 0 Then
            iOrId = 0
            For iCon = 1 To UBound(Connections)
                ' An exact id match leaves the loop with iCon pointing at the row. This check
                ' comes before the PreviousConnection test, so an existing row for the new id wins
                ' over a rename.
                If Connections(iCon).Id = ConnId Then Exit For

                ' A row matches PreviousConnection either by id or, for "#STATE", by device and
                ' state. For example "#HELD" on device 201 picks the first row whose Device is 201
                ' and whose State is HELD. Rows that do not match jump to Skip.
                If Len(sPreviousConnection) > 0 Then
                    If Connections(iCon).Id = sPreviousConnection Then
                    ElseIf Left(sPreviousConnection, 1) = "#" Then
                        If Connections(iCon).Value("Device") = sDevice AndAlso Connections(iCon).Value("State") = Mid(sPreviousConnection, 2) Then
                        Else
                            GoTo Skip
                        End If
                    Else
                        GoTo Skip
                    End If

                    ' The matched row keeps its data and only takes the new id, so the call
                    ' continues under the id reported after a transfer or conference.
                    Connections(iCon).Value("Id") = ConnId
                    Exit For
                End If
Skip:
                ' Wildcard clear: with ConnId "*", each row with an id on this device (or on any
                ' device when sDevice is "*") is cleared through a recursive call. iOrId is set to
                ' -1 so this call itself posts nothing afterwards.
                If UCase(sState) = "CLEARED" Then
                    If ConnId = "*" And Len(Connections(iCon).Id) > 0 Then
                        If sDevice = "*" Or Connections(iCon).Value("Device") = sDevice Then
                            PostConnectionEvent(Connections(iCon).Value("Device"), Connections(iCon).Id, "CLEARED")
                            iOrId = -1
                        End If
                    End If
                End If
                ' Remembers the first empty slot. For example, with slots 1 and 3 in use and slot
                ' 2 empty, iOrId becomes 2.
                If iOrId = 0 AndAlso Len(Connections(iCon).Id) = 0 Then iOrId = iCon
            Next
            ' Wildcard clears end here. Each cleared row has already posted its own Remove event.
            If iOrId = -1 Then Exit Sub

            ' The For loop ran to the end, so iCon is UBound + 1 and no row exists for this id.
            If iCon > UBound(Connections) Then
                ' _NoCreate stops unknown connections from being created. A plain UPDATE for an
                ' unknown call is dropped unless it is renaming through PreviousConnection, in
                ' which case the new row is posted as CREATED.
                If IsTrue(Vars.Value("_NoCreate")) = True Then Exit Sub
                If UCase(sState) = "UPDATE" Then
                    If Len(sPreviousConnection) = 0 Then Exit Sub
                    sState = "CREATED"
                End If
                ' Reuses an empty slot when one was seen. Otherwise the array grows by exactly
                ' one: with UBound 3, iCon is 4 and the array becomes 0 to 4.
                If iOrId > 0 Then
                    iCon = iOrId
                Else
                    ReDim Preserve Connections(iCon)
                    Connections(iCon) = New Connection
                End If
                Connections(iCon).Value("DynamicId") = Vars.Value("DynamicId")
                Connections(iCon).Value("Id") = ConnId
                Connections(iCon).Value("Start") = Now
				Connections(iCon).Value("Device") = sDevice
				Connections(iCon).Created = Now
            End If
        End If

		' A row marked HIDDEN swallows every later event except CLEARED, which is checked
		' case-sensitively here.
		If sState <> "CLEARED" Then
			If Connections(iCon).Value("State") = "HIDDEN" Then Exit Sub
		End If

		' Dialed digits accumulate on the row instead of being posted one by one. Force lets them
		' accumulate even on a connected call.
		If UCase(sState) = "DIALEDDIGIT" Then
			Dim bForce As Boolean = IsTrue(Vars.Value("Force"))

            If bForce = True Or UCase(Connections(iCon).Value("State")) <> "CONNECTED" Then
                Connections(iCon).Value("DialedDigits") &= Vars.Value("Digit")
                Connections(iCon).Value("_DigitXfer") = "1"
            End If

			' Each digit queues a SendDialedDigit check and returns without raising an event. Only
			' the worker that still sees the same digit count after its wait posts CalledTel.
			Threading.ThreadPool.QueueUserWorkItem(AddressOf SendDialedDigit, Connections(iCon))
			Exit Sub
		Else
			' ACTIVE is posted as an UPDATE. Other CONNECTED calls on the same device are first
			' posted as HELDXFER, and if this call was HELD or HELDXFER it is reported as
			' CONNECTED.
			If UCase(sState) = "ACTIVE" Then
				sState = "UPDATE"
                Vars.Value("State") = sState
                For Each Con In Connections
                    If Con Is Nothing Then
                    ElseIf Con.Value("Device") = sDevice And Con.Value("State") = "CONNECTED" And Con.Id <> ConnId Then
                        PostConnectionEvent(sDevice, Con.Id, "HELDXFER")
                    ElseIf Con.Value("Device") = sDevice And (Con.Value("State") = "HELD" Or Con.Value("State") = "HELDXFER") And Con.Id = ConnId Then
                        Vars.Value("State") = "CONNECTED"
                    End If
                Next
            Else
                ' On connection, digits collected while dialing become the called number and are
                ' cleared from the row, so a later connect does not report them again.
                If UCase(sState) = "CONNECTED" Then
                    sUpdate = Connections(iCon).Value("DialedDigits")

                    If Len(sUpdate) > 0 Then
                        Vars.Value("CalledTel") = sUpdate
                        Connections(iCon).Value("DialedDigits") = ""
                    End If
                End If
            End If
            ' Vars is prepared before it is merged into the row: its Id is blanked, and Device and
            ' DynamicId come from the call and the row.
            Vars.Value("Id") = ""
            Vars.Value("Device") = sDevice
            Vars.Value("DynamicId") = Connections(iCon).Value("DynamicId")
			Connections(iCon).Merge(Vars, False)
			' An explicit state is stored on the row. An empty or UPDATE state instead copies the
			' row's current state into the event, so listeners always receive a State.
			If Len(sState) > 0 And UCase(sState) <> "UPDATE" Then
				Connections(iCon).Value("State") = sState
			Else
				Vars.Value("State") = Connections(iCon).Value("State")
			End If
            If UCase(sState) = "CLEARED" Then
                Connections(iCon) = New Connection
			ElseIf UCase(sState) = "HIDDEN" Then
				Vars.Value("Event") = "Remove"
			End If
		End If

		' Stamped after the state handling, so the wildcard and dialed-digit paths, which return
		' earlier, use no event number here.
		EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
		Vars.Value("EventNo") = EventNo
		Vars.Value("Entity") = "CONNECTION"
		Vars.Value("Connection") = ConnId

		' The per-call trace file name is built from ConnId with / : * < > replaced by
		' underscores, so "201-45" writes to "Conn201-45.txt" in the debug folder.
		If m_Debug > 4 And ConnId <> "*" Then My.Computer.FileSystem.WriteAllText(m_DebugDir & "Conn" & Replace(Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_"), "*", "_"), "<", "_"), ">", "_") & ".txt", Now.ToLongTimeString & "." & Now.Millisecond & ": " & Vars.OuterXml & vbCrLf, True)

        ' DontSend keeps the row updated but suppresses the event.
        If IsTrue(Vars.Value("DontSend")) = True Then Exit Sub
        ' Delay is read as milliseconds. RaiseDelayEvent sleeps for it on a pool thread, so
        ' delayed events can arrive after later undelayed ones.
        If Val(Vars.Value("Delay")) > 0 Then
            Threading.ThreadPool.QueueUserWorkItem(AddressOf RaiseDelayEvent, Vars)
        Else
            If m_EventPool = True Then
                ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
            Else
                RaisePoolEvent(Vars)
            End If
        End If
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PostConnectionEvent")
        Resume Next
    End Sub

	''' <summary>
	''' Get a connection object
	''' </summary>
	''' <param name="sDevice"></param>
	''' <param name="ConnId"></param>
	''' <returns></returns>
	Public Function GetConnection(ByVal sDevice As String, ByVal ConnId As String) As Connection
		On Error GoTo ErrorHandler

		' Returns Nothing, the function's default, when either argument is empty or no row
		' matches.
		If Len(sDevice) = 0 OrElse Len(ConnId) = 0 Then Exit Function

		For iCon As Integer = 1 To UBound(Connections)
			If Connections(iCon) Is Nothing Then Continue For
			' Rows with an empty Id are skipped (Nothing compares as zero here), which leaves out
			' cleared slots.
			If Len(Connections(iCon).Id) = Nothing Then Continue For
			If Connections(iCon).Value("Device") <> sDevice Then Continue For
			' An id of "#" plus a state, such as "#HELD", returns the first row on the device in
			' that state. ProcessCsta uses this to find a held call. A device name starting with
			' "#" turns this off.
			If Left(ConnId, 1) = "#" AndAlso Left(sDevice, 1) <> "#" Then
				If Connections(iCon).Value("State") = Mid(ConnId, 2) Then Return Connections(iCon)
			Else
				If Connections(iCon).Id = ConnId Then Return Connections(iCon)
			End If
		Next
		Exit Function

ErrorHandler:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function

	''' <summary>
	''' Get connection using CTI Id
	''' </summary>
	''' <param name="sDevice"></param>
	''' <param name="hDevice"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetConnection(ByVal sDevice As String, ByVal hDevice As UInteger) As Connection
		On Error GoTo ErrorHandler

		' Handle 0 is treated as no connection and returns Nothing.
		If Len(sDevice) = 0 OrElse hDevice = 0 Then Exit Function

		For iCon As Integer = 1 To UBound(Connections)
			If Connections(iCon) Is Nothing Then Continue For
			If Len(Connections(iCon).Id) = Nothing Then Continue For
			If Connections(iCon).Value("Device") <> sDevice Then Continue For
			' Val reads only the leading number of the Id, so an Id of "201-45" compares as 201.
			If Val(Connections(iCon).Id & "") = hDevice Then Return Connections(iCon)
		Next

		Exit Function

ErrorHandler:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function

	''' <summary>
	''' Has the WaitCallback shape so it can be queued on the thread pool. PostConnectionEvent also
	''' calls it directly to raise events in order.
	''' </summary>
	Public Sub RaisePoolEvent(ByVal state As Object)
		On Error GoTo ErrorHandler

		Dim obj As UCClient.dbPacket = state
		RaiseEvent EquipmentEvent(obj)

		Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  RaisePoolEvent")
        Resume Next
    End Sub

	Public Sub RaiseDelayEvent(ByVal state As Object)
		On Error GoTo ErrorHandler

		Dim obj As UCClient.dbPacket = state

		' Blocks a pool thread for the Delay milliseconds before raising the event.
		Thread.Sleep(obj.Value("Delay"))

		RaiseEvent EquipmentEvent(obj)

		Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  RaiseDelayEvent")
        Resume Next
    End Sub

	''' <summary>
	''' Same delayed pattern as RaiseDelayEvent, but the packet is handed to ConnectionCommand after
	''' the sleep.
	''' </summary>
	Public Sub RaiseDelayCommand(ByVal state As Object)
		On Error GoTo ErrorHandler

		Dim obj As UCClient.dbPacket = state

		Thread.Sleep(obj.Value("Delay"))

		ConnectionCommand(obj)

		Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  RaiseDelayCommand")
        Resume Next
    End Sub

	Public Sub SendDialedDigit(ByVal state As Object)
		On Error GoTo ErrorHandler

        ' Works on the shared Connection object, so it sees digits appended by later DIALEDDIGIT
        ' calls during its wait.
        Dim Con As Connection = state, sDigits As String = Con.Value("DialedDigits")

        If Len(sDigits) = 0 Then Exit Sub

		' The event is never set, so WaitOne simply waits the full 3 seconds.
		Dim MyEvent As New Threading.ManualResetEvent(False)
		MyEvent.WaitOne(3000)

        ' Stops if the call connected during the wait, because PostConnectionEvent's CONNECTED
        ' path reports the digits itself.
        If UCase(Con.Value("Values\State")) = "CONNECTED" Then Exit Sub
        ' Debounce: with digits "2", "0", "1" arriving within 3 seconds, the first two workers see
        ' the length change and stop, and only the last one posts "201".
        If Len(sDigits) <> Len(Con.Value("DialedDigits")) Then Exit Sub

        ' Reposts the row's current state with CalledTel set.
        PostConnectionEvent(Con.Value("Device"), Con.Id, Con.Value("State"), New UCClient.dbValues("CalledTel=" & sDigits))
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  SendDialedDigit")
        Resume Next
    End Sub

	''' <summary>
	''' Strip out non digits from a phone number
	''' </summary>
	''' <param name="Txt"></param>
	''' <remarks></remarks>
	Protected Function DigitsOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
		' Keeps 0-9, * and #. With AllowSpace it also keeps . ( ) + when the next non-space
		' character is a digit, and single spaces. For example "+44 (0)20" stays "+44 (0)20" with
		' AllowSpace and becomes "44020" without it.
		On Error GoTo ErrorHandler

		Dim Out As String = ""

		Do Until Len(Txt) = 0
			' InStr returns a position, so any nonzero position counts as True.
			If InStr("0123456789*#", Left(Txt, 1)) Then Out = Out & Left(Txt, 1)
			' The "x" appended after the lookahead stops an empty rest from matching, so
			' punctuation at the end of the text is always dropped.
			If AllowSpace And InStr(".()+", Left(Txt, 1)) And InStr("0123456789", Left(Trim(Mid(Txt, 2, 10)) & "x", 1)) > 0 Then Out = Out & Left(Txt, 1)
			' A space is added only when Out does not already end in one and is not empty, so runs
			' of spaces collapse and there is no leading space.
			If AllowSpace = True And Left(Txt, 1) = " " And Not Right(" " & Out, 1) = " " Then Out &= " "
			Txt = Mid(Txt, 2)
		Loop
		Return Out

ErrorHandler:
        DealError(Err.Description & "  @  basGlobal.DigitsOnly")
        Resume Next
    End Function

	''' <summary>
	''' Keeps only letters a to z in either case (Text comparison) plus, with AllowSpace, single
	''' spaces. Digits and other characters are dropped.
	''' </summary>
	Protected Function AlphaOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
		On Error GoTo ErrorHandler

		Dim Out As String = ""

		Do Until Len(Txt) = 0
			If InStr("abcdefghijklmnopqrstuvwxyz", Left(Txt, 1), CompareMethod.Text) Then Out = Out & Left(Txt, 1)
			If AllowSpace = True And Left(Txt, 1) = " " And Not Right(" " & Out, 1) = " " Then Out &= " "
			Txt = Mid(Txt, 2)
		Loop

		Return Out

ErrorHandler:
        DealError(Err.Description & "  @  basGlobal.AlphaOnly")
        Resume Next
    End Function

	''' <summary>
	''' Checks whether a monitor command is being worked on
	''' </summary>
	''' <param name="sDevice"></param>
	''' <param name="sClassType"></param>
	''' <returns></returns>
	<Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> ' The host's calls and the event thread's "#Next" share the queue
	Public Function MonitorWaitCheck(ByRef sDevice As String, ByRef sClassType As String) As Boolean
		' Returns True when the caller must not send now, and False when it should send for the
		' (possibly replaced) sDevice and sClassType.
		On Error GoTo ErrorHandler

		' "#Next" comes from ProcessResponse after each monitor answer and pops the head of the
		' queue into the ByRef arguments. For example "201,DT;202,;" gives device "201", class
		' "DT" and leaves "202,;".
		If sDevice = "#Next" Then
			sDevice = Left(MonitorTodo, InStr(MonitorTodo & ";", ";") - 1)
			MonitorTodo = Mid(MonitorTodo, InStr(MonitorTodo & ";", ";") + 1)
			sClassType = Mid(sDevice, InStr(sDevice & ",", ",") + 1)
			sDevice = Left(sDevice, InStr(sDevice & ",", ",") - 1)
			' The queue is empty, so the in-flight flag is cleared and nothing is sent. The next
			' Monitor call then goes straight out.
			If Len(sDevice) = 0 Then
				MonitorWait = False
				Return True
			End If
		ElseIf MonitorWait = True Then
			' While one monitor is outstanding, new requests are only queued, and the host
			' receives PENDING.
			MonitorTodo = MonitorTodo & sDevice & "," & sClassType & ";"
			Return True
		End If

		' Reached for the first request or for a popped entry. It marks a request as in flight,
		' and the caller sends it.
		MonitorWait = True
		Return False

ErrorHandler:
        DealError(Err.Description & " @ Equipment.MonitorWaitCheck")
        Resume Next
    End Function

	''' <summary>
	''' Checks whether a Snapshot is being worked on
	''' </summary>
	''' <param name="sDevice"></param>
	''' <returns></returns>
	Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean
		' Same queue protocol as MonitorWaitCheck, but without a class type: "#Next" pops one
		' device from SnapshotTodo, and a busy state appends "device;".
		On Error GoTo ErrorHandler

		If sDevice = "#Next" Then
			sDevice = Left(SnapshotTodo, InStr(SnapshotTodo & ";", ";") - 1)
			SnapshotTodo = Mid(SnapshotTodo, InStr(SnapshotTodo & ";", ";") + 1)
			If Len(sDevice) = 0 Then
				SnapshotWait = False
				Return True
			End If
		ElseIf SnapshotWait = True Then
			SnapshotTodo = SnapshotTodo & sDevice & ";"
			Return True
		End If

		SnapshotWait = True
		Return False

ErrorHandler:
        DealError(Err.Description & " @ Equipment.SnapshotWaitCheck")
        Resume Next
    End Function

	''' <summary>
	''' Outputs events to the device and error logs if we are in debug mode
	''' </summary>
	''' <param name="sDevice"></param>
	''' <param name="sText"></param>
	Public Sub DebugOutput(ByVal sDevice As String, ByVal sText As String)
		On Error GoTo ErrorHandler

		' Below level 3 nothing is written.
		If m_Debug < 3 Then Exit Sub

		' Past this point write failures are ignored instead of going to DealError.
		On Error Resume Next

		' Device names become file names by replacing / with _, * with - and : with ., then @ with
		' _. For example "*" logs to "Dev-.txt".
		Dim sFile As String = m_DebugDir & "Dev" & Replace(Replace(Replace(sDevice, "/", "_"), "*", "-"), ":", ".") & ".txt"
		sFile = Replace(sFile, "@", "_")
		' Deletes a log once it exceeds 10,000,000 bytes, so logging restarts in a fresh file.
		If File.Exists(sFile) Then If FileLen(sFile) > 10000000 Then Kill(sFile)

		My.Computer.FileSystem.WriteAllText(sFile, Now.ToString & "  " & sText & vbCrLf, True)

		Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ Equipment.DebugOutput")
        Resume Next
    End Sub

    Public Overloads Property DebugMode() As Integer Implements UCClient.Interfaces.IEquipment.DebugMode
        Get
            Return m_Debug
        End Get
        Set(ByVal value As Integer)
            ' Setting the mode also fixes the log folder under the application directory and
            ' creates it if needed. Folder creation errors are ignored.
            m_Debug = value
            m_DebugDir = My.Application.Info.DirectoryPath & "\Log\"
            On Error Resume Next
            If Not My.Computer.FileSystem.DirectoryExists(m_DebugDir) Then MkDir(m_DebugDir)
        End Set
    End Property

#Region "Interface functions"
    ''' <summary>
    ''' Configures the equipment using a provided client configuration
    ''' </summary>
    ''' <param name="Config"></param>
    ''' <returns></returns>
    Public Function Configure(ByVal Config As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Configure
        On Error GoTo ErrorHandler
        ' frmConfig and this method exchange the configuration through EquipmentGlobal.ConfigTemp.
        ' Whatever ConfigTemp holds once the modal dialog closes is returned as the result.
        Dim Conf As New frmConfig

        EquipmentGlobal.ConfigTemp = Config

        Conf.ShowDialog()
        Conf.Dispose()

        Return New UCClient.dbResult("SUCCESS", EquipmentGlobal.ConfigTemp)

ErrorHandler:
        DealError(Err.Description & " @ Configure")
        Resume Next
    End Function

    ''' <summary>
    ''' Connect to the PBX
    ''' </summary>
    ''' <returns></returns>
    Public Function Connect() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Connect
		On Error GoTo ErrorHandler

		Dim Packet As New UCClient.dbPacket

		' Switch type flags come from a case-insensitive comparison of PbxFullType. They decide
		' the port defaults, trunk prefix removal, frame layout and directory method used
		' everywhere below.
		m_IsHoome = (UCase(m_Config.Value("PbxFullType", "")) = "SIEMENS OPENSCAPE OFFICE" Or UCase(m_Config.Value("PbxFullType", "")) = "UNIFY OPENSCAPE OFFICE")
		m_IsBusiness = (UCase(m_Config.Value("PbxFullType", "")) = "SIEMENS OPENSCAPE BUSINESS" Or UCase(m_Config.Value("PbxFullType", "")) = "UNIFY OPENSCAPE BUSINESS")
		m_Is4000 = (UCase(m_Config.Value("PbxFullType", "")) = "SIEMENS 4000" Or UCase(m_Config.Value("PbxFullType", "")) = "UNIFY 4000")
		m_IsMDS = (UCase(m_Config.Value("PbxFullType", "")) = "MDS CLOUD")

		' m_Ip keeps the configured address for SNMP, and m_Ip2 is the address the session
		' connects to. Only the business type reads a separate Ip2 and its own credentials.
		m_Ip = Trim(m_Config.Value("Ip", ""))
		m_Ip2 = m_Ip
		If m_IsBusiness = True Then
			m_Ip2 = Trim(m_Config.Value("Ip2", ""))
			m_User = Trim(m_Config.Value("User", ""))
			m_Password = Trim(m_Config.Value("Password", ""))
		End If

		If m_Is4000 = True Then
			' Port choice: the m_Is4000 type uses Port (default 1040). Others use CstaPort, then
			' Port, then 8800 for m_IsHoome or business types and 7001 otherwise.
			m_Port = Val(m_Config.Value("Port", "1040"))
		Else
			m_Port = Val(m_Config.Value("CstaPort", m_Config.Value("Port", IIf(m_IsHoome = True Or m_IsBusiness = True, "8800", "7001"))))
		End If

		' Username, when present, overrides the User value read above for business types.
		If m_IsBusiness = True Then
			m_User = m_Config.Value("Username", m_User)
			m_Password = m_Config.Value("Password", m_Password)
		End If

		' Trunk prefix removal is on by default for some switch types. The RemoveTrunkIn and
		' RemoveTrunkOut settings can only switch it on, never off.
		m_RemoveTrunkIn = m_IsHoome = True Or m_IsBusiness = True
		m_RemoveTrunkOut = m_IsHoome = True Or m_Is4000 = True Or m_IsBusiness = True
		If IsTrue(m_Config.Value("RemoveTrunkIn", "0")) = True Then m_RemoveTrunkIn = True
		If IsTrue(m_Config.Value("RemoveTrunkOut", "0")) = True Then m_RemoveTrunkOut = True

		' A ":port" suffix on the session address overrides the port chosen above. For example Ip
		' "pbx:9000" on a non-business type gives m_Ip2 "pbx" and port 9000.
		m_Ip = Left(m_Ip, InStr(m_Ip & ":", ":") - 1)
		If InStr(m_Ip2, ":") > 0 Then
			m_Port = Val(Mid(m_Ip2, InStr(m_Ip2, ":") + 1))
			m_Ip2 = Left(m_Ip2, InStr(m_Ip2, ":") - 1)
		End If

		' Clears the monitor-in-flight flag so monitoring can start after a reconnect. Entries
		' already in MonitorTodo are kept.
		MonitorWait = False
		m_Node = m_Config.Value("Node", "")
		' The session's Connected event calls S5Start to log in, and the SYSTEMLOGIN answer later
		' posts the CONNECTED state. Until then the host only receives PENDING.
		m_Session = New UCClient.ClientTcpSession(m_Ip2, m_Port, "Connect", UCClient.TcpSession.ClientSessionType.Binary, False)
		PostEquipmentInformation("Connecting to " & m_Ip2 & ":" & m_Port)

		Return New UCClient.dbResult("PENDING")

ErrorHandler:
        DealError(Err.Description & " @ Connect")
        Resume Next
    End Function

	''' <summary>
	''' Keep alive thread
	''' </summary>
	Public Sub KeepAlive_Worker(ByVal state As Object)
		' Started once per successful SYSTEMLOGIN. It runs until m_Quit is set or the first check
		' fails.
		On Error GoTo ErrorHandler

		Dim Str As String

		Str = Space(100)

		Do Until m_Quit = True
			' Every 30 seconds it checks that at least one monitor has succeeded, then sends a
			' status message to keep the link alive.
			Thread.Sleep(30000)

			' No successful monitor by now means the login did not lead to a usable link, so the
			' session is closed and the worker ends.
			If m_Ready = False Then
				PostEquipmentInformation("Could not monitor")
				m_Session.Close()
				Exit Sub
			End If

			SendStatusMessage()
		Loop

		Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ KeepAlive_Worker")
        Resume Next
    End Sub

    ''' <summary>
    ''' Disconnect from PBX
    ''' </summary>
    ''' <returns></returns>
    Public Function Disconnect() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Disconnect
		On Error GoTo ErrorHandler

		Dim Packet As New UCClient.dbPacket
		PostEquipmentInformation("Disconnecting")
		' m_Quit stops the keep-alive loop at its next wake-up, up to 30 seconds later.
		m_Quit = True
		m_Session.Close()
		Return New UCClient.dbResult("SUCCESS")

ErrorHandler:
        DealError(Err.Description & " @ Disconnect")
        Resume Next
    End Function

	''' <summary>
	''' Send a feature command to the PBX
	''' </summary>
	''' <param name="Packet"></param>
	''' <returns></returns>
	Public Function FeatureCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.FeatureCommand
		On Error GoTo ErrorHandler

		Dim S2, S5, sDevice As String, sState As String
		' The host's RequestId is registered as the invoke id's request text. ProcessResponse
		' looks it up but does not post it back, since it matches none of the internal kinds.
		Dim sRequestId As String = Packet.Value("RequestId", "")
		Dim sData, sValue As String

		Select Case UCase(Packet.Value("Feature"))
			Case "DND"
				sDevice = Packet.Value("Device")
				sState = Packet.Value("State")
				' Both features send a packet built from nested csPack calls, with the device and
				' a value block, under a fresh invoke id.
				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 316, 0)
				sData = Csta.csPack(48, Csta.csPack(128, Packet.Value("Device")))
				' An IsTrue State sends 255 and anything else sends 0.
				sValue = Csta.csPack(1, IIf(IsTrue(sState) = True, 255, 0))
				S5 = Csta.csPack(48, sData & sValue, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)
			Case "FORWARD"
				sDevice = Packet.Value("Device")
				sState = Packet.Value("State")
				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 317, 0)
				sData = Csta.csPack(48, Csta.csPack(128, Packet.Value("Device")))
				sValue = Csta.csPack(10, 0, 0)
				' An empty State or OFF sends the off flag with "0" as the destination. Any other
				' State is sent as the forward destination with the on flag.
				If Len(sState) = 0 Or UCase(sState) = "OFF" Then
					sValue &= Csta.csPack(1, 0, 0)
					sValue &= Csta.csPack(48, Csta.csPack(128, "0", 0), 0)
				Else
					sValue &= Csta.csPack(1, 255, 0)
					sValue &= Csta.csPack(48, Csta.csPack(128, sState, 0), 0)
				End If
				S5 = Csta.csPack(48, sData & sValue, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)
			' Unknown features return FAILURE at once and nothing is sent.
			Case Else
				Return New UCClient.dbResult("FAILURE", "COMMANDNOTSUPPORTED")
		End Select

		Return New UCClient.dbResult("PENDING")

ErrorHandler:
        DealError(Err.Description & " @ FeatureCommand")
        Resume Next
    End Function

    Public Function GetProperty(ByVal sProperty As String) As Object Implements UCClient.Interfaces.IEquipment.GetProperty
		On Error GoTo ErrorHandler

		' Only CONFIGURATION and CAPABILITIES are recognised. Other names return Nothing.
		Select Case UCase(sProperty)
			Case "CONFIGURATION"
				Return m_Config
			Case "CAPABILITIES"
				Return New UCClient.dbPacket("Capabilities", "Agent=Yes,AgentLogin=AgentId,AgentLogout=,BlindTransfer=Yes,ClearHold=Yes,Conference=Yes,Deflect=Yes,Pickup=Yes,VoiceMail=Yes,Volume=No")
		End Select

		Exit Function

ErrorHandler:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Function

	Public Sub SetProperty(ByVal sProperty As String, ByVal oValue As Object) Implements UCClient.Interfaces.IEquipment.SetProperty
		On Error GoTo ErrorHandler

		' Every property is accepted and ignored.
		Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Sub

    ''' <summary>
    ''' Initialise object, optionally returning a configuration wizard
    ''' </summary>
    ''' <param name="Config"></param>
    ''' <returns></returns>
    Public Function Initialize(ByVal Config As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Initialize
        On Error GoTo ErrorHandler

        ' TrunkAccess is read only here, so a new prefix takes effect only after another
        ' Initialize.
        m_Config = Config
        TrunkAccess = m_Config.Value("TrunkAccess")

        Return New UCClient.dbResult("SUCCESS")

ErrorHandler:
        DealError(Err.Description & " @ Initialize")
        Resume Next
    End Function

    ''' <summary>
    ''' Get directory
    ''' </summary>
    ''' <returns></returns>
    Public Function GetDirectory() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.GetDirectory
		On Error GoTo ErrorHandler

		If m_Is4000 = True Then
			m_Dir = New UCClient.dbPacket("Directory")
			m_Dir.Value("ToDo") = "5,2,4"
			GetDirectory4000(8)
			Return New UCClient.dbResult("PENDING")
		Else
			PostEquipmentInformation("Fetching directory")
			' Other switch types read the directory over SNMP on a pool thread and post it when
			' done.
			ThreadPool.QueueUserWorkItem(AddressOf GetDirectory_Worker, Nothing)
			Return New UCClient.dbResult("PENDING")
		End If

ErrorHandler:
        DealError(Err.Description & " @ GetDirectory")
        Resume Next
    End Function

    Public Sub GetDirectory4000(ByVal iType As Integer)
        On Error GoTo ErrorHandler

        Select Case iType
            Case 8
                PostEquipmentInformation("Fetching directory: Extensions")
            Case 5
                PostEquipmentInformation("Fetching directory: Trunks")
            Case 2
                PostEquipmentInformation("Fetching directory: Hunt Groups")
            Case 4
                PostEquipmentInformation("Fetching directory: Groups")
            Case 9
                PostEquipmentInformation("Fetching directory: VM Ports")
        End Select

        ' Records which type is being fetched in m_Dir. Answers arrive as SYSTEMDIRECTORY events
        ' handled by ProcessDirectory.
        m_Dir.Value("Current") = iType & ""

        Dim S2, S5 As String

        ' Registered under "Directory" in Requests.
        S2 = Csta.csPack(2, NextInvokeId("Directory"), 0)
        S2 &= Csta.csPack(2, 204, 2)
        S5 = Csta.csPack(48, Csta.csPack(10, iType, 0), 0)
        S5 = Csta.csPack(161, S2 & S5, 0)
        S5Send(S5)

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ GetDirectory2")
        Resume Next
    End Sub

	Public Sub GetDirectory_Worker(ByVal state As Object)
		On Error GoTo ErrorHandler

		' The SNMP read uses m_Ip and the communityName setting (default "public"). The result's
		' Trunks node receives extra entries generated below.
		Dim Packet As UCClient.dbPacket = state, Dirs As UCClient.dbPacket = Snmp.GetSnmpDirectory(m_Ip, m_Config.Value("communityName", "public")), Node As UCClient.dbPacket, xTrunk As UCClient.dbPacket, t As Integer
		' Trunk numbers come from FirstTrunk and LastTrunk with "#" removed, defaulting to 7801
		' and 7830, which gives 30 entries named "Trunk 7801" to "Trunk 7830".
		Dim iStart As Integer = Val(Replace(m_Config.Value("FirstTrunk", "7801"), "#", "")), iEnd As Integer = Val(Replace(m_Config.Value("LastTrunk", "7830"), "#", ""))
		Node = Dirs.SubPacket("Trunks", True)
		For t = iStart To iEnd
			If t <> 0 Then
				xTrunk = New UCClient.dbPacket("Trunk")
				' For m_IsHoome and business types the short name gets a "##" prefix, for example
				' "##7801".
				xTrunk.Value("ShortName") = IIf(m_IsHoome = True Or m_IsBusiness = True, "##", "") & t
				xTrunk.Value("Name") = "Trunk " & t
				' Entries are marked Tentative "1" when FirstTrunk is not configured, that is when
				' the range is the default.
				xTrunk.Value("Tentative") = IIf(Len(m_Config.Value("FirstTrunk")) = 0, "1", "")
				Node.Append(xTrunk)
			End If
		Next
		PostEquipmentEvent("Directory", Dirs)

		Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ GetDirectoryWorker")
        Resume Next
    End Sub

    Public Sub ProcessDirectory(ByVal Packet As UCClient.dbPacket)
        On Error GoTo ErrorHandler

        ' Withtag is True when a "<monitor" element comes before the first "<device" one in the
        ' XML, ignoring case. Appending each tag to the text keeps InStr from returning 0 when a
        ' tag is missing, so a missing tag sorts last.
        Dim sToDo As String = Packet.Value("p0"), iDir As Integer = Packet.Value("p1"), iCount As Integer = 1, iObjCount As Integer = 1, Complete As Boolean = IsTrue(Packet.Value("State")), Withtag As Boolean = InStr(Packet.OuterXml & "<monitor", "<monitor", CompareMethod.Text) < InStr(Packet.OuterXml & "<device", "<device", CompareMethod.Text)
        ' The item type is the character code of the first character of Device (Withtag) or
        ' Device2. Appending ChrW(0) makes an empty value give 0 instead of an error.
        Dim xChild, xParent As UCClient.dbPacket, xItem As String = "", ItemNo As Integer = AscW(Packet.Value("Device" & IIf(Withtag = True, "", "2")) & ChrW(0)), Monitor As String

        ' Entries are read in pairs, MonitorN then TextN+1, because iCount rises twice per pass:
        ' Monitor, Text2, Monitor3, Text4 and so on. The cap of 500 bounds the loop.
        Do Until iCount >= 500
            Monitor = Packet.Value("Monitor" & IIf(iCount = 1, "", iCount))
            If Len(Monitor) = 0 Then Exit Do
            If Withtag = True Then
                ' Only the low 16 bits of the monitor number are kept, with an "L" prefix. For
                ' example 65737 And 65535 is 201, giving "L201", the form Monitor and Snapshot
                ' pack as a number.
                Monitor = "L" & (Val(Monitor) And 65535)
            Else
                ' Without the tag layout, the DeviceN value at the same index is used as the short
                ' name.
                Monitor = Packet.Value("Device" & IIf(iCount = 1, "", iCount))
            End If
            iCount += 1
            Dim Name As String = ""
            ' Codes 1, 2, 5 and 6 pick Group, Trunk and Extension. Any other code keeps the
            ' previous item type, and the first pass would then use an empty one.
            Select Case ItemNo
                Case 1
                    xItem = "Group"
                    ' Groups use the raw Monitor value at this entry's index, without the "L"
                    ' form.
                    Monitor = Packet.Value("Monitor" & IIf(iCount - 1 = 1, "", iCount - 1))
                Case 2
                    xItem = "Trunk"
                Case 5, 6
                    xItem = "Extension"
            End Select

            xParent = m_Dir.SubPacket(xItem & "s", True)
            xChild = New UCClient.dbPacket(xItem)
            xChild.Value("ShortName") = Monitor & ""
            ' iCount has already been advanced, so the name comes from the Text field one index
            ' after the Monitor field.
            xChild.Value("Name") = Packet.Value("Text" & IIf(iCount = 1, "", iCount))
            xParent.Append(xChild)

            iCount += 1
            iObjCount += 1
        Loop

        If Complete = True Then
            PostEquipmentEvent("Directory", m_Dir)

            sToDo = m_Dir.Value("Todo")
            m_Dir = New UCClient.dbPacket("Directory")
            If Val(sToDo) > 0 Then
                iDir = Val(sToDo)
                sToDo = Mid(sToDo, InStr(sToDo & ",", ",") + 1)
                m_Dir.Value("Todo") = sToDo
                GetDirectory4000(iDir)
            End If
        End If

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  ProcessDirectory")
        Resume Next
    End Sub

	''' <summary>
	''' Monitor a device
	''' </summary>
	''' <param name="sDevice"></param>
	''' <param name="sClassType"></param>
	''' <param name="sUserId"></param>
	''' <returns></returns>
	Public Function Monitor(ByVal sDevice As String, ByVal sClassType As String, ByVal sUserId As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Monitor
		On Error GoTo ErrorHandler

		' DA requests succeed without touching the monitor queue and send nothing.
		If sClassType = "DA" Then Return New UCClient.dbResult("SUCCESS") 'Hack, else sends a private monitor everytime

		' Only one monitor goes out at a time. Queued ones are sent when ProcessResponse calls
		' Monitor("#Next", "", "").
		If MonitorWaitCheck(sDevice, sClassType) = True Then Return New UCClient.dbResult("PENDING")

		Dim S2, S5 As String

		' Registered as "Monitor:device" so ProcessResponse can split out the device and handle
		' the MONITORSTART answer or failure.
		S2 = Csta.csPack(2, NextInvokeId("Monitor:" & sDevice), 0)
		S2 = S2 & Csta.csPack(2, 71, 0)
		' Devices starting with "L" are sent as a number: &H8000000 Or the digits after the L. For
		' example "L201" gives 134217929. Other devices are sent as text.
		If UCase(Left(sDevice, 1)) = "L" Then
			S5 = Csta.csPack(129, CInt(&H8000000 Or Val(Mid(sDevice, 2))), 4)
		Else
			S5 = Csta.csPack(128, sDevice, 0)
		End If

		S5 = Csta.csPack(48, Csta.csPack(48, S5, 0), 0)
		S5 = Csta.csPack(161, S2 & S5, 0)

		' Sends the monitor and then, except on the m_Is4000 type or for class DT, queries DND,
		' agent, forward and message state with 50 ms gaps. Their answers arrive in
		' ProcessResponse as GETDND, GETAGENT, GETFORWARD and GETMESSAGE.
		SyncLock (mrSlow)
			PostEquipmentInformation("Monitoring: " & sDevice)
			Thread.Sleep(50)
			S5Send(S5)
			If m_Is4000 = False And sClassType <> "DT" Then
				Thread.Sleep(50)
				GetStatus(308, sDevice)
				GetStatus(304, sDevice)
				GetStatus(309, sDevice)
				GetStatus(267, sDevice)
			End If
		End SyncLock

		Return New UCClient.dbResult("PENDING")

ErrorHandler:
        DealError(Err.Description & " @ Monitor")
        Resume Next
    End Function

	''' <summary>
	''' Take a snapshot of a device
	''' </summary>
	''' <param name="sDevice"></param>
	''' <returns></returns>
	Public Function Snapshot(ByVal sDevice As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Snapshot
		On Error GoTo ErrorHandler

		Dim S2, S5 As String

		' Registered as "Snapshot:device". Success arrives as SNAPSHOT in ProcessResponse, and
		' failure posts the device OFFLINE there.
		S2 = Csta.csPack(2, NextInvokeId("Snapshot:" & sDevice), 0)
		S2 = S2 & Csta.csPack(2, 74, 0)
		If UCase(Left(sDevice, 1)) = "L" Then
			S5 = Csta.csPack(129, CInt(&H8000000 Or Val(Mid(sDevice, 2))), 4)
		Else
			S5 = Csta.csPack(128, sDevice, 0)
		End If

		S5 = Csta.csPack(48, Csta.csPack(48, S5, 0), 0)
		S5 = Csta.csPack(161, S2 & S5, 0)
		S5Send(S5)

		Return New UCClient.dbResult("PENDING")

ErrorHandler:
        DealError(Err.Description & " @ Snapshot")
        Resume Next
    End Function

    Private Sub GetStatus(ByVal iType As Integer, ByVal sDevice As String)
        On Error GoTo ErrorHandler

        Dim S2, S5 As String, Txt As String = ""

        ' The request label picks the ProcessResponse branch for the answer. Types not listed
        ' register as ":device" with an empty label, and their answers are then ignored.
        If iType = 308 Then Txt = "GetDND"
        If iType = 304 Then Txt = "GetAgent"
        If iType = 309 Then Txt = "GetForward"
        If iType = 267 Then Txt = "GetMessage"

        S2 = Csta.csPack(2, NextInvokeId(Txt & ":" & sDevice), 0)
        S2 = S2 & Csta.csPack(2, iType, 0)

        S5 = Csta.csPack(128, sDevice, 0)
        S5 = Csta.csPack(48, Csta.csPack(48, S5, 0), 0)
        S5 = Csta.csPack(161, S2 & S5, 0)
        S5Send(S5)

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ GetStatus")
        Resume Next
    End Sub

    ''' <summary>
    ''' Stop monitoring a device
    ''' </summary>
    ''' <param name="sDevice"></param>
    ''' <param name="sUserId"></param>
    ''' <returns></returns>
    Public Function Unmonitor(ByVal sDevice As String, ByVal sUserId As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Unmonitor
        On Error GoTo ErrorHandler

        ' iMon stays -1 when the device has no entry in Monitors.
        Dim iMon As Integer = -1, S2, S5 As String

        ' Monitors is locked while it is scanned because ProcessResponse changes it from the
        ' receive thread. Only the first monitor id found for the device is stopped.
        SyncLock (Monitors)
            Dim Mon As KeyValuePair(Of Integer, String)

            For Each Mon In Monitors
                If Mon.Value = sDevice Then
                    iMon = Mon.Key
                    Exit For
                End If
            Next
        End SyncLock

        ' Devices that were never monitored successfully fail with NODESTINATION and nothing is
        ' sent.
        If iMon = -1 Then Return New UCClient.dbResult("FAILURE", "NODESTINATION")

        S2 = Csta.csPack(2, NextInvokeId("Unmonitor:" & sDevice), 0)
        S2 = S2 & Csta.csPack(2, 73, 0)
        ' The stop request carries the monitor id the switch returned, not the device name.
        S5 = Csta.csPack(48, Csta.csPack(85, iMon, 2), 0)
        S5 = Csta.csPack(161, S2 & S5, 0)
        S5Send(S5)

        ' OFFLINE is posted at once. ProcessResponse posts it again when the MONITORSTOP answer
        ' removes the id from Monitors.
        PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))

        Return New UCClient.dbResult("PENDING")

ErrorHandler:
        DealError(Err.Description & " @ Unmonitor")
        Resume Next
    End Function

	Public Function AgentCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.AgentCommand
		On Error GoTo ErrorHandler

		Dim S2, S5 As String
		Dim sDevice As String = Packet.Value("Device"), Agent As String = Packet.Value("Agent")
		Dim AcdGroup As String = Packet.Value("AcdGroup"), sRequestId As String = Packet.Value("RequestId", "")
		Dim sData, sValue As String
		Dim oData As New UCClient.dbPacket

		Select Case UCase(Packet.Value("Command"))
			Case "AGENTLOGIN"
				' Login needs an agent id. Every "A" is removed from it, so "A123" is sent as
				' "123". GETAGENT reports the agent back with an "A" prefix.
				If Len(Agent) = 0 Then Return New UCClient.dbResult("FAILURE", "MISSINGPARAMETER")
				Agent = Replace(Agent, "A", "")
				sDevice = Packet.Value("Device")

				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 312, 0)
				sData = Csta.csPack(48, Csta.csPack(128, Packet.Value("Device")))
				sValue = Csta.csPack(10, 0, 0)
				sValue = sValue & Csta.csPack(130, Agent, 0)
				S5 = Csta.csPack(48, sData & sValue, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)

			Case "AGENTLOGOUT"
				sDevice = Packet.Value("Device")

				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 312, 0)
				sData = Csta.csPack(48, Csta.csPack(128, Packet.Value("Device")))
				' Logout sends the same request as login, with 1 in place of 0 and no agent id.
				sValue = Csta.csPack(10, 1, 0)
				S5 = Csta.csPack(48, sData & sValue, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)

			Case Else
				Return New UCClient.dbResult("FAILURE", "COMMANDNOTSUPPORTED")
		End Select

		Return New UCClient.dbResult("PENDING")

ErrorHandler:
        DealError(Err.Description & " @ AgentCommand")
        Resume Next
    End Function

	''' <summary>
	''' Make a connection command (e.g. Conference)
	''' </summary>
	''' <param name="Packet"></param>
	''' <returns></returns>
	Public Function ConnectionCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.ConnectionCommand
		On Error GoTo ErrorHandler

		Dim S2, S5, S5a, S5b As String
		' Destinations are reduced to digits, * and # before packing.
		Dim sDestination As String = DigitsOnly(Packet.Value("Destination")), sRequestId As String = Packet.Value("RequestId", "")
		Dim sConn As String = Packet.Value("Connection", "")
		' Connection ids have the form "device-callid". "201-45" gives sDevice "201" and iCon 45.
		' Without a "-" the whole text is the device and the call id is 0.
		Dim iCon As Integer = Val(Mid(sConn, InStr(sConn & "-", "-") + 1))
		Dim sDevice As String = Left(sConn, InStr(sConn & "-", "-") - 1)
		Dim iConCon As Integer
		Dim sDeviceCon As String

		'Maybe should store some data on the conversation even though csta is stateless
		sConn = Packet.Value("Consultation", "")
		' Consultation, the second call used by conference, transfer and transfer cancel, is
		' parsed the same way.
		iConCon = Val(Mid(sConn, InStr(sConn & "-", "-") + 1))
		sDeviceCon = Left(sConn, InStr(sConn & "-", "-") - 1)

		Select Case UCase(Packet.Value("Command"))
			Case "RESET"
				' RESET sends nothing to the switch. It clears every tracked call of the device
				' locally through the "*" wildcard in PostConnectionEvent.
				PostConnectionEvent(Packet.Value("Device"), "*", "CLEARED")
			Case "ANSWER"
				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 2, 0)
				' csPackConnection builds the connection identifier from the call id and the
				' device, in the layout for the current switch type.
				S5a = csPackConnection(107, iCon, sDevice)
				S5 = Csta.csPack(48, S5a, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)
			Case "CONFERENCECOMPLETE"
				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 6, 0)
				S5a = csPackConnection(107, iCon, sDevice)
				S5b = csPackConnection(107, iConCon, sDeviceCon)
				S5 = Csta.csPack(48, S5a & S5b, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)

			Case "DEFLECT" 'divert is now reject for some strange reason
				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 218, 2)
				S5a = csPackConnection(107, iCon, sDevice)
				S5b = Csta.csPack(48, Csta.csPack(128, sDestination, 0), 0)
				S5 = Csta.csPack(48, S5a & S5b, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)
			Case "HANGUP" 'clear connection
				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 5, 0)
				S5a = csPackConnection(107, iCon, sDevice)
				S5 = Csta.csPack(48, S5a, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)
			Case "HOLD"
				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 9, 0)
				S5a = csPackConnection(107, iCon, sDevice)
				S5 = Csta.csPack(48, S5a, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)
			Case "MAKECALL", "FEATURE"
				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 10, 0)
				S5a = Csta.csPack(48, Csta.csPack(128, Packet.Value("Device")))
				S5b = Csta.csPack(128, sDestination, 0)

				S5b = Csta.csPack(48, S5b, 0)
				' Only the m_Is4000 type adds the extra element after the destination.
				If m_Is4000 = True Then S5b &= Csta.csPack(131, 1, 0)

				S5 = Csta.csPack(48, S5a & S5b, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)
			Case "PICKUP"
				Return New UCClient.dbResult("FAILURE", "COMMANDNOTSUPPORTED")
			Case "TRANSFERCANCEL"
				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 13, 0)
				S5a = csPackConnection(107, iCon, sDevice)
				S5b = csPackConnection(107, iConCon, sDeviceCon)
				' Transfer cancel packs the consultation connection before the primary one, the
				' reverse of conference and transfer completion.
				S5 = Csta.csPack(48, S5b & S5a, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)
			Case "SETUPTRANSFER"
				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 7, 0)
				S5a = csPackConnection(160, iCon, sDevice)
				' Setup transfer wraps its connection in a different outer tag (160) and the
				' destination in its own wrapper, unlike the other commands.
				S5b = Csta.csPack(161, Csta.csPack(48, Csta.csPack(128, sDestination, 0), 0), 0)
				S5 = Csta.csPack(48, S5a & S5b, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)
			Case "TRANSFERBLIND" 'Is this the same as complete?
				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 50, 0)
				S5a = csPackConnection(107, iCon, sDevice)
				S5b = Csta.csPack(48, Csta.csPack(128, sDestination, 0), 0)
				S5 = Csta.csPack(48, S5a & S5b, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)
			Case "UNHOLD"
				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 14, 0)
				S5a = csPackConnection(107, iCon, sDevice)
				S5 = Csta.csPack(48, S5a, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)
			Case "SENDMESSAGE"
				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 274, 0)
				S5 = Csta.csPack(128, Packet.Value("Device")) & Csta.csPack(4, Packet.Value("Text"))
				S5 = Csta.csPack(48, S5, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)
			Case "SENDDTMF"
				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 232, 2)
				S5a = csPackConnection(107, iCon, sDevice)
				' DTMF digits are sent as given, not passed through DigitsOnly.
				S5b = Csta.csPack(22, Packet.Value("DTMF"))
				S5 = Csta.csPack(48, S5a & S5b, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)
			Case "TRANSFERCOMPLETE" 'problem is that a park call will keep the same call reference, but have a different connection, so it will stay in the conversation event record
				S2 = Csta.csPack(2, NextInvokeId(sRequestId), 0)
				S2 = S2 & Csta.csPack(2, 16, 0)
				S5a = csPackConnection(107, iCon, sDevice)
				S5b = csPackConnection(107, iConCon, sDeviceCon)
				S5 = Csta.csPack(48, S5a & S5b, 0)
				S5 = Csta.csPack(161, S2 & S5, 0)
				S5Send(S5)
		End Select

		' Command names not listed above still return PENDING without sending anything.
		Return New UCClient.dbResult("PENDING")

ErrorHandler:
        DealError(Err.Description & " @ ConnectionCommand")
        Resume Next
    End Function

	Private Sub m_Session_AsyncEvent(ByVal sEventCategory As String, ByVal sEvent As String, ByVal xPacket As UCClient.dbPacket) Handles m_Session.AsyncEvent
		On Error GoTo ErrorHandler

		Select Case UCase(sEvent)
			' Each new connection clears m_Ready and sends the login packet. The SYSTEMLOGIN
			' answer then reports the outcome.
			Case "CONNECTED"
				m_Ready = False
				S5Start()
			' Connection failures and drops are reported as information and a DISCONNECTED state.
			' Reconnecting is left to the caller.
			Case "CONNECTIONFAILED"
				PostEquipmentInformation("Connection failed")
				PostEquipmentState("DISCONNECTED")
			Case "DISCONNECTED"
                PostEquipmentInformation("Disconnected")
                PostEquipmentState("DISCONNECTED")
        End Select
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ m_Session_AsyncEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Responses from the session layer are ignored. Switch answers arrive as data and go through
    ''' ProcessResponse.
    ''' </summary>
    Private Sub m_Session_AsyncResponse(ByVal sRequestId As String, ByVal xResult As UCClient.dbResult) Handles m_Session.AsyncResponse
        On Error GoTo ErrorHandler

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ m_Session_AsyncResponse")
        Resume Next
    End Sub

    Private Sub m_Session_AsyncData(ByVal Bytes() As Byte) Handles m_Session.AsyncData
        On Error GoTo ErrorHandler

        Dim Length1 As Integer, Length2 As Integer, LenBuf() As Byte, Arr() As Byte, Txt As String = ""

        ' Grows the buffer to exactly m_BufferLen plus the new byte count and appends the bytes
        ' after the valid data.
        ReDim Preserve m_Buffer(UBound(Bytes) + m_BufferLen)
        Array.Copy(Bytes, 0, m_Buffer, m_BufferLen, Bytes.Length)
        m_BufferLen += Bytes.Length

        ' Each pass cuts off one frame. The 50000 limit bounds the work done for one callback.
        Dim x As Integer = 1
        Do
            ' At least three bytes are needed to read a header and length.
            If m_BufferLen <= 2 Then Exit Sub

            Length1 = 0

            'S5 header stuff
            If m_Is4000 = False Then
                ' For non-4000 types, bytes before the first 32 or 38 are skipped. 38 is the "&"
                ' that S5Send puts before outgoing frames. The length field starts one byte after
                ' the marker.
                If m_Buffer(0) <> 32 And m_Buffer(0) <> 38 Then
                    For Length1 = 0 To UBound(m_Buffer) - 1
                        If m_Buffer(Length1) = 32 Or m_Buffer(Length1) = 38 Then Exit For
                    Next
                End If
                Length1 += 1
            End If

            ' The length is the low 4 bits of the first byte times 256 plus the second byte. For
            ' example buffer 38, 0, 5, ... gives a marker at 0, length 5 and a frame from index 3
            ' to 7.
            Length2 = (m_Buffer(Length1) And 15) * 256 + m_Buffer(Length1 + 1)
            Length1 += 2

            If m_BufferLen - Length1 < Length2 Then Length2 = Length2

            ' The frame array is copied before the completeness check below, so a partial frame is
            ' copied but not used.
            Arr = New Byte(Length2 - 1) {}
            Array.Copy(m_Buffer, Length1, Arr, 0, Math.Min(m_Buffer.Length - Length1, Length2))

            ' An incomplete frame leaves the buffer untouched and waits for the next callback to
            ' add the rest.
            If m_BufferLen - Length2 - Length1 < 0 Then Exit Sub

            ' A zero length discards the whole buffer, including any bytes after it.
            If m_BufferLen <= 0 Or Length2 = 0 Then
                ReDim LenBuf(0)
                m_BufferLen = 0
            Else
                ' The unread bytes, starting after this frame, move to the front of a new buffer,
                ' which becomes m_Buffer.
                m_BufferLen = m_BufferLen - Length2 - Length1
                ReDim LenBuf(Math.Max(0, m_BufferLen))
                Array.Copy(m_Buffer, Length2 + Length1, LenBuf, 0, m_BufferLen)
            End If
            m_Buffer = LenBuf

            ' Frames are handed on in arrival order on this callback's thread.
            CstaReceived(Arr)

            x += 1
        Loop Until x > 50000

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ m_Session_AsyncData")
        Resume Next
    End Sub

    Public Sub S5Send(ByVal s7 As String)
        On Error GoTo ErrorHandler
        ' Outgoing frames are wrapped differently per switch type. Non-4000 frames start with the
        ' "&" marker that m_Session_AsyncData searches for on receive.
        If m_Is4000 Then
            S2Send(Csta.csPack(0, s7, 0))
        Else
            S2Send("&" & Csta.csPack(128, s7, 0))
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & " @ S5Send")
        Resume Next
    End Sub

    Public Sub S5Start()
        On Error GoTo ErrorHandler

        Dim S6Send, snodeName, sLogon As String

        ' The m_Is4000 login carries no credentials. The fixed byte strings are sent as given,
        ' without the "&" marker.
        If m_Is4000 Then
            S6Send = Csta.csPack(161, Csta.csPack(6, "+" & ChrW(12) & Chr(0) & ChrW(129) & "Z", 0), 0)
            snodeName = Csta.csPack(6, "", 0)
            snodeName = Csta.csPack(40, snodeName & Csta.csPack(160, Csta.csPack(160, Csta.csPack(3, Chr(0) & Chr(8) & Chr(0), 0), 0), 0), 0)
            snodeName = Csta.csPack(96, S6Send & Csta.csPack(190, snodeName, 0), 0)
            S5Send(snodeName)
            Exit Sub
        End If

        S6Send = Csta.csPack(6, "+" & ChrW(12) & Chr(0) & ChrW(129) & "Z", 0)
        S6Send = Csta.csPack(161, S6Send, 0) & Csta.csPack(138, Chr(6) & ChrW(128), 0)
        ' Other types pack m_User and m_Password into the login block and prefix the frame with
        ' "&" directly, because S2Send is called rather than S5Send.
        snodeName = Csta.csPack(4, m_User, 0)
        snodeName = snodeName & Csta.csPack(4, m_Password, 0)
        snodeName = Csta.csPack(160, Csta.csPack(160, snodeName, 0), 0)
        snodeName = Csta.csPack(172, Csta.csPack(162, snodeName, 0), 0)
        sLogon = Csta.csPack(190, Csta.csPack(40, Csta.csPack(160, Csta.csPack(160, Csta.csPack(3, Chr(0) & Chr(16) & Chr(0), 0), 0), 0), 0), 0)
        snodeName = "&" & Csta.csPack(128, Csta.csPack(96, S6Send & snodeName & sLogon, 0), 0)
        S2Send(snodeName)

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  S5Start")
        Resume Next
    End Sub

    Public Sub S5Stop()
        On Error GoTo ErrorHandler
        ' On the m_Is4000 type nothing is sent: a SystemLogout event is fed to ProcessCsta, which
        ' posts the disconnect locally.
        If m_Is4000 Then
            ProcessCsta(New UCClient.dbPacket("Packet", "Event=SystemLogout"))
            Exit Sub
        End If
        S2Send(Chr(32) & Chr(2) & Chr(0))
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  S5Stop")
        Resume Next
    End Sub

    ''' <summary>
    ''' These three handlers take no action.
    ''' </summary>
    Public Sub S2Ack()
        On Error GoTo ErrorHandler
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  S2Ack")
        Resume Next
    End Sub

    Public Sub S2Nak()
        On Error GoTo ErrorHandler
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  S5Nak")
        Resume Next
    End Sub

    Public Sub S2Enq()
        On Error GoTo ErrorHandler
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  S5Enq")
        Resume Next
    End Sub

    Public Sub S2Send(ByVal s2 As String)
        On Error GoTo ErrorHandler

        ' At level 3 and above the exact outgoing string is traced in hex.
        If m_Debug > 2 Then DiagnosticsOutput("Ou: " & GetHex(s2), "", "", "")

        m_Session.Send(s2)

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  S2Send")
        Resume Next
    End Sub

    Public Sub CstaReceived(ByVal Bytes() As Byte)
        On Error GoTo ErrorHandler

        Dim S6 As Integer, Arr As UCClient.dbPacket, sPacket As New System.Text.StringBuilder

        ' Empty frames are dropped.
        If Bytes.Length = 0 Then Exit Sub

        ' Each byte becomes the character with the same code, so the string carries raw byte
        ' values from 0 to 255 for Csta.ParseCsta.
        For x As Integer = 0 To Bytes.Length - 1
            sPacket.Append(ChrW(Bytes(x)))
        Next

        ' The first byte of the frame is passed to the parser separately.
        S6 = Bytes(0)

        If m_Debug > 2 Then DiagnosticsOutput("In: " & GetHex(sPacket.ToString), "", "", "")
        Arr = Csta.ParseCsta(S6, sPacket.ToString)

        ' Only the processing step is locked, so parsing can overlap while Connections and
        ' Monitors are changed by one frame at a time.
        SyncLock (EventSynch)
            ProcessCsta(Arr)
        End SyncLock

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  Bytes")
        Resume Next
    End Sub

    Public Sub ProcessCsta(ByVal Packet As UCClient.dbPacket)
        Dim bTransfer As Boolean
        On Error GoTo ErrorHandler

        Dim bSystem As Boolean = False, iMonitor As Integer
        Dim sCallerTel As String, sResponse As String, sFromTel As String, sToTel As String
        Dim sDevice As String, sConnId As String, sAgent As String
        Dim sTemp As String, Packet2 As UCClient.dbPacket
        Dim Kvp As KeyValuePair(Of Integer, String), kvp2 As KeyValuePair(Of Integer, String), txPacket As New UCClient.dbPacket("Packet")

        ' Numbers are normalised first: GetTel unwraps the N<...> form, then everything from ">"
        ' on is cut and only digits, * and # are kept.
        Packet.Value("SubjectTel") = GetTel(Packet.Value("SubjectTel"))
        Packet.Value("SubjectTel2") = GetTel(Packet.Value("SubjectTel2"))
        sTemp = Packet.Value("SubjectTel")
        Packet.Value("SubjectTel") = DigitsOnly(Left(sTemp, InStr(sTemp & ">", ">") - 1))
        sTemp = Packet.Value("SubjectTel2")
        Packet.Value("SubjectTel2") = DigitsOnly(Left(sTemp, InStr(sTemp & ">", ">") - 1))

        ' On the m_Is4000 type caller and called values carry "number>name". For example
        ' "201>Reception" gives CallerTel "201" and CallerName "Reception".
        If m_Is4000 = True Then
            sTemp = Packet.Value("CallerTel")
            Packet.Value("CallerTel") = DigitsOnly(Left(sTemp, InStr(sTemp & ">", ">") - 1))
            txPacket.Value("CallerName") = Trim(Mid(sTemp, InStr(sTemp & ">", ">") + 1))

            sTemp = Packet.Value("CalledTel")
            Packet.Value("CalledTel") = DigitsOnly(Left(sTemp, InStr(sTemp & ">", ">") - 1))
            txPacket.Value("CalledName") = Trim(Mid(sTemp, InStr(sTemp & ">", ">") + 1))
        End If

        ' A configured node prefix is removed from all four numbers. For example node "12" turns
        ' "12201" into "201".
        If Len(m_Node) > 0 Then ' Remove node ID
            sTemp = Packet.Value("SubjectTel")
            If Left(sTemp, Len(m_Node)) = m_Node Then Packet.Value("SubjectTel") = Mid(sTemp, Len(m_Node) + 1)
            sTemp = Packet.Value("SubjectTel2")
            If Left(sTemp, Len(m_Node)) = m_Node Then Packet.Value("SubjectTel2") = Mid(sTemp, Len(m_Node) + 1)
            sTemp = Packet.Value("CallerTel")
            If Left(sTemp, Len(m_Node)) = m_Node Then Packet.Value("CallerTel") = Mid(sTemp, Len(m_Node) + 1)
            sTemp = Packet.Value("CalledTel")
            If Left(sTemp, Len(m_Node)) = m_Node Then Packet.Value("CalledTel") = Mid(sTemp, Len(m_Node) + 1)
        End If

        ' sDevice starts empty and is set only from Monitors below or by a few cases, and the
        ' generic posting at the end requires it.
        sConnId = Packet.Value("ConnectionId")
        sDevice = ""

        ' Unsolicited events carry Event, and answers carry Response. Both are compared in upper
        ' case.
        sResponse = UCase(Packet.Value("Event", Packet.Value("Response")))

		' txPacket collects the fields that are posted. CallerTel loses the trunk prefix when
		' inbound removal is on. For example prefix "0" turns "0123" into "123".
		sToTel = Packet.Value("CallerTel")
		If m_RemoveTrunkIn = True Then
			If Left(sToTel, Len(TrunkAccess)) = TrunkAccess Then sToTel = Mid(sToTel, Len(TrunkAccess) + 1)
		End If
		txPacket.Value("CallerTel") = sToTel

		sToTel = Packet.Value("CalledTel")
		' Called numbers keep the trunk prefix on DIALING events for types other than m_Is4000,
		' m_IsHoome and business. Otherwise outbound removal applies.
		If Not (m_Is4000 = True Or m_IsHoome = True Or m_IsBusiness = True) AndAlso sResponse = "DIALING" Then
		ElseIf m_RemoveTrunkOut = True Then
            If Left(sToTel, Len(TrunkAccess)) = TrunkAccess Then sToTel = Mid(sToTel, Len(TrunkAccess) + 1)
        End If
        txPacket.Value("CalledTel") = sToTel

        ' The monitor number in the event picks the device it belongs to. An unknown or missing
        ' monitor leaves sDevice empty, and most cases then post nothing.
        iMonitor = Packet.Value("Monitor", -1)

        SyncLock (Monitors)
            If Monitors.ContainsKey(iMonitor) Then sDevice = Monitors(iMonitor)
        End SyncLock

        ' Cases that set bSystem let the event through the SubjectTel filter at the end even when
        ' another party is the subject. Cases that exit post on their own.
        Select Case sResponse
            Case "EVENTREPORT"
                Exit Sub
            ' Answers to this class's own requests go to ProcessResponse.
            Case "RESPONSE"
                ProcessResponse(Packet)
                Exit Sub
            Case "SYSTEMLOGIN"
                ' An AgentEvent of 0 means the login was accepted. Either way the version fields
                ' are reported, and the keep-alive worker starts, which closes the session if no
                ' monitor succeeds.
                If Val(Packet.Value("AgentEvent")) = 0 Then
                    PostEquipmentInformation("Connected")
                    PostEquipmentState("CONNECTED")
                Else
                    PostEquipmentInformation("Login failed: " & Packet.Value("AgentEvent"))
                    PostEquipmentInformation("Failure reason: " & Packet.Value("A3.FeatureEvent"))
                End If
                If Len(Packet.Value("aa.p0")) > 0 Then
                    PostEquipmentInformation("Version: " & Packet.Value("aa.p0"))
                    PostEquipmentInformation("Revision: " & Packet.Value("aa.p1"))
                End If
                m_Quit = False
                ThreadPool.QueueUserWorkItem(AddressOf KeepAlive_Worker, Nothing)
                Exit Sub
            ' A logout or a voided monitor is treated as losing the link, and an equipment Update
            ' with the collected numbers follows.
            Case "SYSTEMLOGOUT", "MONITORVOID"
                PostEquipmentInformation("Disconnected")
                PostEquipmentState("DISCONNECTED")
                PostEquipmentEvent("Update", txPacket)
                Exit Sub
            ' Answers the switch's status poll, then continues to the common checks below.
            Case "SYSTEMSTATUS"
                SendStatusMessage()
            Case "SYSTEMDIRECTORY"
                ProcessDirectory(Packet)
            ' Snapshot data builds the same "tel-id" connection ids as ProcessResponse's SNAPSHOT
            ' case and posts the device hook state.
            Case "SNAPSHOTDEVICEDATA"
                sDevice = Packet.Value("ConnectionDevice", Packet.Value("ConnectionTel"))
                If UCase(Packet.Value("ConnectionState", "IDLE")) = "IDLE" Then
                    PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=ONHOOK"))
                Else
                    Packet2 = New UCClient.dbPacket

                    PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFHOOK,Connection=" & Packet.Value("ConnectionTel") & "-" & Packet.Value("ConnectionId")))
                    Packet2.Value("Call") = Packet.Value("ConnectionId")
                    PostConnectionEvent(Packet.Value("ConnectionTel"), Packet.Value("ConnectionTel") & "-" & Packet.Value("ConnectionId"), UCase(Packet.Value("ConnectionState", "UNKNOWN")), Packet2)
                End If
                Exit Sub
            Case "CLEARED"
                If UCase(Packet.Value("ConnectionState")) = "CONNECTED" Then Exit Sub 'Don't disconnect device
                ' Clears are posted even when another party is the subject, so the monitored
                ' device's row is removed.
                bSystem = True
            Case "RINGING"
                ' When the event names another subject, the monitored device is the calling side
                ' and hears ringback. A missing SubjectTel defaults to the device and counts as a
                ' match.
                If sDevice <> Packet.Value("SubjectTel", sDevice) Then
                    sResponse = "RINGBACK"
                    bSystem = True
                End If
            Case "DIVERTED" 'Display on the phone (is this ever seen?)
                sResponse = "CLEARED"
            Case "CONNECTED"
                bSystem = True
            Case "DISCONNECTED"
                ' On the m_Is4000 type, a disconnect with the FeatureEvent value compared here,
                ' while the device has a held call, is answered by cancelling the transfer between
                ' the held call and this call.
                If m_Is4000 = True Then
                    If Packet.Value("FeatureEvent") = "00 00 00 08" Then
                        Dim Con As Connection
                        ' The held call is found with GetConnection's "#STATE" form, trying HELD
                        ' first and then HELDXFER.
                        Con = GetConnection(sDevice, "#HELD")
                        If Con Is Nothing Then Con = GetConnection(sDevice, "#HELDXFER")
                        If Con Is Nothing = False Then
                            ' The TransferCancel command is built as XML and run through
                            ' ConnectionCommand, so it follows the same path as a host command.
                            ' The event itself is not posted.
                            Packet = UCClient.UCDatabase.StringToPacket("<xml><Command>TransferCancel</Command><Device>" & sDevice & "</Device><Connection>" & Con.Id & "</Connection><Consultation>" & sDevice & "-" & sConnId & "</Consultation></xml>")
                            ConnectionCommand(Packet)
                            Exit Sub
                        End If
                    End If
                End If
            Case "HELD"
                ' Consultation holds become HELDXFER, the state the ACTIVE handling in
                ' PostConnectionEvent and the transfer cancel above look for.
                If UCase(Packet.Value("Cause")) = "CONSULTATION" Then sResponse = "HELDXFER"
                If UCase(Packet.Value("HeldEnum")) = "CONSULTATION" Then sResponse = "HELDXFER"
            Case "NETWORK"
                ' Network events are made to name the monitored device, so they pass the subject
                ' filter.
                Packet.Value("SubjectTel") = sDevice
            Case "DIALING"
            Case "QUEUED"
                ' Parked calls are reported as cleared. Other queued calls ring with Cause
                ' "Queued", or show ringback on the calling side.
                If UCase(Packet.Value("Cause")) = "PARK" Then
                    sResponse = "CLEARED"
                Else
                    sResponse = "RINGING"
                    txPacket.Value("Cause") = "Queued"
                    If sDevice <> Packet.Value("SubjectTel", sDevice) Then 'Called device
                        sResponse = "RINGBACK"
                        bSystem = True
                    End If
                End If
            ' A retrieved call is posted as connected, with the cause noted.
            Case "RETRIEVED"
                sResponse = "CONNECTED"
                txPacket.Value("Cause") = "Retrieved"
            Case "DIALTONE"
                ' At dial tone the subject is the party that lifted the handset, so it is posted
                ' as the caller.
                txPacket.Value("CallerTel") = Packet.Value("SubjectTel")
            Case "TRANSFERRED"
                ' The monitored device is the transferring party: both of its calls, the
                ' consultation (ConnectionId2) and the primary, are cleared.
                If sDevice = Packet.Value("SubjectTel", "x") Then
                    txPacket.Value("Call") = Packet.Value("ConnectionId2")
                    PostConnectionEvent(sDevice, sDevice & "-" & Packet.Value("ConnectionId2"), "CLEARED", txPacket)
                    PostConnectionEvent(sDevice, sDevice & "-" & sConnId, "CLEARED")
                    If bTransfer = True And m_IsHoome = True Or m_IsBusiness = True Then
                        ' This block feeds ProcessCsta two copies of the event with SubjectTel
                        ' blanked and Monitor set to the monitor ids of the other two parties, so
                        ' each of their devices is handled in turn.
                        Packet2 = Packet.Clone("")
                        Packet2.Value("SubjectTel") = ""
                        sFromTel = Packet.Value("SubjectTel2")
                        Packet2.Value("ConnectionId") = Packet2.Value("ConnectionId2")
                        SyncLock Monitors
                            For Each Kvp In Monitors
                                If Kvp.Value = sFromTel Then
                                    Packet2.Value("Monitor") = Kvp.Key
                                    Exit For
                                End If
                            Next
                        End SyncLock
                        ProcessCsta(Packet2)

                        Packet2 = Packet.Clone("")
                        Packet2.Value("SubjectTel") = ""
                        sFromTel = Packet.Value("List.List1.ConnectionTel")
                        SyncLock Monitors
                            For Each kvp2 In Monitors
                                If kvp2.Value = sFromTel Then
                                    Packet2.Value("Monitor") = kvp2.Key
                                    Exit For
                                End If
                            Next
                        End SyncLock
                        ProcessCsta(Packet2)
                    End If
                    Exit Sub
                End If
                ' The monitored device is the party the call was transferred to. It ends up
                ' ringing or connected on the call id from List1.
                If sDevice = Packet.Value("SubjectTel2", "x") Then
                    If UCase(Packet.Value("ConnectionState")) = "RINGING" Then
                        sResponse = "RINGING"
                    Else
                        sResponse = "CONNECTED"
                    End If

                    ' The new caller is the third party from List3, by tel or else by endpoint.
                    ' "0" counts as no number, and the trunk prefix is removed as for inbound
                    ' calls.
                    sCallerTel = Packet.Value("List.List3.Tel", Packet.Value("List.List3.Endpoint"))
                    If sCallerTel = "0" Then sCallerTel = ""
                    If m_RemoveTrunkIn = True Then
                        If Left(sCallerTel, Len(TrunkAccess)) = TrunkAccess Then sCallerTel = Mid(sCallerTel, Len(TrunkAccess) + 1)
                    End If
                    If m_Is4000 = False Then txPacket.Value("CallerTel", True) = sCallerTel
                    txPacket.Value("Call") = Packet.Value("List.List1.ConnectionId")
                    ' A changed call id links the old row through PreviousConnection, so
                    ' PostConnectionEvent renames it. For example device 202, old id 45 and new id
                    ' 47 rename "202-45" to "202-47".
                    If txPacket.Value("Call") <> sConnId Then txPacket.Value("PreviousConnection") = sDevice & "-" & sConnId
                    PostConnectionEvent(sDevice, sDevice & "-" & txPacket.Value("Call"), sResponse, txPacket)
                    Exit Sub
                End If
                ' Any other monitored party stays connected. On the m_Is4000, m_IsHoome and
                ' business types its call id also moves to List1's, with the same rename link.
                If m_Is4000 = True Or m_IsHoome = True Or m_IsBusiness = True Then
                    txPacket.Value("Call") = Packet.Value("List.List1.ConnectionId")
                    If txPacket.Value("Call") <> sConnId Then txPacket.Value("PreviousConnection") = sDevice & "-" & sConnId
                    sConnId = txPacket.Value("Call")
                Else
                    txPacket.Value("Call") = sConnId
                End If
                PostConnectionEvent(sDevice, sDevice & "-" & sConnId, "CONNECTED", txPacket)
                Exit Sub
            Case "CONFERENCED"
                ' Conferencing has three cases. The conferencing party clears its consultation leg
                ' and renames its primary call to the conference id. The added party clears its
                ' old call and starts a new row. Any other party renames its call.
                Packet.Value("SubjectTel2") = DigitsOnly(Packet.Value("SubjectTel2"))
                If sDevice = Packet.Value("SubjectTel", "x") Then
                    PostConnectionEvent(sDevice, sDevice & "-" & Packet.Value("ConnectionId2"), "CLEARED")
                    txPacket.Value("PreviousConnection") = sDevice & "-" & sConnId
                    sConnId = Packet.Value("ConnectionConnectionId")
                ElseIf sDevice = Packet.Value("SubjectTel2", "x") Then
                    ' With no PreviousConnection, the conference id becomes a new row for the
                    ' added party, created as CONNECTED or whatever state is posted.
                    PostConnectionEvent(sDevice, sDevice & "-" & sConnId, "CLEARED")
                    sConnId = Packet.Value("ConnectionConnectionId")
                    bSystem = True
                Else
                    ' Other parties' calls are renamed to the conference id, and bSystem lets the
                    ' update through the subject filter.
                    bSystem = True
                    txPacket.Value("PreviousConnection") = sDevice & "-" & sConnId
                    sConnId = Packet.Value("ConnectionConnectionId")
                End If
            Case "AGENTSTATE"
                sAgent = Packet.Value("Agent")
                ' On the m_Is4000 type an agent number of 0 means the device itself, and the ACD
                ' group comes from the second monitor field.
                If m_Is4000 = True Then
                    If Val(Mid(sAgent, 2)) = 0 Then sAgent = sDevice
                    Packet.Value("AcdGroup") = Packet.Value("Monitor2")
                End If
                Dim Agent As New UCClient.dbPacket
                Agent.Value("Agent") = sAgent 'Found more than one agent signed in
                Select Case UCase(Packet.Value("State"))
                    Case "AVAILABLE"
                        ' A LoggedOn availability also posts an AgentLogin on the device. State
                        ' updates are posted with the agent as the device name.
                        If Packet.Value("Reason") = "LoggedOn" Then
                            PostDeviceEvent("AgentLogin", sDevice, Agent)
                        End If
                        txPacket.Value("AgentState") = "AVAILABLE"
                        ' Agent state is posted on the agent's own device name, as GETAGENT does
                        ' in ProcessResponse.
                        PostDeviceEvent("Update", sAgent, txPacket)
                    Case "LOGGEDOUT"
                        PostDeviceEvent("AgentLogout", sDevice, Agent)
                    Case Else
                        txPacket.Value("AgentState") = Packet.Value("State")
                        PostDeviceEvent("Update", sAgent, txPacket)
                End Select
                Exit Sub 'Send to monitor
            Case "DND"
                PostDeviceEvent("Update", sDevice, New UCClient.dbValues("DndState=" & UCase(Packet.Value("State"))))
                Exit Sub
            Case "MESSAGE"
                PostDeviceEvent("Update", sDevice, New UCClient.dbValues("MessageState=" & UCase(Packet.Value("State"))))
                Exit Sub
            Case "FORWARD"
                ' Only forwards with cause ALL, or with no cause, change ForwardState. ON reports
                ' the destination, OFF reports OFF, and other states are ignored.
                Select Case UCase(Packet.Value("Cause", "ALL"))
                    Case "ALL" 'Others are individual forwards, not the main one
                        Select Case UCase(Packet.Value("State"))
                            Case "ON"
                                PostDeviceEvent("Update", sDevice, New UCClient.dbValues("ForwardState=" & Packet.Value("Device")))
                            Case "OFF" 'Comes back off even on 4000 when setting constant forward to voicemail
                                PostDeviceEvent("Update", sDevice, New UCClient.dbValues("ForwardState=OFF"))
                            Case Else
                        End Select
                    Case Else 'Possible RESIDUAL / LOCAL / CONSULT
                End Select
                Exit Sub
            ' Service state maps directly to the device's ONLINE or OFFLINE state, with no
            ' connection handling.
            Case "INSERVICE"
                PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=ONLINE"))
                Exit Sub
            Case "OUTSERVICE"
                PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
                Exit Sub
            ' Call information events are dropped.
            Case "CALLINFO"
                Exit Sub
        End Select

        ' Everything below needs a monitored device.
        If Len(sDevice) = 0 Then Exit Sub
        ' Events whose subject is a different device are dropped unless a case above set bSystem,
        ' which keeps one call from being reported twice from its two ends.
        If sDevice <> Packet.Value("SubjectTel", sDevice) And bSystem = False Then Exit Sub

        ' With a call id and a state, a connection event is posted for "device-connid", for
        ' example "201-45".
        If Len(sDevice) > 0 And Len(sConnId) > 0 And Len(sResponse) > 0 Then
            txPacket.Value("Call") = sConnId
            ' A caller number that is only the trunk prefix is blanked.
            If txPacket.Value("CallerTel") = TrunkAccess Then txPacket.Value("CallerTel", True) = ""
            PostConnectionEvent(sDevice, sDevice & "-" & sConnId, sResponse, txPacket)
        ElseIf Len(sDevice) > 0 Then
            ' Without a call id the raw packet is posted as a device event named by its Event
            ' field.
            PostDeviceEvent(Packet.Value("Event"), sDevice, Packet)
        End If

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  ProcessCsta")
        Resume Next
    End Sub

    Public Function GetTel(ByVal sTel As String) As String
        On Error GoTo ErrorHandler

        ' The "N<...>" form is cut to the text between "N<" and ">", then to what follows the
        ' first "/". For example "N<12/201>" gives "201".
        If Left(sTel, 2) = "N<" Then
            sTel = Mid(sTel, 3, InStr(sTel & ">", ">") - 3)

            If InStr(sTel, "/") > 0 Then sTel = Mid(sTel, InStr(sTel, "/") + 1)
            GetTel = sTel
        Else
            ' Any other form is reduced by DigitsOnly, which keeps digits, * and #.
            GetTel = DigitsOnly(sTel)
        End If

        Exit Function

ErrorHandler:
        DealError(Err.Description & "  @  GetTel")
        Resume Next
    End Function

    Public Sub SendStatusMessage()
        On Error GoTo ErrorHandler

        Dim S5 As String

        ' The status message uses a fixed invoke id of 1 that is never registered in Requests and
        ' is wrapped in a different outer tag (162) from requests.
        S5 = Csta.csPack(2, 1, 0)
        S5 = S5 & Csta.csPack(48, Csta.csPack(2, 211, 2) & Csta.csPack(5, "", 0), 0)
        S5 = Csta.csPack(162, S5, 0)

        S5Send(S5)

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  SendStatusMessage")
        Resume Next
    End Sub

    Public Sub ProcessResponse(ByVal Packet As UCClient.dbPacket)
        On Error GoTo ErrorHandler

        ' Unknown invoke ids, including ones already answered, have no entry and are ignored.
        Dim RequestId As Integer = Packet.Value("InvokeId"), Request As String = ""

        ' Requests is locked because NextInvokeId adds to it from host threads. The entry is
        ' removed here, so each id is answered only once.
        SyncLock Requests
            If Requests.ContainsKey(RequestId) Then
                Request = Requests(RequestId)
                Requests.Remove(RequestId)
            End If
        End SyncLock

        If Len(Request) = 0 Then Exit Sub

        ' Internal requests are "Kind:device". "Monitor:201" splits into "Monitor" and "201". A
        ' host RequestId without a colon gives an empty device.
        Dim sDevice As String = Mid(Request, InStr(Request & ":", ":") + 1)
        Request = Left(Request, InStr(Request & ":", ":") - 1)

        ' Function names the kind of answer, and Outcome is used when Function is absent.
        Select Case UCase(Packet.Value("Function", Packet.Value("Outcome")))
            Case "FAILURE"
                Select Case UCase(Request)
                    ' Monitor failures choose the device state from the response enums:
                    ' INVALIDDEVICEID gives OFFLINE, an out-of-service reason gives MISSING (or,
                    ' on the m_Is4000 type, disconnects the equipment), LIMITEXCEEDED gives
                    ' NOLICENSE on the m_Is4000 type, and anything else gives OFFLINE.
                    Case "MONITOR" 'Response event from MonitorStart
                        PostEquipmentInformation("Monitor failed: " & sDevice)
                        Select Case UCase(Packet.Value("ResponseEnum"))
                            Case "INVALIDDEVICEID"
                                PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
                            Case Else
                                Select Case UCase(Packet.Value("A3.ResponseEnum"))
                                    Case "OUTOFSERVICE"
                                        If m_Is4000 = True Then
                                            PostEquipmentInformation("Connection not ready")
                                            PostEquipmentState("DISCONNECTED")
                                        Else
                                            PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=MISSING"))
                                        End If
                                    Case Else
                                        Select Case UCase(Packet.Value("ResponseEnum"))
                                            Case "LIMITEXCEEDED"
                                                If m_Is4000 = True Then
                                                    PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=NOLICENSE"))
                                                End If
                                            Case Else
                                                PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
                                        End Select
                                End Select
                        End Select
                        ' A failed monitor still releases the queue so the next waiting device is
                        ' tried.
                        If MonitorWait = True Then Monitor("#Next", "", "")
                    Case "SNAPSHOT"
                        PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
                End Select

                Exit Sub 'ignore
            Case "MONITORSTART" 'Response event from MonitorStart
                ' A successful monitor marks the link usable for KeepAlive_Worker and records the
                ' switch's monitor id for the device. An old entry under the same id is replaced,
                ' so the newest device wins.
                If UCase(Packet.Value("Outcome")) = "SUCCESS" Then
                    m_Ready = True
                    RequestId = Packet.Value("Monitor", -1)
                    If RequestId = -1 Then Exit Sub
                    SyncLock Monitors
                        If Monitors.ContainsKey(RequestId) Then Monitors.Remove(RequestId)
                        Monitors.Add(RequestId, sDevice)
                    End SyncLock
                    PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=ONLINE"))
                Else
                    PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
                End If
                ' Success or not, the next queued monitor is sent, keeping one request in flight.
                If MonitorWait = True Then Monitor("#Next", "", "")
            Case "MONITORSTOP" 'Response event from UnmonitorDevice
                ' A stop answer without a monitor id changes nothing.
                RequestId = Packet.Value("Monitor", -1)
                If RequestId = -1 Then Exit Sub
                SyncLock Monitors
                    If Monitors.ContainsKey(RequestId) Then Monitors.Remove(RequestId)
                End SyncLock
                PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
            Case "SNAPSHOT"

                ' An idle snapshot means on hook. Otherwise the device goes off hook and the
                ' active call is posted in its reported state under the "tel-id" connection id.
                If UCase(Packet.Value("ConnectionState", "IDLE")) = "IDLE" Then
                    PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=ONHOOK"))
                Else
                    PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFHOOK,Connection=" & Packet.Value("ConnectionTel") & "-" & Packet.Value("ConnectionId")))
                    PostConnectionEvent(Packet.Value("ConnectionTel"), Packet.Value("ConnectionTel") & "-" & Packet.Value("ConnectionId"), UCase(Packet.Value("ConnectionState", "UNKNOWN")), New UCClient.dbPacket("Values", "Call=" & Packet.Value("ConnectionId")))
                End If

            Case "GETAGENT"
                ' p0 holds the logged-in agent number. An empty value means no agent and posts
                ' nothing.
                Dim sAgent As String = Packet.Value("p0", "")
                If Len(sAgent) > 0 Then
                    Dim sUpdate As UCClient.dbPacket

                    sUpdate = New UCClient.dbPacket
                    sUpdate.Value("Agent") = "A" & sAgent
                    PostDeviceEvent("AgentLogin", sDevice, sUpdate)

                    sUpdate = New UCClient.dbPacket
                    ' The numeric cause is turned into a state name by Csta.GetCstaText before it
                    ' is posted alongside AVAILABLE.
                    sUpdate.Value("State") = Csta.GetCstaText("AgentState", CInt(Val(Packet.Value("CauseNo"))))
                    sUpdate.Value("AgentState") = "AVAILABLE"
                    PostDeviceEvent("Update", sAgent, sUpdate)
                End If
            Case "GETDND"
                PostDeviceEvent("Update", sDevice, New UCClient.dbValues("DndState=" & UCase(Packet.Value("State"))))
            Case "GETFORWARD"
                ' Only the forward with cause ALL is reported. A missing Device reports OFF.
                If UCase(Packet.Value("Cause")) <> "ALL" Then Exit Sub
                PostDeviceEvent("Update", sDevice, New UCClient.dbValues("ForwardState=" & UCase(Packet.Value("Device", "OFF"))))
            Case "GETMESSAGE"
                PostDeviceEvent("Update", sDevice, New UCClient.dbValues("MessageState=" & UCase(Packet.Value("State"))))
        End Select

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  ProcessResponse")
        Resume Next
    End Sub

    Public Function NextInvokeId(Optional ByVal sRequestId As String = "") As Integer
        On Error GoTo ErrorHandler

        ' Static counter shared by all calls. It starts at 2 on first use and runs up to 999, then
        ' wraps to 1: after 999 it goes to 1000, which resets it to 1.
        Static m_InvokeId As Integer = 1
        m_InvokeId = m_InvokeId + 1
        ' The increment is not locked, unlike the Requests table.
        If m_InvokeId > 999 Then m_InvokeId = 1
        NextInvokeId = m_InvokeId
        ' Only non-empty request texts are stored, so untracked calls can reuse ids freely.
        If Len(sRequestId) > 0 Then
            SyncLock Requests
                Requests.Add(NextInvokeId, sRequestId)
            End SyncLock
        End If
        Exit Function
ErrorHandler:
        DealError(Err.Description & "  @  NextInvokeId")
        Resume Next
    End Function

    Public Function csPackConnection(ByVal iSequence As Integer, ByVal iConnId As Integer, ByVal sDevice As String) As String
        On Error GoTo ErrorHandler

        ' Each length in the hand-built layout is a single character derived from the device
        ' length l. For device "201", l is 3 and the outer length is 17 or 15 depending on the
        ' layout.
        Dim l As Integer = Len(sDevice)

        If m_Is4000 = True Or m_IsHoome = True Or m_IsBusiness = True Then
            ' m_Is4000, m_IsHoome and business types pack the call id through csPack with size 4,
            ' followed by the device block.
            csPackConnection = ChrW(iSequence) & ChrW(14 + l) & "0" & ChrW(12 + l) & Csta.csPack(128, iConnId, 4) & ChrW(161) & ChrW(4 + l) & "0" & ChrW(2 + l) & ChrW(128) & ChrW(l) & sDevice
        Else
            ' Other types write the call id as two bytes, high then low. For example 300 gives
            ' ChrW(1) and ChrW(44), since 300 is 1 times 256 plus 44.
            csPackConnection = ChrW(iSequence) & ChrW(12 + l) & "0" & ChrW(10 + l) & ChrW(128) & ChrW(2) & ChrW(Int(iConnId / 256)) & ChrW(iConnId Mod 256) & ChrW(161) & ChrW(4 + l) & "0" & ChrW(2 + l) & ChrW(128) & ChrW(l) & sDevice
        End If

        Exit Function

ErrorHandler:
        DealError(Err.Description & "  @  csPackConnection")
        Resume Next
    End Function
#End Region

End Class
