' Pairs up call records reported by a UC session and asks the session to join each matched pair.
' At startup, either as a Windows service or with -debug, an Initialize command is queued; the
' queue handler connects the session, and on CONNECTED it checks the licence, loads settings and
' channel entities, and starts a call monitor. Monitor events go through the same queue into the
' shared Calls array under CallsLock. A one-second timer scores each changed call against the
' others, by fuzzy rules or by channel trunk ranges, and sends JoinCalls for the best pair at or
' above gMinimumMatch. Each routine reports errors to DealError and resumes at the next statement.
Imports System.Drawing
Imports System.ServiceProcess
Imports UCClient.Session
Imports UCClient


Module UCCallMatcher
    ''' <summary>
    ''' Unmatched calls are dropped this many seconds after Completed is set; the timer applies this
    ''' test before the shorter matched-call test.
    ''' </summary>
    Public gKeepCompletedCalls As Integer = 10          'Seconds to keep completed calls (for debugging)
    Public gKeepMatchedCalls As Integer = 3             'Seconds to next run of matching a call which has already been matched once
    Public gMinimumMatch As Integer = 60                'Minimum percentage for match
    ''' <summary>
    ''' Loaded from the configuration on CONNECTED with a default of "1", so this False only applies
    ''' before settings load; when True the timer skips a pair whose partner's own best MatchId is
    ''' another call.
    ''' </summary>
    Public gDoubleMatch As Boolean = False              'Can this call be used more than once
    ''' <summary>
    ''' When True, the timer never compares a call against one already flagged Matched.
    ''' </summary>
    Public gMatchOnce As Boolean = False                'Can a child call only match to one parent call
    Public gConfig As New dbPacket                      'Configuration settings
    Public gDebug As Integer = 0
    Public WithEvents scSession As Session
    Public WithEvents qMaster As New EventQueue(False)
    ''' <summary>
    ''' Starts with one empty slot and grows by one only when no empty slot is free; the timer and
    ''' MonitorEvent read and write it only inside SyncLock CallsLock, because they run on different
    ''' threads.
    ''' </summary>
    Public Calls(0) As clsCall
    Public ReadOnly CallsLock As New Object
    Public WithEvents Channels As Entities = Nothing
    Public CurrPath As String = ""
    ''' <summary>
    ''' Set by the QUIT queue command; Main blocks on it in debug mode.
    ''' </summary>
    Public mrQuit As New Threading.ManualResetEvent(False)
    Public MatchColors As New dbPacket
    ''' <summary>
    ''' Colour of the most recent match, advanced by the timer so each joined pair gets the next
    ''' colour in a ten-colour cycle.
    ''' </summary>
    Public gLastColor As Color = Color.Red


    ''' <summary>
    ''' One monitored call: the latest packet from the CALL monitor plus the matching bookkeeping
    ''' the timer keeps.
    ''' </summary>
    Public Class clsCall
        Public Id As String
        Public Packet As dbPacket
        ''' <summary>
        ''' Holds the best score so far (MatchPerc) and the Id of the call that produced it
        ''' (MatchId), written by Compare.
        ''' </summary>
        Public Comparisons As New dbPacket
        Public Start As Date = Now()
        ''' <summary>
        ''' Far-future value that marks a call as still active; the timer's age tests stay negative
        ''' until a REMOVE event sets it to Now.
        ''' </summary>
        Public Completed As Date = #1/1/2099#
        Public Matched As Boolean = False
        Public BackColor As Color = Color.White
        ''' <summary>
        ''' True on creation and whenever MonitorEvent stores a new packet; the timer only looks for
        ''' matches for calls with this flag.
        ''' </summary>
        Public Changed As Boolean = True
        Public State As String = ""

        ''' <summary>
        ''' Default property, so Me("Trunk") and Calls(i)("Channel") read fields straight from
        ''' Packet.
        ''' </summary>
        Public Default Property Value(sName As String) As Object
            Get
                'Return a field in the call packet
                Return Packet(sName)
            End Get
            Set(value As Object)
                Packet(sName) = value
            End Set
        End Property

        Public ReadOnly Property External() As Boolean
            Get
                Dim sTel As String

                ' A call is external if it carries a Channel or Trunk field, or if ExternalTel
                ' found a number of at least 8 characters.
                If Len(Me("Channel")) > 0 Then Return True
                If Len(Me("Trunk")) > 0 Then Return True

                sTel = ExternalTel

                If Len(sTel) >= 8 Then Return True

                Return False
            End Get
        End Property

        Public ReadOnly Property ExternalTel() As String
            Get
                Dim sTel As String
                On Error GoTo ERROR_ExternalTel

                'Find the external party
                sTel = Packet.Value("CallerContact\Tel")
                ' Caller number is preferred; called number is only used when the caller is
                ' shorter than 8 characters. For example caller "201" and called "0123456789"
                ' gives "0123456789", and if both are short the result is empty.
                If Len(sTel) < 8 Then sTel = Packet.Value("CalledContact\Tel")
                If Len(sTel) < 8 Then sTel = ""

                GoTo TidyUpAndExit

ERROR_ExternalTel:
                DealError(Err.Description & "  @  ExternalTel")
                ' On error the Resume Next continues with the following statement, so sTel is
                ' still returned.
                Resume Next

TidyUpAndExit:
                Return sTel
            End Get
        End Property

        ''' <summary>
        ''' Scores this call against cCall from 0 to 100 and records the best score in Comparisons,
        ''' so a later check can see which call this one preferred.
        ''' </summary>
        Public Function Compare(cCall As clsCall) As Integer
            Dim iResult As Integer
            On Error GoTo ERROR_Compare

            'Only compare calls if one is external
            If External And cCall.External Then
                ' Channel-based matching is used only when channel entities were loaded; with
                ' none, only the fuzzy number, direction and time rules apply.
                If Channels.Count = 0 Then
                    iResult = CompareCallsFuzzy(Me, cCall)
                    DiagOutput(2, "FuzzyResult:  = " & iResult & DebugOutput() & "; " & cCall.DebugOutput())
                Else
                    iResult = CompareCallsChannel(Me, cCall)
                    DiagOutput(2, "FuzzyChannel: " & iResult & " = " & DebugOutput() & "; " & cCall.DebugOutput())
                End If
            End If

            'Store the best comparison result in the comparison table within the call
            If iResult >= Comparisons.Value("MatchPerc", 0) Then
                Comparisons.Value("MatchPerc") = iResult
                Comparisons.Value("MatchId") = cCall.Id
            End If

            Return iResult

ERROR_Compare:
            DealError(Err.Description & "  @  clsCall.Compare")
            Resume Next

        End Function

        Public Function DebugOutput() As String
            On Error GoTo ERROR_DebugOutput

            ' One-line summary of the call used in diagnostic output.
            Return Start & " " & CallerTel & "->" & CalledTel & " " & Direction & " " & External & " " & State & " " & Me("Trunk") & "/" & Me("Channel")

ERROR_DebugOutput:
            DealError(Err.Description & "  @  clsCall.DebugOutput")
            Resume Next

        End Function

        Public ReadOnly Property Direction As String
            Get
                ' A space is appended so an empty Direction yields " ", which matches neither "I"
                ' nor "O" in the fuzzy rules.
                Return Left(Packet.Value("Direction") & " ", 1)
            End Get
        End Property

        Public ReadOnly Property CallerTel As String
            Get
                Return Packet.Value("CallerContact\Tel")
            End Get
        End Property

        Public ReadOnly Property CalledTel As String
            Get
                Return Packet.Value("CalledContact\Tel")
            End Get
        End Property

        Public ReadOnly Property OriginalCallerTel As String
            Get
                Return Packet.Value("CallerContact\OriginalTel")
            End Get
        End Property

        Public ReadOnly Property OriginalCalledTel As String
            Get
                Return Packet.Value("CalledContact\OriginalTel")
            End Get
        End Property

        Public ReadOnly Property Duration As Integer
            Get
                ' Total duration in seconds, 0 when absent; the fuzzy rules only score duration
                ' when Call1's value is above 0.
                Return Packet.Value("DurationTotal", 0)
            End Get
        End Property
    End Class

    Public Sub Main()
        On Error GoTo ERROR_Main

        ' Debug mode runs in-process with a form on its own thread and waits for a QUIT command;
        ' otherwise the service host runs BaseService.
        If My.Application.CommandLineArgs.Count > 0 AndAlso InStr(Command(), "-debug", CompareMethod.Text) > 0 Then
            ShowDebug()
            ' Queuing Initialize makes setup run on the queue's handler like every other event,
            ' not on this thread.
            qMaster.EnqueueCommand("Initialize", "")
            mrQuit.WaitOne()
            Quit()
            ' Gives other threads time to finish before End stops the process.
            Threading.Thread.Sleep(2000)
            End
        Else
            ServiceBase.Run(New BaseService)
        End If

        Exit Sub

ERROR_Main:
        DealError(Err.Description & "  @  Main")
        Resume Next

    End Sub

    Sub ShowDebug()
        Dim trdDebug As New System.Threading.Thread(AddressOf ShowDebugThread)
        trdDebug.Start()
    End Sub

    Sub ShowDebugThread()
        Dim xfrmDebug As New frmDebug()
        xfrmDebug.ShowDialog()
    End Sub

    Sub Quit()
        On Error GoTo ERROR_Quit

        Threading.Thread.Sleep(2000)        'Give other controls a chance to tidy up
        End
        Exit Sub

ERROR_Quit:
        DealError(Err.Description & "  @  Quit")
        Resume Next

    End Sub

    ''' <summary>
    ''' Central dispatcher for every queued packet: session and monitor events carry a Source set by
    ''' the async handlers, and anything else, such as the Initialize and QUIT commands, is routed
    ''' by its Command field.
    ''' </summary>
    Private Sub qMaster_NextEvent(pEvent As dbPacket) Handles qMaster.NextEvent
        On Error GoTo ERROR_qMaster_NextEvent

        Select Case UCase(pEvent.Value("Source"))
            Case "SESSION"
                SessionEvent(pEvent("Category"), pEvent("Command"), pEvent)
            Case "MONITOR"
                MonitorEvent(pEvent("MonitorId"), pEvent("Event"), pEvent)
            Case Else
                Select Case UCase(pEvent.Value("Command"))
                    Case "INITIALIZE"
                        Initialize()
                    ' Accepted and ignored, so a ping produces no action.
                    Case "PING"
                    Case "QUIT"
                        mrQuit.Set()
                End Select
        End Select

        GoTo TidyUpAndExit

ERROR_qMaster_NextEvent:
        DealError(Err.Description & "  @  qMaster_NextEvent")
        Resume Next

TidyUpAndExit:

    End Sub

    ''' <summary>
    ''' Loads settings, applies command-line overrides, connects the session and starts the matching
    ''' timer; the rest of setup waits for the CONNECTED session event.
    ''' </summary>
    Public Sub Initialize()
        On Error GoTo ERROR_Initialize

        Dim uRes As dbResult
        Dim sCmdLine As String

        LoadSettings("")
        For Each sCmdLine In My.Application.CommandLineArgs
            ' Each argument "-Key=Value" stores Value under Key with every hyphen removed;
            ' "-Debug=2" sets Debug to "2", and an argument with no "=", such as "-debug", stores
            ' an empty value under "debug".
            xMachineSettings.Value(Replace(Left(sCmdLine, InStr(sCmdLine & "=", "=", CompareMethod.Binary) - 1), "-", "")) = Mid(sCmdLine, InStr(sCmdLine & "=", "=", CompareMethod.Binary) + 1)
        Next

        CurrPath = My.Application.Info.DirectoryPath & "\"

        'Connect to the control
        scSession = New Session
        ' Server address comes from Machine\Server in the loaded settings, with a fixed fallback
        ' value.
        uRes = scSession.AutoConnectService(GetSetting("Machine\Server", "255.255.255.255"), "UC Call Matcher", "SVC", "MATCHING")

        ' First tick after one second and then every second; each tick runs on a thread-pool
        ' thread, hence the shared lock around Calls.
        Timer1 = New System.Threading.Timer(AddressOf Timer1_Timer, Nothing, 1000, 1000)

        Exit Sub

ERROR_Initialize:
        DealError(Err.Description & "  @  Initialize")
        Resume Next

    End Sub

    ''' <summary>
    ''' Writes a status text to the MATCHING system page entity so progress can be seen from the
    ''' session.
    ''' </summary>
    Sub SendText(sText As String)
        On Error GoTo ERROR_SendText

        Dim uset As New dbValues
        uset.Value("Text") = sText

        scSession.dbSet("SYSTEMPAGE", New dbFilter("Id", "MATCHING"), uset)

        Exit Sub

ERROR_SendText:
        DealError(Err.Description & "  @  SendText")
        Resume Next
    End Sub

    Private WithEvents Timer1 As System.Threading.Timer

    ''' <summary>
    ''' Matching pass: clears out old completed calls, then for each changed call finds the
    ''' highest-scoring partner and joins the pair.
    ''' </summary>
    Sub Timer1_Timer(state As Object)
        On Error GoTo ERROR_Timer1_Timer
        Dim iBestMatch As Integer
        Dim iBestMatchFound As Integer
        Dim i As Integer
        Dim j As Integer
        Dim iMatch As Integer

        'Find calls which need to be matched
        SyncLock CallsLock
            For i = 0 To UBound(Calls)
                If Calls(i) Is Nothing Then
                    'Ignore
                ElseIf DateDiff(DateInterval.Second, Calls(i).Completed, Now()) > gKeepCompletedCalls Then
                    Calls(i) = Nothing
                ElseIf Calls(i).Matched Then
                    If DateDiff(DateInterval.Second, Calls(i).Completed, Now()) > gKeepMatchedCalls Then Calls(i) = Nothing
                ElseIf Calls(i).Changed Then
                    ' iBestMatch -1 means no candidate reached gMinimumMatch.
                    iBestMatch = -1
                    iBestMatchFound = 0

                    'Find best match for this call
                    For j = 0 To UBound(Calls)
                        If (i = j) Then
                            'Ignore
                        ElseIf Calls(j) Is Nothing Then
                            'Ignore
                        ElseIf gMatchOnce AndAlso Calls(j).Matched Then
                            'Ignore
                        Else
                            iMatch = Calls(i).Compare(Calls(j))
                            If iMatch >= gMinimumMatch Then
                                ' Strict greater-than, so among equal top scores the lowest index
                                ' wins.
                                If iMatch > iBestMatchFound Then
                                    iBestMatchFound = iMatch
                                    iBestMatch = j
                                End If
                            End If
                        End If
                    Next

                    'Notify matches for this call
                    If iBestMatch >= 0 Then
                        ' The partner's MatchId was written when that partner ran its own Compare
                        ' loop; if it points elsewhere and gDoubleMatch is on, the pair is left
                        ' unjoined.
                        If Calls(iBestMatch).Comparisons.Value("MatchId") <> Calls(i).Id AndAlso gDoubleMatch Then
                            'Ignore
                        Else
                            ' Steps to the next colour; any colour outside the cycle, including
                            ' the starting Red's successor chain end, restarts at Red, so the
                            ' first match gets Orange.
                            Select Case gLastColor
                                Case Color.Red
                                    gLastColor = Color.Orange
                                Case Color.Orange
                                    gLastColor = Color.Yellow
                                Case Color.Yellow
                                    gLastColor = Color.Green
                                Case Color.Green
                                    gLastColor = Color.Blue
                                Case Color.Blue
                                    gLastColor = Color.Indigo
                                Case Color.Indigo
                                    gLastColor = Color.Pink
                                Case Color.Pink
                                    gLastColor = Color.Brown
                                Case Color.Brown
                                    gLastColor = Color.Maroon
                                Case Color.Maroon
                                    gLastColor = Color.GreenYellow
                                Case Else
                                    gLastColor = Color.Red
                            End Select
                            Calls(i).Matched = True
                            Calls(i).BackColor = gLastColor
                            Calls(iBestMatch).Matched = True
                            Calls(iBestMatch).BackColor = gLastColor

                            ' Asks the session to join the two calls by Id; the "Tmp" argument is
                            ' passed as given.
                            scSession.dbCommand("SESSION", "JoinCalls", New dbPacket("Packet", "CallId1=" & Calls(i).Id & ",CallId2=" & Calls(iBestMatch).Id), "Tmp")
                        End If
                    End If
                End If
            Next i
        End SyncLock

        Exit Sub

ERROR_Timer1_Timer:
        DealError(Err.Description & "  @  Timer1_Timer")
        Resume Next

    End Sub

    ''' <summary>
    ''' Tags session events with Source and Command and queues them, so SessionEvent runs on the
    ''' queue's handler; an empty event name is tagged Host and falls to the command dispatch.
    ''' </summary>
    Private Sub scSession_AsyncEvent(sEventCategory As String, sEventName As String, xPacket As dbPacket) Handles scSession.AsyncEvent
        On Error GoTo ERROR_scSession_AsyncEvent

        If xPacket Is Nothing Then Exit Sub

        If Len(sEventName) = 0 Then
            xPacket.Value("Source") = "Host"
        Else
            xPacket.Value("Source") = "Session"
            xPacket.Value("Command") = sEventName
        End If

        xPacket.Value("Category") = sEventCategory
        qMaster.EnqueuePacket(xPacket)

        Exit Sub

ERROR_scSession_AsyncEvent:
        DealError(Err.Description & "  @  scSession_AsyncEvent")
        Resume Next

    End Sub

    ''' <summary>
    ''' Tags monitor packets with Source Monitor and the monitor Id and queues them for
    ''' MonitorEvent.
    ''' </summary>
    Private Sub scSession_AsyncMonitor(sMonitorId As String, sEventName As String, xPacket As dbPacket) Handles scSession.AsyncMonitor
        On Error GoTo ERROR_scSession_AsyncMonitor

        If xPacket Is Nothing Then Exit Sub

        xPacket.Value("Source") = "Monitor"
        xPacket.Value("MonitorId") = sMonitorId
        xPacket.Value("Command") = sEventName
        qMaster.EnqueuePacket(xPacket)

        Exit Sub

ERROR_scSession_AsyncMonitor:
        DealError(Err.Description & "  @  scSession_AsyncMonitor")
        Resume Next

    End Sub


    ''' <summary>
    ''' Keeps Calls in step with the CALL monitor: REMOVE marks a call completed, and any other
    ''' event stores the new packet in the call's slot, creating the slot if needed.
    ''' </summary>
    Private Sub MonitorEvent(sMonitorId As String, sCmd As String, xPacket As UCClient.dbPacket)
        On Error GoTo ERROR_MonitorEvent

        Dim sCallId As String = xPacket.Value("Id")
        ' The call fields sit under the Values sub-packet; events without it are ignored.
        Dim xCall As UCClient.dbPacket = xPacket.SubPacket("Values", False)
        Dim iCall As Integer
        Dim iCall2 As Integer

        Select Case sMonitorId
            Case "MonCalls"
                If xCall Is Nothing Then Exit Sub
                SyncLock CallsLock
                    iCall = -1
                    ' One pass finds both the first empty slot and the slot already holding this
                    ' Id; an existing slot overrides the empty one.
                    For iCall2 = 0 To UBound(Calls)
                        If Calls(iCall2) Is Nothing Then
                            'Blank entry....
                            If iCall = -1 Then iCall = iCall2
                        ElseIf Calls(iCall2).Id = sCallId Then
                            If sCmd = "REMOVE" Then
                                ' Every slot with this Id gets Completed set, because the loop
                                ' does not stop on REMOVE; the timer frees it later.
                                Calls(iCall2).Completed = Now()
                            Else
                                iCall = iCall2
                                Exit For
                            End If
                        End If
                    Next

                    If sCmd = "REMOVE" Then Exit Sub

                    If iCall = -1 Then
                        ' No existing or empty slot, so the array grows by one and the call takes
                        ' the new last slot.
                        iCall = UBound(Calls) + 1
                        ReDim Preserve Calls(iCall)
                    End If

                    ' A reused empty slot gets a fresh clsCall, so Start, Matched, colour and
                    ' Comparisons all reset.
                    If Calls(iCall) Is Nothing Then Calls(iCall) = New clsCall
                    Calls(iCall).Id = sCallId

                    Calls(iCall).Packet = xCall
                    Calls(iCall).State = xCall.Value("State")
                    ' Flags the call so the next timer pass scores it again with the new data.
                    Calls(iCall).Changed = True
                End SyncLock
        End Select

        Exit Sub

ERROR_MonitorEvent:
        DealError(Err.Description & "  @  MonitorEvent")
        Resume Next

    End Sub

    ''' <summary>
    ''' On CONNECTED runs the full setup in order: licence, configuration, hosting, channels, then
    ''' the call monitor, so channel ranges exist before any call arrives.
    ''' </summary>
    Private Sub SessionEvent(sEventCategory As String, sCmd As String, xPacket As UCClient.dbPacket)
        On Error GoTo ERROR_SessionEvent

        Dim uFilter As New dbFilter("ClassType=SM")
        Dim uRes As dbResult

        Select Case sCmd
            Case "CONNECTED"
                'request call matching license
                uRes = scSession.dbCommand("SESSION", "RequestResource", New dbPacket("Packet", "Resource=MATCHING"))

                ' Without the MATCHING resource the page is set to NOLICENSE and no monitor is
                ' started, so no call is ever matched.
                If Not uRes.Success Then
                    SendText("No license found")
                    scSession.dbSet("SYSTEMPAGE", New dbFilter("Id", "MATCHING"), New dbValues("State=NOLICENSE"))
                    Exit Sub
                End If

                SendText("Loading configuration")

                'Load parameters from configuration
                uRes = scSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "MATCHING"))
                gConfig = uRes.FirstEntity

                gDebug = Val(gConfig.Value("Debug"))

                ' A missing MinimumMatch gives Val("") = 0, which the check below turns into 60.
                gMinimumMatch = Val(gConfig.Value("MinimumMatch", ""))
                gDoubleMatch = IsTrue(gConfig.Value("DoubleMatch", "1"))
                gMatchOnce = IsTrue(gConfig.Value("MatchOnce", "1"))

                If gMinimumMatch <= 0 Then gMinimumMatch = 60

                'host an application
                scSession.dbHost("SYSTEMPAGE", "MATCHING-HOST", New dbHosts("MATCHING"))
                scSession.dbSet("SYSTEMPAGE", New dbFilter("Id", "MATCHING"), New dbValues("State=ONLINE"))

                SendText("Loading devices")
                Channels = scSession.dbGetEntities("CHANNEL", Nothing, Nothing, True)
                DiagOutput(1, "Channels: " & Channels.Count)
                ' Builds LoTrunk/HiTrunk and LoChannel/HiChannel on every channel before
                ' CompareCallsChannel needs them.
                Channels_Updated("", Nothing, "")

                scSession.dbMonitor("CALL", "MonCalls", Nothing, Nothing)

            Case "DISCONNECTED"

        End Select

        Exit Sub

ERROR_SessionEvent:
        DealError(Err.Description & "  @  SessionEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Writes diagnostics only when iLevel is at most gDebug, so with the default gDebug of 0 every
    ''' call here, all at level 1 or above, is silent.
    ''' </summary>
    Sub DiagOutput(iLevel As Integer, sText As String)
        On Error GoTo ERROR_DiagOutput

        If iLevel > gDebug Then Exit Sub

        DiagnosticsOutput(sText, "", "", "")

        Exit Sub

ERROR_DiagOutput:
        DealError(Err.Description & "  @  DiagOutput")
        Resume Next
    End Sub


    ''' <summary>
    ''' Scores two calls out of 100 as points earned divided by points available for direction,
    ''' caller, called party, duration and start time; weights differ by whether Call1 is inbound.
    ''' </summary>
    Public Function CompareCallsFuzzy(Call1 As clsCall, Call2 As clsCall) As Integer
        Dim total As Integer
        On Error GoTo ERROR_CompareCallsFuzzy

        DiagOutput(3, "FuzzyMatch: " & Call1.DebugOutput() & "; " & Call2.DebugOutput())

        'Exit if calls are same equipment
        If Call1("EquipmentId") = Call2("EquipmentId") Then Return 0

        ' Starts at 1, so opposite directions still earn a point; same direction earns the full
        ' weight and an unknown direction 2.
        Dim dircomparetotal As Integer = 1
        Dim cpartytotal As Integer = 0
        Dim bpartytotal As Integer = 0
        Dim durationcommon As Integer = 0
        Dim datecommon As Integer = 1
        Dim secsapart As Long

        'Direction - need to be opposite
        If Call1.Direction = "I" Then
            'Call1 inbound
            total += 5
            If Call2.Direction = "I" Then
                dircomparetotal = 5                                 'Inbound
            ElseIf Call2.Direction = "O" Then
                'Ignore
            Else
                dircomparetotal = 2                                 'Other
            End If

            'Call1 caller
            total += 9
            If Call1.CallerTel = Call2.CallerTel Then               'CallerTel matches
                cpartytotal = 9
            ElseIf Len(Call1.CallerTel) > 9 And Len(Call2.CallerTel) > 0 And Right(Call1.CallerTel, Len(Call2.CallerTel)) = Call2.CallerTel Then
                cpartytotal = 6
            ElseIf Len(Call1.CallerTel) > 9 And Right(Call1.CallerTel, 6) = Right(Call2.CallerTel, 6) Then
                cpartytotal = 4 'trailing digits match
            ElseIf Len(Call1.CallerTel) = 0 Or Len(Call2.CallerTel) = 0 Then
                cpartytotal = 2 'Either blank
            End If

            'Call2 called after orig number translation
            total += 9
            ' Original (pre-translation) called numbers count as an exact match on either side.
            If Call1.CalledTel = Call2.CalledTel Or Call1.CalledTel = Call2.OriginalCalledTel Then    'CalledTel matches either number
                bpartytotal = 9
            ElseIf Call1.OriginalCalledTel = Call2.CalledTel Or Call1.OriginalCalledTel = Call2.OriginalCalledTel Then
                bpartytotal = 9
            ElseIf Len(Call1.CalledTel) = 0 Or Len(Call2.CalledTel) = 0 Then
                'Either blank
                bpartytotal = 3
            Else
                bpartytotal = 1
            End If
        Else
            'Call 1 Outbound
            total += 4
            If Call2.Direction = "O" Then
                dircomparetotal = 4                                 'Outbound
            ElseIf Call2.Direction = "I" Then
                'Ignore
            Else
                dircomparetotal = 2                                 'Other
            End If

            'Call 1 caller
            total += 5
            If Call1.CallerTel = Call2.CallerTel Or Call1.CallerTel = Call2.OriginalCallerTel Then               'CallerTel matches either number
                cpartytotal = 5
            ElseIf Len(Call1.OriginalCallerTel) > 0 And (Call1.OriginalCallerTel = Call2.CallerTel Or Call1.OriginalCallerTel = Call2.OriginalCallerTel) Then
                cpartytotal = 5
            ElseIf Right("xyz" & Call1.CallerTel, 2) = Right("abc" & Call2.CallerTel, 2) Then
                cpartytotal = 4     'trailing digits match
            ElseIf Len(Call1.CallerTel) = 0 Or Len(Call2.CallerTel) = 0 Then
                cpartytotal = 2 'Either blank
            Else
                cpartytotal = 1
            End If

            'Call 1 called
            total += 9
            If Len(Call1.CalledTel) = 0 Or Len(Call2.CalledTel) = 0 Then
                'Either blank
                bpartytotal = 2
            ElseIf Call1.CalledTel = Call2.CalledTel Then
                bpartytotal = 9
            ElseIf InStr(Call1.CalledTel, Call2.CalledTel) Or InStr(Call2.CalledTel, Call1.CalledTel) Then
                If Math.Min(Len(Call1.CalledTel), Len(Call2.CalledTel)) > 5 Then
                    bpartytotal = 7
                Else
                    bpartytotal = 2
                End If
            End If
        End If

        ' When Call1's caller and Call2's called number are both longer than 8 characters, or the
        ' reverse pair below, these rules replace the party scores above whenever one of them
        ' applies.
        If Len(Call1.CallerTel) > 8 And Len(Call2.CalledTel) > 8 Then
            'Call was to a mobile, or to the reverse CLI
            If Call1.CalledTel = Call2.CalledTel Then               'Called same number
                cpartytotal = 9
                bpartytotal = 4
            ElseIf Call1.CallerTel = Call2.CalledTel Then           'Called reverse CLI
                cpartytotal = 9
                bpartytotal = 4
            ElseIf Right(Call1.CallerTel, 6) = Right(Call2.CalledTel, 6) Then   'Called reverse CLI
                cpartytotal = 5
                bpartytotal = 4
            ElseIf Len(Call1.CalledTel) > 0 And Len(Call1.CalledTel) < 8 Then
                'Probably a ddi
                cpartytotal = 0
            End If
        ElseIf Len(Call1.CalledTel) > 8 And Len(Call2.CallerTel) > 8 Then
            'Call was to a mobile, or to the reverse CLI
            If Call1.CalledTel = Call2.CallerTel Then               'Called same number
                bpartytotal = 9
                cpartytotal = 4
            ElseIf Right(Call1.CalledTel, 6) = Right(Call2.CallerTel, 6) Then   'Called same number
                bpartytotal = 5
                cpartytotal = 4
            ElseIf Len(Call1.CallerTel) > 0 And Len(Call1.CallerTel) < 8 Then
                'Probably a ddi
                bpartytotal = 0
            End If
        End If

        'Duration - Needs to be similar
        If Call1.Duration > 0 Then
            total += 6
            secsapart = Math.Abs(Call1.Duration - Call2.Duration)
            ' Duration difference under 5 seconds earns 6, under 9 earns 4, else 2; durations 60
            ' and 67 differ by 7 and earn 4.
            durationcommon = IIf(secsapart < 5, 6, IIf(secsapart < 9, 4, 2))
        End If

        'Date - Need to be similar
        total += 6
        secsapart = Math.Abs(DateDiff("s", Call1.Start, Call2.Start))
        ' Start difference under 5 seconds earns 6, under 15 earns 4, under 30 earns 3, else 1; 20
        ' seconds apart earns 3.
        datecommon = IIf(secsapart < 5, 6, IIf(secsapart < 15, 4, IIf(secsapart < 30, 3, 1)))

        'Exit if no match on direction or party address types
        If dircomparetotal = 0 Or cpartytotal = 0 Or bpartytotal = 0 Then Return 10

        ' Example, both inbound, callers equal, called "200" on both, durations 60 and 62, starts
        ' 10 s apart: (5+9+9+6+4)*100/35 = 94.29, converted to 94.
        Return ((dircomparetotal + cpartytotal + bpartytotal + durationcommon + datecommon) * 100) / total

ERROR_CompareCallsFuzzy:
        DealError(Err.Description & "  @  CompareCallsFuzzy")
        Resume Next


    End Function

    ''' <summary>
    ''' Maps the trunk of one call and the channel of the other through the channel entity ranges;
    ''' an exact channel needs the same offset on both, other channels defer to the fuzzy score.
    ''' </summary>
    Function CompareCallsChannel(Call1 As clsCall, Call2 As clsCall) As Integer
        Dim sTrunk As String
        Dim sChannel As String
        On Error GoTo ERROR_CompareCallsChannel

        'Make sure we are comparing an external call with an internal call
        sTrunk = Call1("Trunk")
        sChannel = Call2("Channel")
        ' Trunk is taken from Call1 and channel from Call2; if both are empty the roles swap.
        If Len(sTrunk) = 0 And Len(sChannel) = 0 Then
            sTrunk = Call2("Trunk")
            sChannel = Call1("Channel")
        End If

        ' Drops one leading non-digit, so "T12" becomes "12".
        If InStr("0123456789", Left(sTrunk, 1)) = 0 Then sTrunk = Mid(sTrunk, 2)
        If InStr("0123456789", Left(sChannel, 1)) = 0 Then sChannel = Mid(sChannel, 2)

        If Len(sTrunk) = 0 Or Len(sChannel) = 0 Then
            ' Missing trunk or channel gives the non-matching score 10.
            Return 10
        End If

        'Match the trunk to the link

        For Each xChan As dbPacket In Channels
            DiagOutput(4, xChan.DebugOutput(""))
            If xChan("LoTrunk") <= Val(sTrunk) And Val(sTrunk) <= xChan("HiTrunk") Then
                DiagOutput(4, "TrunkMatch")
                If xChan("LoChannel") <= Val(sChannel) And Val(sChannel) <= xChan("HiChannel") Then
                    DiagOutput(4, "ChannelMatch")
                    If IsTrue(xChan("Exact")) Then
                        ' Example, trunk "T12" and channel "C5" on a channel with trunks 10-19 and
                        ' channels 0-9: offsets 2 and 5 differ, so the result is 0.
                        Dim ichannel As Integer = Val(sChannel) - xChan("LoChannel")
                        Dim itrunk As Integer = Val(sTrunk) - xChan("LoTrunk")

                        If ichannel = itrunk Then
                            DiagOutput(3, "ExactMatch")
                            Return 100
                        Else
                            Return 0
                        End If
                    Else
                        Return CompareCallsFuzzy(Call1, Call2)
                    End If
                End If

                ' The first channel whose trunk range holds the trunk decides; if its channel
                ' range does not hold the channel, the function returns the Integer default 0.
                Exit Function

            End If
        Next

        ' No channel covers this trunk.
        Return 10

ERROR_CompareCallsChannel:
        DealError(Err.Description & "  @  CompareCallsChannel")
        Resume Next

    End Function

    Private Sub Channels_Added(ByVal sEntityId As String, ByVal _Entity As Entity) Handles Channels.Added
        On Error GoTo ERROR_Channels_Added

        ' Any change to the channel set recomputes the ranges for all channels.
        Channels_Updated("", Nothing, "")

        Exit Sub

ERROR_Channels_Added:
        DealError(Err.Description & "  @  Channels_Added")
        Resume Next

    End Sub


    Private Sub Channels_Removed(sEntityId As String) Handles Channels.Removed
        On Error GoTo ERROR_Channels_Removed

        Channels_Updated("", Nothing, "")

        Exit Sub

ERROR_Channels_Removed:
        DealError(Err.Description & "  @  Channels_Removed")
        Resume Next

    End Sub


    ''' <summary>
    ''' Parses each channel's "Trunks" and "Channels" text, such as "T10-T19", into numeric low and
    ''' high bounds stored back on the channel packet.
    ''' </summary>
    Private Sub Channels_Updated(ByVal sEntityId As String, ByVal _Entity As Entity, ByVal sChanges As String) Handles Channels.Updated
        On Error GoTo ERROR_Channels_Updated

        Dim hi As Integer
        Dim lo As Integer
        Dim s As String
        Dim r As String

        For Each xChan As dbPacket In Channels
            r = Trim(xChan("Trunks"))
            ' Appending "-" makes a single value work: "T10-T19" gives "T10" and "T19", while "5"
            ' gives "5" and an empty high part.
            s = Mid(r, InStr(r & "-", "-") + 1)
            r = Left(r, InStr(r & "-", "-") - 1)

            If InStr("0123456789", Left(r, 1)) = 0 Then r = Mid(r, 2)
            If InStr("0123456789", Left(s, 1)) = 0 Then s = Mid(s, 2)
            lo = Val(r)
            hi = Val(s)
            ' An empty or zero high part means a one-value range, so "5" becomes 5 to 5.
            If hi = 0 Then hi = lo

            xChan("LoTrunk") = lo
            xChan("HiTrunk") = hi

            r = Trim(xChan("Channels"))
            s = Mid(r, InStr(r & "-", "-") + 1)
            r = Left(r, InStr(r & "-", "-") - 1)

            If InStr("0123456789", Left(r, 1)) = 0 Then r = Mid(r, 2)
            If InStr("0123456789", Left(s, 1)) = 0 Then s = Mid(s, 2)
            lo = Val(r)
            hi = Val(s)
            If hi = 0 Then hi = lo

            xChan("LoChannel") = lo
            xChan("HiChannel") = hi

            DiagOutput(2, "Channel: " & xChan.DebugOutput(""))
        Next

        Exit Sub

ERROR_Channels_Updated:
        DealError(Err.Description & "  @  Channels_Updated")
        Resume Next

    End Sub

End Module
