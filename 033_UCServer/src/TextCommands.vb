Option Explicit On

Partial Module TextCommands

    Public gApiSeparator As String = vbTab
    Public gApiBlank As String = ""
    Public gApiCustom As String = ""
    Private sLastOAI As String = ""
    Private sLastCallId As String = ""
    Private sLastCallOAI As String = ""

    Public Function ProcessTextCommand(ByVal Msg As QueueMessage) As Object

        On Error GoTo Err_
        ' A TEXTINIT command is answered here by ProcessTextCommandInit, which sends the greeting
        ' for the session's tag; every other message is handled below by the session's tag.
        If Msg("Command", "", True) = "TEXTINIT" Then
            ProcessTextCommandInit(Msg)
            Return New Response("SUCCESS")
        End If
        Dim sText As String
        Dim nIndex As Integer
        Dim nTotal As Integer
        Dim sCmd As String, sEntity As String
        Dim oEntity As dbEntity
        Dim oDef As defBase
        Dim Key As Byte()
        Dim sValue As String
        sText = Msg("Text", "")
        Select Case Msg("Tag", "", True)
            Case "TELNET"
                ' Telnet negotiation sequences are three bytes long and begin with character 255,
                ' so a line that starts with one loses its first three characters before it is
                ' parsed.
                If Left(sText, 1) = "ÿ" Then sText = Mid(sText, 4)
                ' Each backspace removes itself and the character before it. For "ab" & vbBack &
                ' "c", InStr gives 3, so Left(…, 1) & Mid(…, 4) leaves "ac". A backspace in first
                ' place keeps nothing to its left, because Math.Max clamps the length to 0.
                While InStr(sText, vbBack) <> 0
                    sText = Left(sText, Math.Max(0, InStr(sText, vbBack) - 2)) & Mid(sText, InStr(sText, vbBack) + 1)
                End While
                Dim x As New QueueMessage
                ' Until the session is Secured, every line typed is taken as the password for the
                ' user SYSTEM. The tag is set to "NONE" during the login and put back to "TELNET"
                ' afterwards, and the prompt shown next depends on the result.
                If Msg.HasSession() AndAlso Not Msg.m_TcpSession.Secured Then
                    x = New QueueMessage("<Packet><NoSendToHost /><Application>Telnet</Application><Transport>Telnet</Transport></Packet>")
                    x.Packet.Value("User", Nothing) = "SYSTEM"
                    x.Packet.Value("Password", Nothing) = sText
                    x.m_TcpSession = Msg.m_TcpSession
                    Msg.m_TcpSession.m_Tag = "NONE"
                    Dim LRes As Response = gDefSession.Login(x)
                    Msg.m_TcpSession.m_Tag = "TELNET"
                    Msg.m_TcpSession.Send(vbCrLf)
                    If LRes.Result = "SUCCESS" Then
                        Msg.m_TcpSession.Send("Login success" & vbCrLf & vbCrLf & "> ")
                    Else
                        Msg.m_TcpSession.Send("Login failed" & vbCrLf & vbCrLf & "Password: ")
                    End If
                    Return LRes
                End If
                ' The first word is the command unless it contains "=", in which case it is a
                ' value and the whole line is parsed as values. For "Device.Get Id=5", sCmd is
                ' "Device.Get" and sText becomes "Id=5".
                sCmd = Left(sText, InStr(sText & " ", " ") - 1)
                If InStr(sCmd, "=") > 0 Then sCmd = "" Else sText = Mid(sText, InStr(sText & " ", " ") + 1)
                x.Packet = UCDatabase.DebugToPacket(sText)
                sEntity = "Session"
                ' A command with no entity prefix goes to the Session entity, so "Get" alone
                ' addresses Session.
                If Len(sCmd) > 0 Then
                    If InStr(sCmd, ".") > 0 Then
                        sEntity = Left(sCmd, InStr(sCmd, ".") - 1)
                        sCmd = Mid(sCmd, InStr(sCmd, ".") + 1)
                    End If
                    x.Packet.Value("Command", Nothing) = sCmd
                    Msg.Packet.Value("Command", Nothing) = sCmd
                End If
                Select Case UCase(sCmd)
                    Case "HELP", "?"
                        Msg.m_TcpSession.Send(vbCrLf & _
                                            "Help" & vbCrLf & _
                                            "----" & vbCrLf & vbCrLf & _
                                            "Entity.Command [ValueName[=Value],] [ValueName[=Value],] ..." & vbCrLf & vbCrLf & _
                                            "> ")
                        Return Nothing
                    Case "EXIT"
                        Msg.m_TcpSession.Send("Bye" & vbCrLf & vbCrLf)
                        Msg.m_TcpSession.m_Socket.Close()
                        Return Nothing
                End Select
                ' The parsed packet is tagged with RequestId "Console" and is sent to the entity
                ' definition's ProcessMessage on this same TCP session, so the reply goes back to
                ' the console.
                oDef = GetEntityDef(sEntity)
                Msg.Packet.Value("RequestId", Nothing) = "Console"
                x.Packet.Value("RequestId", Nothing) = "Console"
                x.m_TcpSession = Msg.m_TcpSession
                x.Packet.Value("Entity", Nothing) = sEntity
                Return oDef.ProcessMessage(x)
            Case "WS", "WSS"
                ' Handshake headers arrive one line at a time. The WebSocket key line and the
                ' SessionId cookie are stored on the session, and the blank line that ends the
                ' headers triggers the answer.
                If InStr(sText, "Sec-WebSocket-Key", vbTextCompare) > 0 Then
                    nIndex = InStr(sText, "Sec-WebSocket-Key", vbTextCompare)
                    ' Skipping the 17 characters of the header name keeps the colon, or the digit
                    ' of a numbered key, in front of the stored value. The branches below tell the
                    ' key forms apart by that first character.
                    sValue = Mid(sText, nIndex + 17)
                    sValue = Left(sValue, InStr(sValue & Chr(13), Chr(13)) - 1)
                    Msg.m_TcpSession.m_Session("Key", Nothing) = sValue
                ElseIf InStr(sText, "SessionId=", vbTextCompare) > 0 Then
                    nIndex = InStr(sText, "SessionId=", vbTextCompare)
                    sValue = Mid(sText, nIndex + 10)
                    ' The cookie value ends at the first comma or carriage return.
                    ' "SessionId=abc,x" stores "abc".
                    sValue = Left(sValue, InStr(sValue & ",", ",") - 1)
                    sValue = Left(sValue, InStr(sValue & Chr(13), Chr(13)) - 1)
                    Msg.m_TcpSession.m_Session("Cookie", Nothing) = sValue
                ElseIf Len(sText) = 0 Then
                    sValue = Msg.m_TcpSession.m_Session("Key", Nothing)
                    If Left(sValue, 1) = ":" Then
                        sValue = Trim(Mid(sValue, 3))
                    ElseIf Left(sValue, 1) = "1" Then
                        sValue = Trim(Mid(sValue, 3))
                        nTotal = Common.Occur(sValue, " ")
                        sValue = Common.DigitsOnly(sValue, False)
                        Msg.m_TcpSession.m_Session("Total1", Nothing) = Val(sValue) / nTotal
                        Msg.m_TcpSession.m_Session("Spaces1", Nothing) = nTotal
                        Return New Response("SUCCESS")
                    ElseIf Left(sValue, 1) = "2" Then
                        sValue = Trim(Mid(sValue, 3))
                        nTotal = Common.Occur(sValue, " ")
                        sValue = Common.DigitsOnly(sValue, False)
                        ' Because nIndex is an Integer, both the sum and the quotient are rounded
                        ' when they are assigned.
                        nIndex = Val(sValue) / nTotal + Msg.m_TcpSession.m_Session("Total1", Nothing)
                        nIndex = nIndex / (Msg.m_TcpSession.m_Session("Spaces1", Nothing) + nTotal)
                    Else
                        Return New Response("FAILURE", "UNDERLYING")
                    End If
                    Dim r As Response = New Response("SUCCESS")
                    ' oEntity stays Nothing unless a session cookie was seen and QuickEntity
                    ' returns an entity for it.
                    If Len(Msg.m_TcpSession.m_Session("Cookie", Nothing)) > 0 Then
                        oEntity = modUCServer.QuickEntity("SESSION", Msg.m_TcpSession.m_Session("Cookie", Nothing))
                    End If
                    ' A connection with a known session takes that session's user and tenant, and
                    ' it is Secured only when the UserId is non-empty. Under gV30, no license is
                    ' requested and r stays SUCCESS. Otherwise the SDK resource must be granted
                    ' before the upgrade.
                    If Not oEntity Is Nothing Then
                        Msg.m_TcpSession.m_Session("Transport", Nothing) = "WebSocket"
                        If Msg("Tag", "") = "WSS" Then
                            Msg.m_TcpSession.m_Session("Transport", Nothing) = "Secure WebSocket"
                        End If
                        Msg.m_TcpSession.m_Session("UserId", Nothing) = oEntity("UserId", Nothing)
                        Msg.m_TcpSession.Secured = Len(oEntity("UserId", Nothing)) > 0
                        Msg.m_TcpSession.TenantId = oEntity("TenantId", Nothing)
                    ElseIf gV30 Then
                        Msg.m_TcpSession.m_Session("Transport", Nothing) = "WebSocket"
                        If Msg("Tag", "") = "WSS" Then
                            Msg.m_TcpSession.m_Session("Transport", Nothing) = "Secure WebSocket"
                        End If
                    Else
                        Dim LReq = New QueueMessage("<Packet><Command>RequestResource</Command><Resource>SDK</Resource></Packet>")
                        LReq.m_TcpSession = Msg.m_TcpSession
                        r = gDefSession.ProcessOther(LReq)
                    End If
                    If r.Result = "SUCCESS" Then
                        ' The accept value is the Base64 of the SHA-1 of the client key joined
                        ' with the fixed GUID that the WebSocket handshake uses.
                        sText = sValue & "258EAFA5-E914-47DA-95CA-C5AB0DC85B11"
                        Key = System.Security.Cryptography.SHA1.Create().ComputeHash(System.Text.Encoding.ASCII.GetBytes(sText))
                        sText = Convert.ToBase64String(Key)
                        ' The session's receiving waits on this lock: the frames that the client sends on the answer are read as frames.
                        SyncLock Msg.m_TcpSession
                            SendWS(Msg.m_TcpSession, "HTTP/1.1 101 Switching Protocols")
                            SendWS(Msg.m_TcpSession, "Upgrade: websocket")
                            SendWS(Msg.m_TcpSession, "Connection: Upgrade")
                            SendWS(Msg.m_TcpSession, "Sec-WebSocket-Accept: " & sText)
                            SendWS(Msg.m_TcpSession, "")
                            ' Appending "PACKET" to the tag and switching the session type to
                            ' Packet make further input on this session read as packets, not text.
                            Msg.m_TcpSession.m_Tag &= "PACKET"
                            Msg.m_TcpSession.m_Type = TcpSession.ClientSessionType.Packet
                        End SyncLock
                    Else
                        ' Without a license, the refusal is flushed through TLS when present and
                        ' the socket is closed.
                        SendWS(Msg.m_TcpSession, "HTTP/1.1 402 Not Licensed")
                        SendWS(Msg.m_TcpSession, "")
                        If Msg.m_TcpSession.m_TLS IsNot Nothing Then Msg.m_TcpSession.m_TLS.Flush()
                        If Msg.m_TcpSession.m_Socket IsNot Nothing Then Msg.m_TcpSession.m_Socket.Close()
                        Return New Response("FAILURE", "NOPERMISSION")
                    End If
                End If
                Return New Response("SUCCESS")
            Case "OAI"
                ' A text whose first character is ChrW(135) gets the fixed reply "RD,0,". Any
                ' other non-empty text is passed to ProcessOAI.
                If Left(sText, 1) = ChrW(135) Then
                    SendOAI(Msg.m_TcpSession, "RD,0,")
                ElseIf Len(sText) > 0 Then
                    ProcessOAI(Msg.m_TcpSession, sText)
                End If
                Return New Response("SUCCESS")
            Case "API"
                ProcessAPI(Msg.m_TcpSession, sText)
            Case "SMDR"

        End Select
        Exit Function

Err_:
        ' After logging, Resume Next continues with the statement after the one that failed, so a
        ' failure in one step does not stop the steps that follow.
        modUCServer.DealErrorSvr(Err.Description & "  @  TextCommands.ProcessOther")
        Resume Next
    End Function

    Public Sub ProcessTextCommandInit(ByVal Msg As QueueMessage)

        On Error GoTo Err_
        ' Each tag gets its own greeting when a text session opens. OAI, API and SMDR connections
        ' are marked Secured without a password, while Telnet waits for the password prompt
        ' answered in ProcessTextCommand.
        Select Case Msg("Tag", "", True)
            Case "TELNET"
                Msg.m_TcpSession.Send("Unified Communications command prompt" & vbCrLf & vbCrLf & "Password: ")
            Case "OAI"
                If Msg.HasSession() Then Msg.m_TcpSession.Secured = True
                ' The SDK resource must be granted before the status line is sent. A session
                ' opened at 14:05 receives "RS,0,14:05," followed by month, day and two-digit
                ' year, then fixed fields.
                Dim Req = New QueueMessage("<Packet><Command>RequestResource</Command><Resource>SDK</Resource></Packet>")
                Req.m_TcpSession = Msg.m_TcpSession
                Dim Res As Response = gDefSession.ProcessOther(Req)
                If Res.Result = "SUCCESS" Then
                    SendOAI(Msg.m_TcpSession, "RS,0," & Format(Now, "HH:mm,MMddyy") & ",V10.20,V5.0.4.63,3,1,1,3,1")
                Else
                    SendAPI(Msg.m_TcpSession, "No license", "")
                    Msg.m_TcpSession.m_Socket.Close()
                End If
                Exit Sub
            ' WebSocket connections send nothing when they open; their handshake is driven by the
            ' header lines handled in ProcessTextCommand.
            Case "WS", "WSS"
            Case "API"
                If Msg.HasSession() Then Msg.m_TcpSession.Secured = True
                Dim Req = New QueueMessage("<Packet><Command>RequestResource</Command><Resource>SDK</Resource></Packet>")
                Req.m_TcpSession = Msg.m_TcpSession
                Dim Res As Response = gDefSession.ProcessOther(Req)
                ' When licensed, the client receives a remark, a version line and the column
                ' header. It is then subscribed to the monitors for all connections with their
                ' calls and for device names, department, DND and forward state, so their updates
                ' stream to this session.
                If Res.Result = "SUCCESS" Then
                    SendAPI(Msg.m_TcpSession, "REMA{[9]}Unified Communications API Connection", "")
                    SendAPI(Msg.m_TcpSession, "VERS{[9]}7", "")
                    SendAPI(Msg.m_TcpSession, "HEAD{[9]}Device{[9]}Connection{[9]}Call{[9]}Direction{[9]}Caller{[9]}Called{[9]}Trunk{[9]}EquipmentId{[9]}HostCallId{[9]}UserId{[9]}Tenant{[9]}Custom{[9]}Reason", "")
                    Queue.EnqueuePacket(UCDatabase.StringToPacket("<Packet><Command>Monitor</Command><Entity>Connection</Entity><MonitorId>$#APICONNS-ALL</MonitorId><Fields><All/><Call><All/></Call></Fields></Packet>"), Msg.m_TcpSession, Nothing)
                    Queue.EnqueuePacket(UCDatabase.StringToPacket("<Packet><Command>Monitor</Command><Entity>Device</Entity><MonitorId>$#APIDEVS-ALL</MonitorId><Fields><ShortName/><Department/><DndState/><ForwardState/></Fields></Packet>"), Msg.m_TcpSession, Nothing)
                Else
                    SendAPI(Msg.m_TcpSession, "REJE{[9]}No license", "")
                    Msg.m_TcpSession.m_Socket.Close()
                End If
            Case "SMDR"
                If Msg.HasSession() Then Msg.m_TcpSession.Secured = True
                Msg.m_TcpSession.Send("Unified Communications SMDR output" & vbCrLf)
                ' SMDR output comes from a monitor on ConnectionHistory with its call history,
                ' enqueued against this session so the records are sent to it.
                Queue.EnqueuePacket(UCDatabase.StringToPacket("<Packet><Command>Monitor</Command><Entity>ConnectionHistory</Entity><MonitorId>$#SMDRCONNS-ALL</MonitorId><Fields><All/><CallHistory><All/></CallHistory></Fields></Packet>"), Msg.m_TcpSession, Nothing)
        End Select
        Exit Sub

Err_:
        modUCServer.DealErrorSvr(Err.Description & "  @  TextCommands.ProcessTextCommandInit")
        Resume Next
    End Sub

    ''' <summary>
    ''' Takes the session and text but exits at once; the error handler is reached only if an error
    ''' is raised before that exit.
    ''' </summary>
    Public Sub ProcessWS(Session As ServerTcpSession, ByVal sText As String)

        On Error GoTo Err_
        Exit Sub

Err_:
        modUCServer.DealErrorSvr(Err.Description & "  @  TextCommands.ProcessWS")
        Resume Next

    End Sub

End Module
