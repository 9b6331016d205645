' Connects the server to a cloud message queue so remote clients can reach it without a direct TCP
' link. OnlineCheck reads the ONLINE system page record and reacts when its Active flag changes.
' When Active turns on, it opens the queue named by OnlineKey through InitCloud; when it turns
' off, it tears the queue down through CloseCloud. Either way it writes the connection state back
' to the record. Each incoming message names a reply queue, and ClientOnMessage keeps one
' ServerTcpSession per reply queue in Remotes and hands decoded packets to it. CloudSocket sends
' strings to a queue, tagging each with the local OnlineKey so replies come back here.
Imports Microsoft.ServiceBus
Imports Microsoft.ServiceBus.Messaging


Module OnlineServices
    ''' <summary>
    ''' Holds the ONLINE record's Active flag as of the last check.
    ''' </summary>
    Public gOnlineActive As Boolean = False
    ''' <summary>
    ''' Queue name for this server, and also the prefix stripped from reply names when sessions are
    ''' recorded.
    ''' </summary>
    Private OnlineKey As String = ""
    Private Mgr As NamespaceManager
    Private Local As QueueClient = Nothing
    ''' <summary>
    ''' Keyed by reply queue name; CloudSocket.Close removes entries by queue path, which is that
    ''' same name.
    ''' </summary>
    Friend Remotes As New Dictionary(Of String, ServerTcpSession)
    ''' <summary>
    ''' Default connection string; each check replaces it with the machine setting, using the
    ''' current value as the default.
    ''' </summary>
    Private Endpoint As String = "Endpoint=sb://messaging-bus.example/;SharedAccessKeyName=RootManageSharedAccessKey;SharedAccessKey=<SHARED_ACCESS_KEY>"

    Private entOnline As dbEntity = Nothing

    Public Sub OnlineCheck(ByVal state As Object)
        On Error GoTo ErrorHandler
        GoTo Body
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  CloudConnect.OnlineCheck")
        Resume Next
Body:
        ' A static flag stops overlapping calls from running the check at the same time.
        Static bRunning As Boolean
        If bRunning Then Exit Sub
        bRunning = True

        Dim bOldActive As Boolean = gOnlineActive
        entOnline = QuickEntity("SYSTEMPAGE", "ONLINE")
        Endpoint = Common.GetSetting("Machine\OnlineEndpoint", Endpoint)
        If entOnline IsNot Nothing AndAlso Len(entOnline.Id) > 0 Then
            gOnlineActive = IsTrue(entOnline("Active"))
        Else
            gOnlineActive = False
        End If

        ' Only a change of the flag triggers work; an unchanged value leaves the connection as it
        ' is.
        If bOldActive = gOnlineActive Then
            'Just check connected
        ElseIf gOnlineActive Then
            OnlineKey = entOnline("OnlineKey")
            ' A missing key gets a fresh GUID, which is saved to the ONLINE record so later checks
            ' reuse the same queue name.
            If Len(OnlineKey) = 0 Then
                OnlineKey = GetGuid()
                gDefSystemPage.ProcessSet(New QueueMessage("<Packet><Id>ONLINE</Id><Values><OnlineKey>" & OnlineKey & "</OnlineKey></Values></Packet>"))
            End If
            'Turn yourself on
            QuickSet("SYSTEMPAGE", entOnline.Id, New dbValues("State=CONNECTING"))
            InitCloud()
        Else
            If entOnline IsNot Nothing Then
                CloseCloud()
                QuickSet("SYSTEMPAGE", entOnline.Id, New dbValues("State=OFFLINE"))
            End If
        End If

        bRunning = False
    End Sub


    Public Sub InitCloud()
        On Error GoTo ErrorHandler
        GoTo Body
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  CloudConnect.InitCloud")
        Resume Next
Body:

        If Mgr Is Nothing Then
            Mgr = NamespaceManager.CreateFromConnectionString(Endpoint)
        End If

        If Not Mgr.QueueExists(OnlineKey) Then
            ' The queue is capped at 1024 MB, and messages left unread for one minute expire.
            Mgr.CreateQueue(New QueueDescription(OnlineKey) With {.MaxSizeInMegabytes = 1024, .DefaultMessageTimeToLive = New TimeSpan(0, 1, 0)})
        End If

        Local = QueueClient.CreateFromConnectionString(Endpoint, OnlineKey)
        If Local IsNot Nothing Then
            QuickSet("SYSTEMPAGE", entOnline.Id, New dbValues("State=CONNECTED"))
        End If

        ' Registers the message pump; from here on, each received message runs ClientOnMessage.
        Local.OnMessage(AddressOf ClientOnMessage)
    End Sub

    Public Sub CloseCloud()
        On Error GoTo ErrorHandler
        GoTo Body
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  CloudConnect.CloudCloud")
        Resume Next
Body:
        ' Deleting the queue discards any pending messages; a later InitCloud creates it again.
        Local.Close()
        Mgr.DeleteQueue(OnlineKey)
    End Sub

    Public Sub ClientOnMessage(message As BrokeredMessage)
        Dim bCompleted As Boolean = False
        Try
            ' Bodies are JSON-serialized strings, matching how CloudSocket.Send writes them.
            Dim sData As Object = message.GetBody(Of String)(New Runtime.Serialization.Json.DataContractJsonSerializer(GetType(String)))
            ' The message is completed before processing, so a failure after this point does not
            ' return it to the queue. Only a failure before it abandons the message for
            ' redelivery.
            message.Complete()
            bCompleted = True

            Dim sReplyToSessionId As String = message.ReplyToSessionId
            ' Without a reply queue name there is no session to answer, so the message is dropped.
            If Len(sReplyToSessionId) = 0 Then
                Exit Sub
            End If

            Dim sess As ServerTcpSession = Nothing
            If Remotes.TryGetValue(sReplyToSessionId, sess) = False Then
                Dim qClient As QueueClient = QueueClient.CreateFromConnectionString(Endpoint, sReplyToSessionId)
                If qClient Is Nothing Then
                    Exit Sub
                End If
                sess = New ServerTcpSession(qClient)
                Remotes.Add(sReplyToSessionId, sess)
                If sess IsNot Nothing Then
                    sess.m_Type = TcpSession.ClientSessionType.Cloud
                    sess.m_Tag = ""
                    ' Records the new session with Host set to the reply name, with every
                    ' "OnlineKey." removed (ignoring case) and escaped for XML. Example: key "K"
                    ' and reply "k.abc" give Host "abc".
                    gDefSession.ProcessSet(New QueueMessage("<Packet><Id>" & sess.m_Session.Id & "</Id><NoSendToHost/><Values><Host>" & System.Security.SecurityElement.Escape(Replace(sReplyToSessionId, OnlineKey & ".", "", 1, -1, CompareMethod.Text)) & "</Host><Transport>Azure</Transport></Values></Packet>"))

                End If
            End If

            ' Packets that fail to parse or are not valid are ignored.
            Dim packet As dbPacket = UCDatabase.StringToPacket(sData)
            If packet IsNot Nothing AndAlso packet.Valid Then
                sess.OnReceive(packet)
            End If

        Catch ex As Exception
            DealErrorSvr(ex.Message & "  @  CloudConnect.ClientOnMessage")
            If Not bCompleted Then
                message.Abandon()
            End If
        End Try
    End Sub

    Public Class CloudSocket
        Private m_QueueClient As QueueClient = Nothing

        Public Sub New(ByVal _QueueClient As QueueClient)
            m_QueueClient = _QueueClient
        End Sub

        Public Function Send(ByVal sData As String) As Boolean
            On Error GoTo ErrorHandler
            GoTo Body
ErrorHandler:
            DealError(Err.Description & "  @  CloudSocket.Send")
            Resume Next
Body:
            Dim message As New BrokeredMessage(sData, New Runtime.Serialization.Json.DataContractJsonSerializer(GetType(String)))
            ' The receiver uses this as the queue to answer, which is how ClientOnMessage routes
            ' its replies back.
            message.ReplyToSessionId = OnlineKey
            ' The send is not awaited, so True only means the message was handed off.
            m_QueueClient.SendAsync(message)
            Return True
        End Function

        Public Sub Close()
            On Error GoTo ErrorHandler
            GoTo Body
ErrorHandler:
            DealError(Err.Description & "  @  CloudSocket.Close")
            Resume Next
Body:
            ' The client's path is the queue name used as the Remotes key.
            Remotes.Remove(m_QueueClient.Path)
            m_QueueClient.Close()
        End Sub
    End Class

End Module
