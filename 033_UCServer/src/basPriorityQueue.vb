''' <summary>
''' Queues and dispatches server messages on thread-pool threads through three named queues:
''' Priority, Master and Event. EnqueuePacket routes each packet by its Type attribute. It puts
''' commands that carry a Delay on the shared qDelay list, and it starts a QueueWorker for a queue
''' only when none is active there. QueueWorker drains its queue and then ends, while
''' QueueDelayWorker counts delays down. Both hand messages to ProcessMessage, which runs the entity
''' definition or forwards hosted replies, then sends the Response back in the session's protocol.
''' InitQueues must run before anything is enqueued, because the queue fields are Nothing until
''' then.
''' </summary>
Module Queue
    ''' <summary>
    ''' Delayed messages wait here. The list is guarded by SyncLock qDelay, and qmDelay stays
    ''' signaled while it may hold items, so the delay worker blocks when the list is empty.
    ''' </summary>
    Public qDelay As New ArrayList
    Public qmDelay As New Threading.ManualResetEvent(False)
    Friend qiPriority As QueueInfo
    Friend qiMaster As QueueInfo
    Friend qiEvent As QueueInfo
    ''' <summary>
    ''' Set by DestroyQueues. The worker loops test it only at the top of each pass.
    ''' </summary>
    Private bQuit As Boolean = False
    Public Sub InitQueues()
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  Queue.InitQueues")
        Resume Next
Continue1:

        ' Start the Queues
        qiPriority = New QueueInfo("Priority", New Queue(Of QueueMessage), New Threading.ManualResetEvent(False))
        qiMaster = New QueueInfo("Master", New Queue(Of QueueMessage), New Threading.ManualResetEvent(False))
        qiEvent = New QueueInfo("Event", New Queue(Of QueueMessage), New Threading.ManualResetEvent(False))

        ' A single delay worker is started here and runs for the life of the server.
        Threading.ThreadPool.QueueUserWorkItem(AddressOf QueueDelayWorker, Nothing)

        ' Ensure the Database Directory is set
        QuickCommand("InitDb")

    End Sub
    Public Sub DestroyQueues()
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  Queue.DestroyQueues")
        Resume Next
Continue1:

        ' Tell each queue to quit
        bQuit = True
        ' Signaling qmDelay wakes the delay worker from WaitOne so it can see bQuit. Queue workers
        ' are not signaled; they stop when their queue empties or at their next pass.
        qmDelay.Set()
    End Sub

    ''' <summary>
    ''' At most one worker per queue is meant to run; it processes messages until its queue is
    ''' empty. It clears qmThreadActive under the same lock that EnqueuePacket takes, so a new
    ''' message either lands before the empty check and is processed here, or sees the flag cleared
    ''' and starts a new worker.
    ''' </summary>
    Public Sub QueueWorker(ByVal stateInfo As Object)
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  Queue.QueueWorker")
        Resume Next
Continue1:

        Dim Qi As QueueInfo = CType(stateInfo, QueueInfo)
        Dim qm As QueueMessage

        Do Until bQuit

            ' Pop a Queue Item
            SyncLock Qi.qQueue
                ' The empty check and the flag reset happen together inside the lock; splitting
                ' them could let an enqueue slip between and leave a message without a worker.
                If Qi.qQueue.Count() = 0 Then
                    ' If there are no more, then this Thread Kills itself
                    '-----------------------------------------------------
                    Qi.qmThreadActive.Reset()
                    Exit Do
                Else
                    ' Deque the Message (while inside the Locked semaphore
                    '------------------------------------------------------
                    qm = Qi.qQueue.Dequeue()
                End If
            End SyncLock

            ' Skips null entries without processing them.
            If qm Is Nothing Then Continue Do

            ' Process a Close Queue Message
            If qm("Command", "", True) = "CLOSEQUEUE" Then
                SyncLock Qi.qQueue
                    Qi.qmThreadActive.Reset()
                End SyncLock
                Exit Do
            End If

            ' Process a Regular Queue Message
            '--------------------------------
            Qi.Command = "+" & qm("Entity", "Session") & "." & qm("Command", qm("Event"))
            ProcessMessage(qm)
            Qi.Command = qm("Entity", "Session") & "." & qm("Command", qm("Event"))

            ' End of Do Until  Loop
        Loop

    End Sub
    ''' <summary>
    ''' Runs as a single pool thread for the life of the server. Each pass sleeps 100 ms and then
    ''' takes 100 ms off every delayed message, so delays are counted in 100 ms steps and take at
    ''' least that long. For example, Delay=250 goes 250, 150, 50, -50 and fires on the third pass,
    ''' after about 300 ms or more.
    ''' </summary>
    Public Sub QueueDelayWorker(ByVal stateInfo As Object)
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  Queue.QueueDelayWorker")
        Resume Next
Continue1:

        Dim qm As QueueMessage
        Dim aList As New ArrayList

        Do Until bQuit
            ' WaitOne blocks while the list is empty and qmDelay is reset; the Sleep sets the 100
            ' ms tick.
            qmDelay.WaitOne()
            Threading.Thread.Sleep(100)

            SyncLock qDelay
                Dim i As Integer = 0
                ' i advances only when an item stays; a removal shifts the next item down into
                ' position i.
                Do While i < qDelay.Count
                    qm = CType(qDelay(i), QueueMessage)

                    ' Subtract 100 Milliseconds from the Delay
                    '-----------------------------------------
                    qm.DelayMS = qm.DelayMS - 100

                    ' If it is expired, move to the processing queue
                    '-----------------------------------------------
                    If qm.DelayMS <= 0 Then
                        ' Move to the Processing Queue
                        '------------------------------
                        aList.Add(qm)
                        ' Expired items are collected and removed now, but processed only after
                        ' the lock is released.
                        qDelay.Remove(qm)
                    Else
                        ' Increment to the next Item and try again
                        '-----------------------------------------
                        i += 1
                    End If
                Loop

                ' If this is the last item, then reset the semaphore
                '---------------------------------------------------
                If qDelay.Count = 0 Then qmDelay.Reset()

            End SyncLock

            ' Process the list of expired delay messages
            '-------------------------------------------
            If aList.Count > 0 Then
                ' Expired messages run directly on this thread, outside the lock, so EnqueuePacket
                ' callers are not held up by ProcessMessage. A CloseQueue message ends the delay
                ' worker itself.
                For Each qm In aList

                    ' Proccess a Close Queue Message
                    ' Just close this queue but leave the others for
                    ' another shutdown
                    '-------------------------------------------------
                    If qm("Command", "", True) = "CLOSEQUEUE" Then Exit Sub

                    ' Process the Message
                    '---------------------
                    ProcessMessage(qm)

                Next

                ' Clear out the ArrayList
                '------------------------
                aList = New ArrayList

            End If

        Loop

    End Sub

    ''' <summary>
    ''' Wraps Cmd in a packet; sData is inserted as raw XML. For example, QuickCommand("InitDb")
    ''' builds "&lt;Packet&gt;&lt;Command&gt;InitDb&lt;/Command&gt;&lt;/Packet&gt;". Having no Type
    ''' attribute, it is routed as a command to qi, or to Master.
    ''' </summary>
    Public Sub QuickCommand(ByVal Cmd As String, Optional ByVal sData As String = "", Optional ByVal qi As QueueInfo = Nothing, Optional ByVal Sess As ServerTcpSession = Nothing)
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  Queue.QuickCommand")
        Resume Next
Continue1:

        Dim sXml As String = "<Packet><Command>" & Cmd & "</Command>" & sData & "</Packet>"
        EnqueuePacket(New dbPacket(StringToElement(sXml)), Sess, qi)
    End Sub
    Public Sub QuickSet(ByVal sEntity As String, ByVal sId As String, ByVal xValues As dbValues)
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  Queue.QuickSet")
        Resume Next
Continue1:

        ' For example, QuickSet("User", "7", v) builds
        ' "<Packet><Command>Set</Command><Entity>User</Entity><Id>7</Id>" followed by v's XML and
        ' "</Packet>".
        Dim sXml As String = "<Packet><Command>Set</Command><Entity>" & sEntity & "</Entity><Id>" & sId & "</Id>" & xValues.OuterXml & "</Packet>"
        ' Sent with no session, so the result has nowhere to be returned.
        EnqueuePacket(New dbPacket(StringToElement(sXml)))
    End Sub
    Public Sub EnqueuePacket(ByVal Packet As dbPacket, Optional ByVal Sess As ServerTcpSession = Nothing, Optional ByVal qi As QueueInfo = Nothing)
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  Queue.EnqueuePacket")
        Resume Next
Continue1:

        ' The constructor's empty packet is replaced by Packet below.
        Dim Req As New QueueMessage

        If Sess IsNot Nothing Then Sess.DebugCheck("Request", Packet)

        Req.m_TcpSession = Sess
        ' Routing is by the upper-cased Type attribute.
        Req.Type = UCase(Packet.Attribute("Type"))
        Req.Packet = Packet
        Req.Queued = Now()
        Req.DelayMS = 0

        Select Case Req.Type

            Case "EVENT"
                ' EVENT Queue
                '------------
                qi = qiEvent

            Case "PRIORITY"
                ' PRIORITY Queue
                '---------------
                qi = qiPriority

            Case Else
                ' COMMAND Queue
                '--------------
                Req.Type = "Command"
                ' A non-zero Delay in the packet sends the message to qDelay instead of qi. When
                ' it expires, it runs on the delay worker's thread rather than through a queue.
                Req.DelayMS = Req.Packet.Value("Delay", 0)
                If Req.DelayMS = 0 Then
                    ' A caller-supplied qi is kept for immediate commands; otherwise Master is
                    ' used.
                    If qi Is Nothing Then qi = qiMaster
                Else
                    ' If this is a delayed task, then alias It and store it in qDelay
                    '----------------------------------------------------------------
                    SyncLock qDelay
                        qDelay.Add(Req)
                        ' Set inside the lock so the delay worker cannot reset it between the Add
                        ' and the Set.
                        qmDelay.Set()
                    End SyncLock
                    Exit Sub
                End If

        End Select

        ' Append the QueueMessage to the proper processing Queue
        '-------------------------------------------------------
        SyncLock qi.qQueue
            ' Enqueue the Message
            qi.qQueue.Enqueue(Req)

            ' Don't throw a new Thread if not needed because the existing one will process it
            If qi.qmThreadActive.WaitOne(0, True) = False Then
                ' Set the Thread Active Semaphore
                qi.qmThreadActive.Set()

                ' Spawn another thread
                Threading.ThreadPool.QueueUserWorkItem(AddressOf QueueWorker, qi)
            End If
        End SyncLock

    End Sub
    ''' <summary>
    ''' Runs one message: it finds the entity definition, then either forwards a hosted reply or
    ''' runs the definition and sends back its Response.
    ''' </summary>
    Public Sub ProcessMessage(ByVal Msg As QueueMessage)
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  Queue.QueueMessage")
        Resume Next
Continue1:

        ' Determine Filtering
        '--------------------
        Dim defE As defBase = GetEntityDef(Msg.Packet.Value("Entity", "Session"))
        Dim Rslt As Response

        ' If no definition is found Then it's a big issue.  So let the procedure Return an error for each Message
        '-------------------------------------------------------------------------------------
        If defE Is Nothing Then
            ' This failure still goes through Rslt.Send below, so the requester gets a NOENTITY
            ' reply.
            Rslt = New Response("FAILURE", "NOENTITY")

        Else
            ' Handle Proxy Requests from API or Telnet
            '-----------------------------------------
            If Left(Msg("RequestId"), 7) = "HOSTED:" Then
                Dim sRid As String = Mid(Msg("RequestId"), 8)
                Dim sServer As String = Left(sRid, InStr(sRid, ":") - 1)
                Dim sRid2 As String = Mid(sRid, InStr(sRid, ":") + 1)
                Msg.Packet.Value("RequestId") = sRid2
                ' The server part names an entity in gDefSession. The reply goes to its
                ' HostSession as readable text for TELNET, as {[9]}-joined RSLT fields for API, or
                ' as raw XML otherwise.
                Dim aEnt As dbEntity = gDefSession.GetEntity(sServer)
                If aEnt IsNot Nothing Then
                    If aEnt.HostSession IsNot Nothing Then
                        If aEnt.HostSession.m_Tag = "TELNET" Then
                            aEnt.HostSession.Send(Msg.Packet.DebugOutput)
                        ElseIf aEnt.HostSession.m_Tag = "API" Then
                            SendAPI(aEnt.HostSession, "RSLT{[9]}" & Msg("RequestId") & "{[9]}" & Msg("Result") & "{[9]}" & Msg("ErrorCode") & "{[9]}" & Msg("Description"), "")
                        Else
                            aEnt.HostSession.Send(Msg.Packet.OuterXml)
                        End If
                    End If
                End If
                ' Forwarded messages return here with no Response and no diagnostics.
                Exit Sub

                ' Process as a Normal Request
                '----------------------------
            ElseIf Msg.m_TcpSession Is Nothing OrElse Msg.m_TcpSession.m_Session Is Nothing Then
                ' Messages with no logged-in session run without the session bookkeeping below.
                Rslt = defE.ProcessMessage(Msg)
            Else
                ' The session's _Command shows the running command with "+", as in QueueWorker.
                ' Afterwards _Queue records how many messages are waiting on that session's
                ' command queue.
                Msg.m_TcpSession.m_Session("_Command") = "+" & Msg("Entity", "Session") & "." & Msg("Command", Msg("Event"))
                Rslt = defE.ProcessMessage(Msg)
                Msg.m_TcpSession.m_Session("_Queue") = Msg.m_TcpSession.m_qiCommand.qQueue.Count
                Msg.m_TcpSession.m_Session("_Command") = Msg("Entity", "Session") & "." & Msg("Command", Msg("Event"))
            End If

            ' Send Diagnostics
            '-----------------
            ServerDiagnostics("MESSAGE", Msg.Packet.DebugOutput())

        End If

        ' A definition may return Nothing, in which case no reply is sent.
        If Rslt IsNot Nothing Then
            ' Return Response
            '----------------
            Rslt.Send(Msg)
            If Rslt.Packet IsNot Nothing Then
                ServerDiagnostics("RESPONSE", Rslt.Packet.DebugOutput())
            End If
        End If

    End Sub

End Module

''' <summary>
''' A queued request: the packet, the session it came from, its routing Type, and timestamps. Queued
''' is set at creation, and Response.Send measures timing from Queued and Start.
''' </summary>
Friend Class QueueMessage
    Public Type As String = ""
    Public m_TcpSession As ServerTcpSession = Nothing
    Public Packet As dbPacket = Nothing
    ''' <summary>
    ''' Counted down by 100 per pass in the delay worker; it can end below zero.
    ''' </summary>
    Public DelayMS As Integer = 0
    Public Queued As Date = Now()
    Public Start As Date 	' Used for Performance Statistics

    Public ReadOnly Property DebugOutput
        Get
            On Error GoTo derror
            GoTo Continue1
derror:
            DealErrorSvr(Err.Description & "  @  QueueMessage.DebugOutput-Get")
            Resume Next
Continue1:


            Return Packet.DebugOutput()
        End Get
    End Property
    Public ReadOnly Property SessionId() As String
        Get
            On Error GoTo derror
            GoTo Continue1
derror:
            DealErrorSvr(Err.Description & "  @  QueueMessage.SessionId")
            Resume Next
Continue1:


            If HasSession() Then
                Return m_TcpSession.m_Session.Id
            End If
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Three default overloads are chosen by the type of the default: Object, String with optional
    ''' upper-casing, or Integer. For example, qm("Command", "", True) resolves to the String one.
    ''' </summary>
    Default Public ReadOnly Property Value(ByVal sField As String, Optional ByVal oDefault As Object = Nothing) As Object
        Get
            On Error GoTo derror
            GoTo Continue1
derror:
            DealErrorSvr(Err.Description & "  @  QueueMessage.Value-Get")
            Resume Next
Continue1:


            Return Packet.Value(sField, oDefault)


        End Get
    End Property
    Default Public ReadOnly Property Value(ByVal ValName As String, ByVal sDefault As String, Optional ByVal ToUpper As Boolean = False) As String
        Get
            On Error GoTo derror
            GoTo Continue1
derror:
            DealErrorSvr(Err.Description & "  @  QueueMsg.Value-Get2")
            Resume Next
Continue1:



            If ToUpper Then
                ' The value is converted to text before upper-casing, so non-string values work
                ' too.
                Value = Packet.Value(ValName, sDefault).ToString.ToUpper
            Else
                Value = Packet.Value(ValName, sDefault).ToString
            End If

        End Get
    End Property
    Default Public ReadOnly Property Value(ByVal ValName As String, ByVal iDefault As Integer) As Integer
        Get
            On Error GoTo derror
            GoTo Continue1
derror:
            DealErrorSvr(Err.Description & "  @  QueueMsg.Value-Get3")
            Resume Next
Continue1:


            ' Val reads only a leading number, so "12abc" gives 12 and "abc" gives 0.
            Return CInt(Val(Packet.Value(ValName, iDefault).ToString))

        End Get
    End Property
    Public Property SubPacket(ByVal sPacket As String, Optional ByVal bCanCreate As Boolean = False) As dbPacket
        Get
            Return Packet(sPacket, bCanCreate)
        End Get
        Set(value As dbPacket)
            ' The setter always allows the sub-packet to be created.
            Packet.SubPacket(sPacket, True) = value
        End Set
    End Property
    Public Function HasValue(ByRef ValName As String) As Boolean
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  QueueMsg.HasValue")
        Resume Next
Continue1:


        Return Packet.HasSubPacket(ValName)
    End Function
    ''' <summary>
    ''' True only when both the TCP connection and its logged-in session exist.
    ''' </summary>
    Public Function HasSession() As Boolean
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  QueueMsg.HasValue")
        Resume Next
Continue1:


        If m_TcpSession Is Nothing Then Return False
        If m_TcpSession.m_Session Is Nothing Then Return False
        Return True
    End Function
    Public Sub New()
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  QueueMessage.New")
        Resume Next
Continue1:
        Packet = New dbPacket
    End Sub
    Public Sub New(ByVal sPacket As String)
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  QueueMessage.New2")
        Resume Next
Continue1:
        Packet = New dbPacket(StringToElement(sPacket))
    End Sub
    Public Sub New(ByVal xPacket As dbPacket, Optional ByVal _Session As TcpSession = Nothing)
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  QueueMessage.New3")
        Resume Next
Continue1:
        Packet = xPacket
        m_TcpSession = _Session
    End Sub
End Class

''' <summary>
''' One processing queue. qQueue is also the lock object for queue access, and qmThreadActive stays
''' set while a worker owns the queue.
''' </summary>
Friend Class QueueInfo
    Public Name As String
    Public qQueue As Queue(Of QueueMessage)
    Public qmManual As Threading.ManualResetEvent
    Public qmThreadActive As New Threading.ManualResetEvent(False)
    Public Command As String = ""

    Public Sub New(ByVal _Name As String, ByVal _qQueue As Queue(Of QueueMessage), ByVal _qmManual As Threading.ManualResetEvent)
        MyBase.New()
        Name = _Name
        qQueue = _qQueue
        qmManual = _qmManual
    End Sub
End Class

''' <summary>
''' A handler's outcome: Result code, ErrorCode and an optional payload packet, which Send returns
''' to the requesting session.
''' </summary>
Friend Class Response
    Public Result As String
    Public ErrorCode As String
    Public Packet As dbPacket
    Public Sub New(ByVal _Result As String, ByVal _Packet As dbPacket)
        MyBase.New()
        Result = _Result
        Packet = _Packet
    End Sub
    Public Sub New(ByVal _Result As String, ByVal _XML As Xml.XmlElement)
        MyBase.New()
        Result = _Result
        Packet = New dbPacket(_XML)
    End Sub
    Public Sub New(ByVal _Result As String, ByVal _ErrorCode As String)
        MyBase.New()
        Result = _Result
        ErrorCode = _ErrorCode
    End Sub
    Public Sub New(ByVal _Result As String, ByVal _ErrorCode As String, ByVal _Description As String)
        MyBase.New()
        Result = _Result
        ErrorCode = _ErrorCode
        Packet = New dbPacket
        ' The API format in Send reads Description from the packet.
        Packet.Value("Description") = _Description
    End Sub
    Public Sub New(ByVal _Result As String)
        MyBase.New()
        Result = _Result
        ErrorCode = ""
    End Sub
    Public Sub Send(ByVal Msg As QueueMessage)
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  ServerTcpSession.Send")
        Resume Next
Continue1:

        ' Messages with no session, such as internal QuickCommand ones, get no reply.
        If Msg.m_TcpSession Is Nothing Then Exit Sub

        Dim sRequestId As String = Msg("RequestId", "", False)

        ' If request has no Id, or the ID is Ignore, then return no Response
        '-------------------------------------------------------------------
        If Len(sRequestId) = 0 Then Exit Sub
        If UCase(sRequestId) = "IGNORE" Then Exit Sub

        ' If the result is not set, then make it unkown
        '----------------------------------------------
        If Len(Result) = 0 Then Result = "Unknown"

        ' If the packet object is not created, then create a blank one
        '-------------------------------------------------------------
        If Packet Is Nothing Then Packet = New dbPacket("Packet")

        ' The root is renamed so every reply arrives as a Packet element, whatever the handler
        ' named it.
        Packet.Rename("Packet")
        Packet.Value("RequestId") = sRequestId
        Packet.Value("Result") = Result
        Packet.Value("ErrorCode") = ErrorCode

        Packet.Attribute("Command") = Msg("Command", "", False)
        ' Speed is the time from Start to now, and Delay is the time from Queued to Start.
        ' Negative values are clamped before Int. For example, Queued 0 ms, Start 250 ms and
        ' sending at 400 ms give Delay "250ms" and Speed "150ms".
        Packet.Attribute("Speed") = Int(Math.Max(Now.Subtract(Msg.Start).TotalMilliseconds, 0.001)) & "ms"
        Packet.Attribute("Delay") = Int(Math.Max(Msg.Start.Subtract(Msg.Queued).TotalMilliseconds, 0.001)) & "ms"

        ' Diagnostics for testing
        '------------------------
        Msg.m_TcpSession.DebugCheck("Response", Packet)

        ' Send the Response
        '------------------
        If Msg.m_TcpSession.m_Tag = "TELNET" Then
            ' Telnet clients get readable output followed by a fresh prompt.
            Msg.m_TcpSession.Send(Packet.DebugOutput())
            Msg.m_TcpSession.Send(vbCrLf & vbCrLf & "> ")
        ElseIf Msg.m_TcpSession.m_Tag = "API" Then
            ' API clients get only the RSLT fields joined by {[9]}, so other packet content is
            ' dropped.
            SendAPI(Msg.m_TcpSession, "RSLT{[9]}" & Packet.Value("RequestId") & "{[9]}" & Packet.Value("Result") & "{[9]}" & Packet.Value("ErrorCode") & "{[9]}" & Packet.Value("Description"), "")
        Else
            Msg.m_TcpSession.Send(Packet.OuterXml)
        End If

        ' Diagnostics
        '------------
        If Not Msg.m_TcpSession Is Nothing AndAlso Msg.m_TcpSession.m_Session IsNot Nothing Then
            ' The same timing figures are stored on the logged-in session for its diagnostics.
            Msg.m_TcpSession.m_Session("_Queue") = Msg.m_TcpSession.m_qiCommand.qQueue.Count
            Msg.m_TcpSession.m_Session("_Speed") = Int(Math.Max(Now.Subtract(Msg.Start).TotalMilliseconds, 0.001)) & "ms"
            Msg.m_TcpSession.m_Session("_Delay") = Int(Math.Max(Msg.Start.Subtract(Msg.Queued).TotalMilliseconds, 0.001)) & "ms"
        End If

    End Sub
End Class
