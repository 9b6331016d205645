' Provides helpers for a text-command server that look up connection records and send framed text
' to TCP sessions. itConnection maps an extension and call id to a connection Id through the
' device and connection tables. itParam pulls one comma-separated field, where commas inside
' pipe-delimited spans do not split fields. SendOAI frames each message with a sequence number and
' a length prefix, and SendOAIEvent builds such messages from monitor packets. Every routine logs
' errors through DealErrorSvr and resumes at the next statement.
Partial Module TextCommands

    Public Function itConnection(sExt As String, sCall As String)
        On Error GoTo ErrorHandler
        GoTo SkipErrorHandler
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  TextCommands.itConnection")
        Resume Next
SkipErrorHandler:

        Dim eDevice As dbEntity
        eDevice = gDefDevice.GetEntity("ShortName", sExt, "", "")
        If eDevice Is Nothing Then
            Return ""
        End If

        Dim eConnection As dbEntity
        ' The connection must match both the device Id and the call id. An empty string is
        ' returned when either lookup finds nothing.
        eConnection = gDefConnection.GetEntity("DeviceId", eDevice.Id, "CallId", sCall)
        If eConnection Is Nothing Then
            Return ""
        End If

        Return eConnection.Id

    End Function

    Public Function itParam(sText As String, iParam As Integer, Optional bUpper As Boolean = False)
        On Error GoTo ErrorHandler
        GoTo SkipErrorHandler
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  TextCommands.itParam")
        Resume Next
SkipErrorHandler:

Dim i As Integer, bNormal As Boolean

    ' Turns the 1-based index into a count of separators to skip. Example: "a,|b,c|,d" with iParam
    ' 2 skips one comma and stops at i=3, which yields "b,c".
    iParam = iParam - 1
    bNormal = True
    For i = 1 To Len(sText)
        ' If the loop runs to the end, i becomes Len+1 and the field is empty.
        If iParam <= 0 Then Exit For
        If bNormal And Mid(sText, i, 1) = "," Then
            iParam = iParam - 1
        ElseIf Mid(sText, i, 1) = "|" Then
            bNormal = Not bNormal
        End If
    Next
    
    sText = Mid(sText, i)
    If Left(sText, 1) = "|" Then
        sText = Mid(sText, 2)
        ' The appended terminator makes InStr always find a match, so the last field is taken
        ' whole.
        sText = Left(sText, InStr(sText & "|", "|") - 1)
    Else
        sText = Left(sText, InStr(sText & ",", ",") - 1)
    End If
    
    If bUpper Then
        Return UCase(sText)
    Else
        Return sText
    End If
    
End Function


    Public Sub SendWS(Session As TcpSession, sText As String)

        On Error GoTo ErrorHandler
        GoTo SkipErrorHandler
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  TextCommands.SendWS")
        Resume Next
SkipErrorHandler:

        Session.Send(sText & vbCrLf)

    End Sub

    Public Sub SendOAI(Session As TcpSession, sText As String)

        On Error GoTo ErrorHandler
        GoTo SkipErrorHandler
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  TextCommands.SendOAI")
        Resume Next
SkipErrorHandler:

        Dim sData As String, iLen As Integer
        sData = ""

        ' Wraps the counter after 999 so that Right keeps exactly three digits, for example 7
        ' becomes "007".
        If Session.m_Sequence >= 1000 Then Session.m_Sequence = 0
        sText = Right("000" & Session.m_Sequence, 3) & "," & sText & vbCrLf
        Session.m_Sequence += 1

        iLen = Len(sText)
        ' Encodes the character count least significant byte first. For example, 300 gives chars
        ' 44 and 1, and padding then adds two nulls.
        While iLen > 0
            sData = sData & ChrW(iLen Mod 256)
            iLen = Int(iLen / 256)
        End While

        sData = Left(sData & vbNullChar & vbNullChar & vbNullChar & vbNullChar, 4)

        Session.Send(sData & sText)

    End Sub

    Public Sub SendOAIEvent(Session As TcpSession, Packet As dbPacket)

        On Error GoTo ErrorHandler
        GoTo SkipErrorHandler
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  TextCommands.SendOAIEvent")
        Resume Next
SkipErrorHandler:

        Dim sData As String, sMonitor As String
        sData = ""

        sMonitor = Packet.Value("MonitorId")

        ' Every prefix is 11 characters long, so Mid(sMonitor, 12) is the monitor suffix.
        If Left(sMonitor, 11) = "$#OAICONNS-" Then
            sData = GetOAIConnEvent(Packet)
        ElseIf Left(sMonitor, 11) = "$#OAICONNX-" Then
            ' Skips connection events for device type "DT" or contact number "9001".
            If Packet.Value("Values\_DeviceType") = "DT" Then Exit Sub
            If Packet.Value("Values\Contact\Tel") = "9001" Then Exit Sub
            sData = GetOAIConnEvent(Packet)
        ElseIf Left(sMonitor, 11) = "$#OAICONNC-" Then

            ' On removal, sends a CC message and sets up an ME message with code 36. It then
            ' queues MonitorEnd for both the C and X monitors of this suffix.
            If Packet.Value("Event") = "REMOVE" Then
                SendOAI(Session, "CC,," & Mid(sMonitor, 12) & "," & Packet.Id & ",36,,") 'new OAI system
                sData = "ME,," & Mid(sMonitor, 12) & ",36" 'old Mobile system
                Queue.EnqueuePacket(StringToPacket("<Packet><Command>MonitorEnd</Command><Entity>Session</Entity><MonitorId>$#OAICONNC-" & Mid(sMonitor, 12) & "</MonitorId></Packet>"), Session, Nothing)
                Queue.EnqueuePacket(StringToPacket("<Packet><Command>MonitorEnd</Command><Entity>Session</Entity><MonitorId>$#OAICONNX-" & Mid(sMonitor, 12) & "</MonitorId></Packet>"), Session, Nothing)
            End If
        End If

        ' Sends nothing when no branch produced data.
        If Len(sData) > 0 Then
            SendOAI(Session, sData)
        End If

    End Sub

End Module
