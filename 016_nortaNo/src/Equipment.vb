' Publishes equipment, device and connection events to subscribers of EquipmentEvent, each from a
' thread-pool work item so the poster is not blocked. Every posted packet is stamped with a
' wrapping event number from NextEventNo, an event name and an entity kind. PostConnectionEvent
' keeps the Connections table under the mrSync lock: it finds or allocates a slot by connection
' id, applies state rules for cleared, active, connected and dialed-digit states, merges the
' packet into the slot and raises it, optionally after a delay. Dialed digits are collected per
' connection and reported by SendDialedDigit only after three seconds without a new digit.
' MonitorWaitCheck serialises monitor requests by queueing them while one is in progress and
' handing them back one at a time through "#Next".
Imports System.Xml
Imports System.Net.Sockets
Partial Public Class Equipment
Implements UCClient.Interfaces.IEquipment

    ''' <summary>
    ''' Slot 0 is never used: every scan runs from 1 to UBound. A cleared slot is replaced by a
    ''' fresh Connection with an empty Id and reused before the array grows.
    ''' </summary>
    Public Connections(0) As Connection
    ''' <summary>
    ''' Last number handed out by NextEventNo, kept in the range 1 to 100000 under mrSync.
    ''' </summary>
    Private EventNo As Integer = 0
    Protected m_Id As String = ""
    Public m_Debug As Integer = 0
    Public m_DebugDir As String = ""

    Friend m_Config As New UCClient.dbPacket
    Private MonitorWait As Boolean = False
    ''' <summary>
    ''' Queue of deferred monitor requests, each stored as "device,classtype;" and consumed front
    ''' first by MonitorWaitCheck.
    ''' </summary>
    Private MonitorTodo As String = ""
    Private SnapshotWait As Boolean = False
    Private SnapshotTodo As String = ""
    Private m_Disconnect As Boolean = False
    Public Event EquipmentEvent As UCClient.Interfaces.IEquipment.EquipmentEventEventHandler Implements UCClient.Interfaces.IEquipment.EquipmentEvent


    Private m_Trunk As String = ""
    Private m_Directory As New UCClient.dbPacket
    Private m_Port As Integer = 5060
    Private m_Password As String = ""
    Private m_Quit As Boolean = False
    Private m_AutoCreate As Boolean = False
    Private m_TrunkLength As Integer = 2
    Private m_IsNfon As Boolean
    Private m_IsDalmetro As Boolean
    Private m_Mirage As Integer = 0
    Private m_IncludeTenantInId As Boolean = False
    Private m_aTcpListen As TcpListener
    Public m_UDP As UdpClient

    Public m_EntDevices As New UCClient.dbPacketList(New UCClient.dbPacket().XmlElement)

    Private m_Devices(0) As uaCstaDevice

    Friend m_MonitorPending As String = ","

    Private Const BrandAastra As String = "AS"
    Private Const BrandAcuvox As String = "AC"
    Private Const BrandPanasonic As String = "PA"
    Private Const BrandSamsung As String = "SA"
    Private Const BrandSnom As String = "SN"
    Private Const BrandUnknown As String = "UN"
    Private Const BrandYealink As String = "YL"
    Private Const BranchSep As String = ":"


    '''===========================================================================
    ''' <summary>   
    ''' PostEquipmentInformation: Post an equipment informational message   
    ''' </summary>
    '''
    ''' <param name="sText">    The string to be posted </param>
    '''===========================================================================
    Public Sub PostEquipmentInformation(ByVal sText As String)
        ' With this handler a failing statement is reported through DealError and execution
        ' resumes at the following statement instead of leaving the routine.
        On Error GoTo eh
        Dim Vars As New UCClient.dbPacket

        Vars.Value("Values\Text") = sText
        ' Diagnostics output depends on the debug level, but DebugOutput is called for every
        ' message.
        If m_Debug > 0 Then DiagnosticsOutput(sText)
        DebugOutput("All", "Info: " & sText)
        PostEquipmentEvent("Information", Vars)
        Exit Sub
eh:
        DealError(Err.Description & " @ PostEquipmentInformation")
        Resume Next
    End Sub
    '''===========================================================================
    ''' <summary>     
    ''' PostEquipmentError(): Post an equipment Error message   
    ''' </summary>
    '''
    ''' <param name="sText">    The String to be posted </param>
    '''===========================================================================
    Public Sub PostEquipmentError(ByVal sText As String)
        On Error GoTo eh
        Dim Vars As New UCClient.dbPacket

        Vars.Value("Values\Text") = sText
        DebugOutput("Error", sText)
        PostEquipmentEvent("Error", Vars)
        Exit Sub
eh:
        DealError(Err.Description & " @ PostEquipmentError")
        Resume Next
    End Sub
    '''===========================================================================
    ''' <summary>     
    ''' PostEquipmentState(): Post an equipment State message   
    ''' </summary>
    '''
    ''' <param name="sState">   The String to be posted. </param>
    '''===========================================================================
    Public Sub PostEquipmentState(ByVal sState As String)
        On Error GoTo eh
        Dim Vars As New UCClient.dbPacket

        Vars.Value("Values\State") = sState
        DebugOutput("All", "State: " & sState)
        PostEquipmentEvent("Update", Vars)
        Exit Sub
eh:
        DealError(Err.Description & " @ PostEquipmentState")
        Resume Next
    End Sub
    '''===========================================================================
    ''' <summary>    
    ''' PostEquipmentEvent: Generic post equipment event routine   
    ''' </summary>
    '''
    ''' <param name="sEvent">   The event string to be posted </param>
    '''===========================================================================
    Public Sub PostEquipmentEvent(ByVal sEvent As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
        On Error GoTo eh

        ' A packet passed in is written to directly, so its EventNo, Event and Entity keys are
        ' overwritten for the caller too.
        If Vars Is Nothing Then Vars = New UCClient.dbPacket
        Vars.Value("EventNo") = NextEventNo()
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "EQUIPMENT"
        DebugOutput("Event", sEvent & ": " & Vars.OuterXml)
        ' Queued rather than raised inline, so subscribers run on pool threads and events queued
        ' close together may reach them in any order.
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Exit Sub
eh:
        DealError(Err.Description & " @ PostEquipmentEvent")
        Resume Next
    End Sub
    '''===========================================================================
    ''' <summary>   
    ''' PostDeviceEvent: Generic post device event routine   
    ''' </summary>
    '''
    ''' <param name="sEvent">   The event string to be posted </param>
    '''===========================================================================
    Public Sub PostDeviceEvent(ByVal sEvent As String, ByVal sDevice As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
        On Error GoTo eh

        If Vars Is Nothing Then Vars = New UCClient.dbPacket
        ' With no device name nothing is posted and no event number is consumed.
        If Len(sDevice) = 0 Then Exit Sub
        Vars.Value("EventNo") = NextEventNo()
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "DEVICE"
        Vars.Value("Device") = sDevice
        DebugOutput(sDevice, sEvent & ": " & Vars.OuterXml)
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Exit Sub
eh:
        DealError(Err.Description & " @ PostDeviceEvent")
        Resume Next
    End Sub
    '''===========================================================================
    ''' <summary>  
    ''' PostConnectionEvent: Generic post Connection event  
    ''' </summary>
    '''
    ''' <param name="sDevice">  The device sending the Message </param>
    ''' <param name="ConnId">   The Connection Id </param>
    ''' <param name="sState">   A state string </param>
    '''===========================================================================
    Public Sub PostConnectionEvent( _
                ByVal sDevice As String, _
                ByVal ConnId As String, _
                ByVal sState As String, _
                Optional ByVal Vars As UCClient.dbPacket = Nothing)
        Dim p As Integer
        On Error GoTo eh

        ' Both a device and a connection id are required; with either empty nothing is posted or
        ' stored.
        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Exit Sub
        ' A missing or invalid packet becomes an empty one; a valid one is replaced by its Clone
        ' result before the keys below are written.
        If Vars Is Nothing OrElse Not Vars.Valid Then
            Vars = New UCClient.dbPacket
        Else
            Vars = Vars.Clone("")
        End If
        ' State mapping: "cleared" in any case gives a Remove event; a leading underscore gives a
        ' Private event, e.g. "_Ringing" stores "Ringing" under Private\State; anything else is an
        ' Update whose State is set unless the state is "UPDATE" itself.
        If UCase(sState) = "CLEARED" Then
            Vars.Value("Event") = "Remove"
        ElseIf Left(sState, 1) = "_" Then
            Vars.Value("Event") = "Private"
            Vars.Value("Private\State") = Mid(sState, 2)
        Else
            Vars.Value("Event") = "Update"
            If UCase(sState) <> "UPDATE" Then Vars.Value("State") = sState
        End If
        Vars.Value("Device") = sDevice
        ' Held until the end of the routine, so every early exit below must call Monitor.Exit
        ' first; the recursive calls further down re-enter it on the same thread.
        System.Threading.Monitor.Enter(mrSync)

        Dim hConnection As Integer

        If Len(ConnId) > 0 Then
            ' The scan stops with p on the slot whose Id matches, while hConnection remembers the
            ' first empty slot for reuse. For a "CLEARED" state with ConnId "*", every live
            ' connection of sDevice (of all devices when sDevice is "*") is cleared by a recursive
            ' call and hConnection is set to -1.
            hConnection = 0
            For p = 1 To UBound(Connections)
                If Connections(p).Id = ConnId Then Exit For
                If UCase(sState) = "CLEARED" Then
                    If ConnId = "*" And Len(Connections(p).Id) > 0 Then
                        If sDevice = "*" Or Connections(p).Value("Device") = sDevice Then
                            PostConnectionEvent(Connections(p).Value("Device"), Connections(p).Id, "CLEARED")
                            hConnection = -1
                        End If
                    End If
                End If
                If hConnection = 0 AndAlso Len(Connections(p).Id) = 0 Then hConnection = p
            Next
            ' After a wildcard clear each connection has already posted its own Remove event, so
            ' nothing is posted for "*".
            If hConnection = -1 Then System.Threading.Monitor.Exit(mrSync) : Exit Sub
            ' No slot matched, so the loop left p one past UBound.
            If p > UBound(Connections) Then
                If IsTrue(Vars.Value("_NoCreate")) Then System.Threading.Monitor.Exit(mrSync) : Exit Sub

                ' An Update for an unknown connection creates it only when PreviousConnection is
                ' given, and it is then recorded as CREATED.
                If UCase(sState) = "UPDATE" Then
                    If Len(Vars.Value("PreviousConnection")) = 0 Then System.Threading.Monitor.Exit(mrSync) : Exit Sub
                    sState = "CREATED"
                End If

                If hConnection > 0 Then
                    p = hConnection
                Else
                    ' Example: UBound 3 with no empty slot leaves p at 4, so the array grows to
                    ' 0..4 and slot 4 gets a new Connection.
                    ReDim Preserve Connections(p)
                    Connections(p) = New Connection
                End If
                Connections(p).Value("DynamicId") = Vars.Value("DynamicId")
                Connections(p).Value("Id") = ConnId
                Connections(p).Value("Start") = Now
                Connections(p).Value("Device") = sDevice
                Connections(p).Created = Now
            End If
        End If
        ' Digits are appended only while the call is not connected, e.g. "12" plus Digit "3" gives
        ' "123". A SendDialedDigit worker is queued for each digit and no event is raised here.
        If UCase(sState) = "DIALEDDIGIT" Then
            If UCase(Connections(p).Value("State")) <> "CONNECTED" Then
                Connections(p).Value("DialedDigits") = Connections(p).Value("DialedDigits") & Vars.Value("Digit")
                Connections(p).Value("_DigitXfer") = "1"
            End If
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf SendDialedDigit, Connections(p))
            System.Threading.Monitor.Exit(mrSync)
            Exit Sub
        ElseIf UCase(sState) = "ACTIVE" Then
            ' ACTIVE is reported as an update: any other CONNECTED connection of the same device
            ' is posted as HELDXFER, and if this connection was HELD or HELDXFER the packet's
            ' State becomes CONNECTED.
            sState = "UPDATE"
            Vars.Value("State") = sState
            For Each cx As Connection In Connections
                ' Slot 0 and never-filled slots hold Nothing, so they are skipped here.
                If (cx Is Nothing) Then
                    ' blank
                ElseIf cx.Value("Device") = sDevice _
                            And cx.Value("State") = "CONNECTED" _
                            And cx.Id <> ConnId Then
                    PostConnectionEvent(sDevice, cx.Id, "HELDXFER")
                ElseIf cx.Value("Device") = sDevice _
                            And (cx.Value("State") = "HELD" Or cx.Value("State") = "HELDXFER") _
                            And cx.Id = ConnId Then
                    Vars.Value("State") = "CONNECTED"
                End If
            Next
        ElseIf UCase(sState) = "CONNECTED" Then
            Dim sDialedDigits As String

            ' On connect the collected digits become CalledTel and are cleared, which also makes
            ' any pending SendDialedDigit worker see a changed length and quit.
            sDialedDigits = Connections(p).Value("DialedDigits")
            If Len(sDialedDigits) > 0 Then
                Vars.Value("CalledTel") = sDialedDigits
                Connections(p).Value("DialedDigits") = ""
            End If
        End If
        ' The connection id travels in the Connection key set below, while Device and DynamicId
        ' come from the slot.
        Vars.Value("Id") = ""
        Vars.Value("Device") = sDevice
        Vars.Value("DynamicId") = Connections(p).Value("DynamicId")
        Connections(p).Merge(Vars, False)
        ' A concrete state is stored on the slot; an empty or "UPDATE" state instead reports the
        ' slot's current State in the event.
        If Len(sState) > 0 And UCase(sState) <> "UPDATE" Then
            Connections(p).Value("State") = sState
        Else
            Vars.Value("State") = Connections(p).Value("State")
        End If
        ' Resetting the slot gives it an empty Id, so later scans treat it as free.
        If UCase(sState) = "CLEARED" Then Connections(p) = New Connection
        Vars.Value("EventNo") = NextEventNo()
        Vars.Value("Entity") = "CONNECTION"
        Vars.Value("Connection") = ConnId
        If m_Debug > 4 And ConnId <> "*" Then
            Dim sFile As String
            ' Turns the id into a file name, e.g. "<sip:1@x>" becomes "_sip_1_x_"; each event is
            ' appended to that connection's file under m_DebugDir.
            sFile = Replace(Replace(Replace(Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_") _
                        , "*", "_"), "<", "_"), ">", "_"), "@", "_"), "|", "")
            My.Computer.FileSystem.WriteAllText( _
                            m_DebugDir & "Conn" & sFile & ".txt", _
                            Now.ToLongTimeString & "." & _
                            CStr(Now.Millisecond) & ": " & _
                            Vars.OuterXml & vbCrLf, _
                            True)
        End If
        ' With DontSend the slot is still updated, but no event is raised.
        If IsTrue(Vars.Value("DontSend")) Then System.Threading.Monitor.Exit(mrSync) : Exit Sub

        ' Delay is in milliseconds, as passed to Thread.Sleep in RaiseDelayEvent.
        If Val(Vars.Value("Delay")) > 0 Then
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaiseDelayEvent, Vars)
        Else
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        End If
        System.Threading.Monitor.Exit(mrSync)
        Exit Sub
eh:
        DealError(Err.Description & " @ PostConnectionEvent")
        Resume Next
    End Sub
    Public Function GetConnection(ByVal sDevice As String, ByVal ConnId As String) As Connection

        On Error GoTo eh

        If Len(sDevice) = 0 OrElse Len(ConnId) = 0 Then Return Nothing
        ' A ConnId of the form "#STATE", e.g. "#HELD", returns the device's first connection in
        ' that state (unless the device name itself starts with "#"); otherwise the Id must match
        ' exactly. Nothing is returned when no slot fits.
        For p = 1 To UBound(Connections)
            If Connections(p) Is Nothing OrElse Len(Connections(p).Id) = 0 Then Continue For
            If Connections(p).Value("Device") <> sDevice Then Continue For
            If Left(ConnId, 1) = "#" AndAlso Left(sDevice, 1) <> "#" Then
                If Connections(p).Value("State") = Mid(ConnId, 2) Then Return Connections(p)
            Else
                If Connections(p).Id = ConnId Then Return Connections(p)
            End If
        Next
        Return Nothing
eh:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function
    Public Function GetConnection(ByVal sDevice As String, ByVal hDevice As Integer) As Connection

        On Error GoTo eh

        If Len(sDevice) = 0 OrElse hDevice = 0 Then Return Nothing
        For p = 1 To UBound(Connections)
            If Connections(p) Is Nothing OrElse Len(Connections(p).Id) = 0 Then Continue For
            If Connections(p).Value("Device") <> sDevice Then Continue For
            ' The slot's Id text is compared numerically with the handle; a zero handle returns
            ' Nothing before the scan.
            If (Connections(p).Id & "") = hDevice Then Return Connections(p)
        Next
        Return Nothing
eh:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function
    Public Sub RaisePoolEvent(ByVal state As Object)

        On Error GoTo eh

        ' Thread-pool callback; the state object must be the dbPacket queued by one of the Post
        ' routines.
        Dim Vars As UCClient.dbPacket = DirectCast(state, UCClient.dbPacket)
        RaiseEvent EquipmentEvent(Vars)
        Exit Sub
eh:
        DealError(Err.Description & "  @  RaisePoolEvent")
        Resume Next
    End Sub
    Public Sub RaiseDelayEvent(ByVal state As Object)

        On Error GoTo eh

        Dim Vars As UCClient.dbPacket = DirectCast(state, UCClient.dbPacket)
        ' Blocks the pool thread for the whole delay before raising the event.
        System.Threading.Thread.Sleep(Vars.Value("Delay"))
        RaiseEvent EquipmentEvent(Vars)
        Exit Sub
eh:
        DealError(Err.Description & "  @  RaisePoolEvent")
        Resume Next
    End Sub
    Public Sub SendDialedDigit(ByVal state As Object)
        On Error GoTo eh

        Dim Connection As Connection = DirectCast(state, Connection)
        Dim Digits As String = Connection.Value("DialedDigits")

        ' One worker runs per dialed digit; the digits are read now and compared again after the
        ' wait.
        If Len(Digits) = 0 Then Exit Sub
        Dim x As New System.Threading.ManualResetEvent(False)
        ' The event is never set, so this is a plain three-second wait.
        x.WaitOne(3000)
        x.Close()
        If UCase(Connection.Value("Values\State")) = "CONNECTED" Then Exit Sub
        ' If another digit arrived during the wait, the worker queued for that digit reports
        ' instead. Example: "1" then "2" one second apart: the first worker sees "1" become "12"
        ' and quits; the second sees "12" unchanged and posts CalledTel=12.
        If Len(Digits) <> Len(Connection.Value("DialedDigits")) Then Exit Sub
        ' Re-enters PostConnectionEvent with the slot's current state, so the digits go out as an
        ' ordinary connection event under the lock.
        PostConnectionEvent(Connection.Value("Device"), _
                            Connection.Id, _
                            Connection.Value("State"), _
                            New UCClient.dbValues("CalledTel=" & Digits))
        Exit Sub
eh:
        DealError(Err.Description & "  @  SendDialedDigit")
        Resume Next
    End Sub
    Protected Function DigitsOnly(ByVal Txt As String, _
                                        Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo eh

        Dim RetVal As String = ""
        ' Keeps digits, "*" and "#". With AllowSpace it also keeps ".", "(", ")" and "+" when the
        ' next non-blank character is a digit, and turns spaces into single separators. Example:
        ' "+44 (0)20" stays "+44 (0)20" with AllowSpace and becomes "44020" without.
        While Len(Txt)
            If InStr("0123456789*#", Left(Txt, 1)) Then RetVal &= Left(Txt, 1)
            If AllowSpace And InStr(".()+", Left(Txt, 1)) _
                            And InStr("0123456789", Left(Trim(Mid(Txt, 2, 10)) & "x", 1)) > 0 Then
                RetVal &= Left(Txt, 1)
            End If
            ' A space is added only when the result so far is non-empty and does not already end
            ' in a space, so leading and repeated spaces are dropped.
            If AllowSpace And Left(Txt, 1) = " " And Right(" " & RetVal, 1) <> " " Then RetVal &= " "
            Txt = Mid(Txt, 2)
        End While
        Return RetVal
eh:
        DealError(Err.Description & "  @  basGlobal.DigitsOnly")
        Resume Next
    End Function

    Public Function MonitorWaitCheck(ByRef sDevice As String, _
                                     ByRef sClassType As String) As Boolean
        On Error GoTo eh

        ' "#Next" pops the first queued entry into sDevice and sClassType by reference, e.g.
        ' "100,A;200,B;" yields "100" and "A" and leaves "200,B;". An entry without a comma gives
        ' an empty class. When the queue is empty, waiting ends and True is returned.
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
            MonitorTodo &= sDevice & "," & sClassType & ";"
            Return True
        End If
        ' The first request, or a popped one, marks a request as in progress and returns False so
        ' the caller proceeds.
        MonitorWait = True
        Return False
eh:
        DealError(Err.Description & " @ Equipment.MonitorWait")
        Resume Next
    End Function

    ''' <summary>
    ''' Guards both the Connections table and EventNo; NextEventNo can be called while
    ''' PostConnectionEvent already holds it because the lock is re-entrant.
    ''' </summary>
    Private mrSync As New Object

    Private Function NextEventNo() As Integer
        SyncLock mrSync
            ' Wraps from 100000 back to 1, so numbers run 1 to 100000 and are never 0.
            EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
            Return EventNo
        End SyncLock
    End Function

End Class
