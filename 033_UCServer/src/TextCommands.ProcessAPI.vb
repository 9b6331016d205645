Imports System.Text
Imports System.Security

Partial Module TextCommands

    ''' <summary>
    ''' Handles one text request on a client session. The first field is an invoke token that every
    ''' reply echoes, and the second field picks the command. Lookups, directory listings and simple
    ''' replies are answered directly with SendAPI. Call and agent actions are queued with
    ''' Queue.QuickCommand, and the session goes with them, so most of those cases send no reply
    ''' here except when an argument is missing.
    ''' </summary>
    Public Sub ProcessAPI(ByVal Session As ServerTcpSession, ByVal sText As String)
        Dim sToken As String
        Dim iParamC As Integer
        Dim iParamE As Integer
        Dim sSource As String
        Dim sExtn As String
        Dim sConn As String
        Dim sType As String
        Dim sIdent As String
        Dim sBuilder As StringBuilder
        Dim dpEntity As dbPacket
        Dim quickEntity As dbEntity
        Dim sAgent As String
        Dim sPwd As String
        Dim sDev As String
        Dim sEntity As String
        Dim dbResult As Response
        Dim edef As defBase
        Dim fdef As defBase
        Dim qiValues As dbValues

        On Error GoTo eh

        ' Turns each "{[9]}" marker into a real tab before any field is read, so a client may send
        ' either form. Replies are built with the same marker.
        sText = Replace(sText, "{[9]}", vbTab)

        ' The token is field 1 and the command is field 2. Every case reads its arguments from
        ' field 3 on.
        sToken = apiParam(sText, 1, False)
        sSource = apiParam(sText, 2, True)

        ' Only the first three characters of the trimmed command are matched, so "DIR" and
        ' "DIRECTORY" reach the same case, and "AGENTLOGIN", "AGENTLOGOUT" and "AGENTSTATE" all
        ' reach "AGE". Leading and trailing spaces are ignored here, but the later "AGENTSTATE"
        ' test uses the untrimmed sSource.
        Select Case Left(Trim(sSource), 3)

            Case "NOP"
                SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}" & "SUCCESS", "")

            Case "TIM"
                SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}" & Format(Now, "yyyy/MM/dd HH:mm:ss"), "")

            Case "DIR"
                sType = sSource

                ' "XX" is appended so that a type shorter than two characters cannot match "EQ".
                ' The check ignores case, so "Equipment" and "eq" both list equipment.
                If UCase(Left(apiParam(sText, 3, False) & "XX", 2)) = "EQ" Then
                    dbResult = gDefEquipment.ProcessGet(New QueueMessage("<Packet><Filter><ClassType>EP</ClassType></Filter><Fields><Id/><Name/></Fields><Sort><Name/></Sort></Packet>"))
                Else
                    ' The device class is "D" plus the first character of field 3, with "E" as the
                    ' fallback when field 3 is empty. For example, "Trunk" gives "DT", "Agent"
                    ' gives "DA" and "" gives "DE". The character keeps the case it was sent in.
                    dbResult = gDefDevice.ProcessGet(New QueueMessage("<Packet><Filter><ClassType>D" & SecurityElement.Escape(Left(apiParam(sText, 3, False) & "E", 1)) & "</ClassType></Filter><Fields><ShortName/><Name/></Fields><Sort><ShortName/></Sort></Packet>"))
                End If

                sBuilder = New StringBuilder()
                ' Each entity adds two separator-ended fields with no line break, and iParamC
                ' counts them. The count goes before the list in the reply.
                For Each dpEntity In dbResult.Packet("Entities", False).SubPackets
                    sBuilder.Append(dpEntity.Value("ShortName", dpEntity.Id) & gApiSeparator & dpEntity.Value("Name") & gApiSeparator)
                    iParamC = iParamC + 1
                Next

                SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}SUCCESS{[9]}" & iParamC & "{[9]}" & sBuilder.ToString(), "")

            ' Works like DIR but has three row layouts, chosen by sEntity. Equipment gives "EP"
            ' rows, a non-empty type gives "DE" rows for whatever device class it names, and an
            ' empty type falls back to the flat DE pairs used by DIR.
            Case "DRN"
                sType = sSource
                sEntity = ""
                If UCase(Left(apiParam(sText, 3, False) & "XX", 2)) = "EQ" Then
                    dbResult = gDefEquipment.ProcessGet(New QueueMessage("<Packet><Filter><ClassType>EP</ClassType></Filter><Fields><Id/><ClassType/><Name/></Fields><Sort><Name/></Sort></Packet>"))
                    sEntity = "EP"
                ElseIf Len(apiParam(sText, 3, False)) > 0 Then
                    ' Unlike DIR, an empty type does not reach this branch. The ElseIf sends it to
                    ' the plain extension query below.
                    dbResult = gDefDevice.ProcessGet(New QueueMessage("<Packet><Filter><ClassType>D" & SecurityElement.Escape(Left(apiParam(sText, 3, False), 1)) & "</ClassType></Filter><Fields><Id/><ClassType/><ShortName/><Name/><EquipmentId/></Fields><Sort><ShortName/></Sort></Packet>"))
                    sEntity = "DE"
                Else
                    dbResult = gDefDevice.ProcessGet(New QueueMessage("<Packet><Filter><ClassType>DE</ClassType></Filter><Fields><ShortName/><Name/></Fields><Sort><ShortName/></Sort></Packet>"))
                End If

                sBuilder = New StringBuilder()
                For Each dpEntity In dbResult.Packet("Entities", False).SubPackets

                    Select Case sEntity
                        Case "EP"
                            ' An equipment row is ClassType, Id, Name and the tenant ShortName
                            ' found from TenantId, and it ends with CRLF.
                            sBuilder.Append(dpEntity.Value("ClassType") & gApiSeparator & dpEntity.Id & gApiSeparator & dpEntity.Value("Name") & gApiSeparator & QuickValue("TENANT", dpEntity.Value("TenantId"), "ShortName") & vbCrLf)
                        Case "DE"
                            ' The doubled separator leaves one empty field between EquipmentId and
                            ' the tenant ShortName.
                            sBuilder.Append(dpEntity.Value("ClassType") & gApiSeparator & dpEntity.Id & gApiSeparator & dpEntity.Value("ShortName") & gApiSeparator & dpEntity.Value("Name") & gApiSeparator & dpEntity.Value("EquipmentId") & gApiSeparator & gApiSeparator & QuickValue("TENANT", dpEntity.Value("TenantId"), "ShortName") & vbCrLf)
                        ' Reached only when no type was given. Rows carry no line break, matching
                        ' the DIR layout.
                        Case Else
                            sBuilder.Append(dpEntity.Value("ShortName", dpEntity.Id) & gApiSeparator & dpEntity.Value("Name") & gApiSeparator)
                    End Select
                    iParamE = iParamE + 1
                Next

                ' The reply is the header line, the row count on its own line, the rows, and then
                ' a "REND" line that marks the end of the directory.
                SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}SUCCESS{[9]}" & vbCrLf & iParamE & vbCrLf & sBuilder.ToString() & "REND{[9]}End of directory" & vbCrLf, "")

            Case "AGE"

                ' Field 3 names the device. This lookup repeats in MAK, FEA and _AI.
                sDev = apiParam(sText, 3, False)
                ' When gSmdrDevice is 1, the device is given as "Department\ShortName". The "\"
                ' appended before InStr makes sure a backslash is always found. For example,
                ' "5\201" gives department "5" and short name "201", while "201" with no backslash
                ' gives department "201" and an empty short name.
                If gSmdrDevice = 1 Then
                    sExtn = Left(sDev, InStr(sDev & "\", "\") - 1)
                    sDev = Mid(sDev, InStr(sDev & "\", "\") + 1)
                    quickEntity = gDefDevice.Cache.GetItem(New dbFilter("Department=" & sExtn & ",ShortName=" & sDev))
                Else
                    quickEntity = gDefDevice.Cache.GetItem(New dbFilter("ShortName=" & sDev))
                End If

                If quickEntity Is Nothing Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No device", "")
                Else
                    ' Only the exact word "AGENTSTATE" takes this branch. In it, the device short
                    ' name also serves as the agent, field 4 is the state and field 5 is the
                    ' reason.
                    If sSource = "AGENTSTATE" Then
                        Queue.QuickCommand(sSource, "<Entity>Device</Entity><Id>" & quickEntity.Id & "</Id><Agent>" & SecurityElement.Escape(sDev) & "</Agent>" & "<RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>" & "<AgentState>" & SecurityElement.Escape(apiParam(sText, 4, True)) & "</AgentState>" & "<Reason>" & SecurityElement.Escape(apiParam(sText, 5, True)) & "</Reason>", Session.m_qiCommand, Session)
                    Else
                        ' Every other AGE… word, such as AGENTLOGIN or AGENTLOGOUT, is passed
                        ' through as the command name. Field 4 is the agent, field 5 the ACD group
                        ' and field 6 the PIN.
                        Queue.QuickCommand(sSource, "<Entity>Device</Entity><Id>" & quickEntity.Id & "</Id><Agent>" & SecurityElement.Escape(apiParam(sText, 4, True)) & "</Agent>" & "<RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>" & "<AcdGroup>" & SecurityElement.Escape(apiParam(sText, 5, True)) & "</AcdGroup><PIN>" & SecurityElement.Escape(apiParam(sText, 6, True)) & "</PIN>", Session.m_qiCommand, Session)
                    End If
                End If


            Case "ANS"
                ' Connection commands need the connection id in field 3. Only an empty id is
                ' rejected here, and any other value is queued as given.
                sConn = apiParam(sText, 3, False)

                If Len(sConn) = 0 Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No connection", "")
                Else
                    Queue.QuickCommand("Answer", "<Entity>Connection</Entity><Id>" & SecurityElement.Escape(sConn) & "</Id><RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>", Session.m_qiCommand, Session)
                End If

            Case "HAN"
                sConn = apiParam(sText, 3, False)

                If Len(sConn) = 0 Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No connection", "")
                Else
                    Queue.QuickCommand("Hangup", "<Entity>Connection</Entity><Id>" & SecurityElement.Escape(sConn) & "</Id><RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>", Session.m_qiCommand, Session)
                End If

            Case "HOL"
                sConn = apiParam(sText, 3, False)

                If Len(sConn) = 0 Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No connection", "")
                Else
                    Queue.QuickCommand("Hold", "<Entity>Connection</Entity><Id>" & SecurityElement.Escape(sConn) & "</Id><RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>", Session.m_qiCommand, Session)
                End If

            Case "MAK"
                sDev = apiParam(sText, 3, False)

                If gSmdrDevice = 1 Then
                    sExtn = Left(sDev, InStr(sDev & "\", "\") - 1)
                    sDev = Mid(sDev, InStr(sDev & "\", "\") + 1)
                    quickEntity = gDefDevice.Cache.GetItem(New dbFilter("Department=" & sExtn & ",ShortName=" & sDev))
                Else
                    quickEntity = gDefDevice.Cache.GetItem(New dbFilter("ShortName=" & sDev))
                End If

                If quickEntity Is Nothing Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No device", "")
                Else
                    ' Field 4 is the destination. It is escaped like every other client value
                    ' placed in the XML body.
                    Queue.QuickCommand("MakeCall", "<Entity>Device</Entity><Id>" & quickEntity.Id & "</Id><Destination>" & SecurityElement.Escape(apiParam(sText, 4, False)) & "</Destination><RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>", Session.m_qiCommand, Session)
                End If

            Case "FEA"
                sDev = apiParam(sText, 3, False)

                If gSmdrDevice = 1 Then
                    sExtn = Left(sDev, InStr(sDev & "\", "\") - 1)
                    sDev = Mid(sDev, InStr(sDev & "\", "\") + 1)
                    quickEntity = gDefDevice.Cache.GetItem(New dbFilter("Department=" & sExtn & ",ShortName=" & sDev))
                Else
                    quickEntity = gDefDevice.Cache.GetItem(New dbFilter("ShortName=" & sDev))
                End If

                If quickEntity Is Nothing Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No device", "")
                Else
                    ' Field 4 names the feature and field 5 its state. Both are passed on without
                    ' being checked against the values in the help text.
                    Queue.QuickCommand("Feature", "<Entity>Device</Entity><Id>" & quickEntity.Id & "</Id><Feature>" & SecurityElement.Escape(apiParam(sText, 4, False)) & "</Feature><State>" & SecurityElement.Escape(apiParam(sText, 5, False)) & "</State><RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>", Session.m_qiCommand, Session)
                End If


            Case "UNH"
                sConn = apiParam(sText, 3, False)

                If Len(sConn) = 0 Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No connection", "")
                Else
                    Queue.QuickCommand("Unhold", "<Entity>Connection</Entity><Id>" & SecurityElement.Escape(sConn) & "</Id><RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>", Session.m_qiCommand, Session)
                End If

            Case "DEF"
                sConn = apiParam(sText, 3, False)

                If Len(sConn) = 0 Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No connection", "")
                Else
                    Queue.QuickCommand("Deflect", "<Entity>Connection</Entity><Id>" & SecurityElement.Escape(sConn) & "</Id><Destination>" & SecurityElement.Escape(apiParam(sText, 4, False)) & "</Destination><RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>", Session.m_qiCommand, Session)
                End If

            Case "VMT"
                sConn = apiParam(sText, 3, False)

                If Len(sConn) = 0 Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No connection", "")
                Else
                    Queue.QuickCommand("TransferVM", "<Entity>Connection</Entity><Id>" & SecurityElement.Escape(sConn) & "</Id><Destination>" & SecurityElement.Escape(apiParam(sText, 4, False)) & "</Destination><RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>", Session.m_qiCommand, Session)
                End If

            Case "ACC"
                sConn = apiParam(sText, 3, False)

                If Len(sConn) = 0 Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No connection", "")
                Else
                    Queue.QuickCommand("SetAccountCode", "<Entity>Connection</Entity><Id>" & SecurityElement.Escape(sConn) & "</Id><Code>" & SecurityElement.Escape(apiParam(sText, 4, False)) & "</Code><RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>", Session.m_qiCommand, Session)
                End If


            Case "BLI"
                sConn = apiParam(sText, 3, False)

                If Len(sConn) = 0 Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No connection", "")
                Else
                    Queue.QuickCommand("TransferBlind", "<Entity>Connection</Entity><Id>" & SecurityElement.Escape(sConn) & "</Id><Destination>" & SecurityElement.Escape(apiParam(sText, 4, False)) & "</Destination><RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>", Session.m_qiCommand, Session)
                End If

            Case "CON"
                sConn = apiParam(sText, 3, False)

                If Len(sConn) = 0 Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No connection", "")
                Else
                    Queue.QuickCommand("SetupTransfer", "<Entity>Connection</Entity><Id>" & SecurityElement.Escape(sConn) & "</Id><Destination>" & SecurityElement.Escape(apiParam(sText, 4, False)) & "</Destination><RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>", Session.m_qiCommand, Session)
                End If

            ' "SEN" and "DTM" both send DTMF, and field 4 carries the digits.
            Case "SEN", "DTM"
                sConn = apiParam(sText, 3, False)

                If Len(sConn) = 0 Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No connection", "")
                Else
                    Queue.QuickCommand("SendDTMF", "<Entity>Connection</Entity><Id>" & SecurityElement.Escape(sConn) & "</Id><DTMF>" & SecurityElement.Escape(apiParam(sText, 4, False)) & "</DTMF><RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>", Session.m_qiCommand, Session)
                End If

            Case "CNF"
                sConn = apiParam(sText, 3, False)

                If Len(sConn) = 0 Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No connection", "")
                Else
                    ' For CNF, TRA and CAN, field 3 is the held connection and field 4 goes out as
                    ' ConsultId.
                    Queue.QuickCommand("Conference", "<Entity>Connection</Entity><Id>" & SecurityElement.Escape(sConn) & "</Id><ConsultId>" & SecurityElement.Escape(apiParam(sText, 4, False)) & "</ConsultId><RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>", Session.m_qiCommand, Session)
                End If

            Case "TRA"
                sConn = apiParam(sText, 3, False)

                If Len(sConn) = 0 Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No connection", "")
                Else
                    Queue.QuickCommand("TransferComplete", "<Entity>Connection</Entity><Id>" & SecurityElement.Escape(sConn) & "</Id><ConsultId>" & SecurityElement.Escape(apiParam(sText, 4, False)) & "</ConsultId><RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>", Session.m_qiCommand, Session)
                End If

            Case "CAN"
                sConn = apiParam(sText, 3, False)

                If Len(sConn) = 0 Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No connection", "")
                Else
                    Queue.QuickCommand("TransferCancel", "<Entity>Connection</Entity><Id>" & SecurityElement.Escape(sConn) & "</Id><ConsultId>" & SecurityElement.Escape(apiParam(sText, 4, False)) & "</ConsultId><RequestId>" & SecurityElement.Escape(sToken) & "</RequestId>", Session.m_qiCommand, Session)
                End If

            ' Field 3 names the entity definition, field 4 is the ShortName to find, field 5 is
            ' the value name and field 6 the new value. The OK reply is sent right after QuickSet
            ' is called.
            Case "SET"
                edef = GetEntityDef(apiParam(sText, 3, False))
                quickEntity = edef.GetEntity("ShortName", apiParam(sText, 4, False), "", "")
                sIdent = apiParam(sText, 5, False)
                If quickEntity Is Nothing Then
                    ' SET and GET failures put FAIL before the token. Other cases send "RESP", the
                    ' token, then "FAIL".
                    SendAPI(Session, "FAIL{[9]}" & sToken & "{[9]}Not found", "")
                Else
                    qiValues = New dbValues()
                    qiValues.Value(apiParam(sText, 5, False), True) = apiParam(sText, 6, False)
                    Queue.QuickSet(edef.Name, quickEntity.Id, qiValues)
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}OK", "")
                End If

            Case "GET"
                fdef = GetEntityDef(apiParam(sText, 3, False))
                quickEntity = fdef.GetEntity("ShortName", apiParam(sText, 4, False), "", "")
                sIdent = apiParam(sText, 5, False)
                If quickEntity Is Nothing Then
                    SendAPI(Session, "FAIL{[9]}" & sToken & "{[9]}Not found", "")
                Else
                    ' The reply echoes the value name from field 5 and then its current value on
                    ' the entity.
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}" & sIdent & "{[9]}" & quickEntity(sIdent), "")
                End If

            Case "MON"
                ' The type is matched without regard to case. A type other than VOICEMAIL or AGENT
                ' matches neither Case, so no monitor starts and no reply is sent.
                Select Case UCase(apiParam(sText, 3, False))
                    Case "VOICEMAIL"
                        ' Each monitor has a fixed MonitorId. Asking again for the same type
                        ' enqueues another packet with the same id.
                        Queue.EnqueuePacket(UCDatabase.StringToPacket("<Packet><Command>Monitor</Command><Entity>Device</Entity><MonitorId>$#APIDEV-VM</MonitorId><Fields><ShortName/><MessageState/><Department/></Fields><InitialValues/></Packet>"), Session, Nothing)
                        SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}OK", "")
                    Case "AGENT"
                        Queue.EnqueuePacket(UCDatabase.StringToPacket("<Packet><Command>Monitor</Command><Entity>Device</Entity><MonitorId>$#APIDEV-ACD</MonitorId><Filter><ClassType>DA</ClassType></Filter><Fields><ShortName/><AgentState/><Reason/><Department/><ACDGroups/></Fields><InitialValues/></Packet>"), Session, Nothing)
                        SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}OK", "")
                End Select

            ' The "_ALI" form also jumps here through the LoginAgent label. It uses the same
            ' layout: field 3 is the agent and field 4 the device.
            Case "_AI"
LoginAgent:
                sAgent = apiParam(sText, 3, False)
                sDev = apiParam(sText, 4, False)

                If gSmdrDevice = 1 Then
                    sExtn = Left(sDev, InStr(sDev & "\", "\") - 1)
                    sDev = Mid(sDev, InStr(sDev & "\", "\") + 1)
                    quickEntity = gDefDevice.Cache.GetItem(New dbFilter("Department=" & sExtn & ",ShortName=" & sDev))
                Else
                    quickEntity = gDefDevice.Cache.GetItem(New dbFilter("ShortName=" & sDev))
                End If

                ' The device is checked before the agent name. A request with neither gets "No
                ' device".
                If quickEntity Is Nothing Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No device", "")
                    Return
                End If

                If Len(sAgent) = 0 Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No agent", "")
                Else
                    ' SUCCESS is sent before the commands are queued. The logout is simulated
                    ' first and the login second. These commands pass Nothing instead of the
                    ' session.
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}SUCCESS", "")
                    Queue.QuickCommand("SimulateEvent", "<SimEvent>AgentLogout</SimEvent><Entity>Device</Entity><Id>" & quickEntity.Id & "</Id><Agent>" & SecurityElement.Escape(sAgent) & "</Agent>", Session.m_qiCommand, Nothing)
                    Queue.QuickCommand("SimulateEvent", "<SimEvent>AgentLogin</SimEvent><Entity>Device</Entity><Id>" & quickEntity.Id & "</Id><Agent>" & SecurityElement.Escape(sAgent) & "</Agent>" & "<Device>" & SecurityElement.Escape(sDev) & "</Device>", Session.m_qiCommand, Nothing)
                End If

            Case "_AO", _
                "_AL"
                ' Only "_ALI" jumps back to the login path. "_AL" with any other ending, and
                ' "_AO", are handled as a logout.
                If Left(sSource, 4) = "_ALI" Then GoTo LoginAgent
                sAgent = apiParam(sText, 3, False)
                ' The agent name is looked up directly as a device ShortName. The gSmdrDevice
                ' department split does not apply here.
                quickEntity = gDefDevice.Cache.GetItem(New dbFilter("ShortName=" & sAgent))

                If quickEntity Is Nothing Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No agent", "")
                Else
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}SUCCESS", "")
                    Queue.QuickCommand("SimulateEvent", "<SimEvent>AgentLogout</SimEvent><Entity>Device</Entity><Id>" & quickEntity.Id & "</Id><Agent>" & SecurityElement.Escape(sAgent) & "</Agent>", Session.m_qiCommand, Nothing)
                End If

            Case "_AS"

                sAgent = apiParam(sText, 3, False)
                ' sPwd holds field 4, which goes out as the agent state.
                sPwd = apiParam(sText, 4, False)

                quickEntity = gDefDevice.Cache.GetItem(New dbFilter("ShortName=" & sAgent))

                If quickEntity Is Nothing Then
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No agent", "")
                Else
                    If Len(sPwd) = 0 Then
                        SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}No state", "")
                        Return
                    End If
                    SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}SUCCESS", "")
                    Queue.QuickCommand("SimulateEvent", "<SimEvent>AgentState</SimEvent><Entity>Device</Entity><Id>" & quickEntity.Id & "</Id><Agent>" & SecurityElement.Escape(sAgent) & "</Agent><State>" & SecurityElement.Escape(sPwd) & "</State>", Session.m_qiCommand, Nothing)
                End If

            Case Else

                ' Help is shown when the first field, the token, is "?" or "HELP" in any case. The
                ' text goes out through Session.Send without the RESP framing.
                If sToken = "?" Or UCase(sToken) = "HELP" Then
                    Session.Send("Commands:" & vbCrLf)
                    Session.Send(vbCrLf)
                    Session.Send("No operation" & vbTab & vbTab & "InvokeId {Tab} NOP" & vbCrLf)
                    Session.Send("Directory" & vbTab & vbTab & "InvokeId {Tab} DIR {Tab} Type (Equipment, Extension, Trunk, Agent or Group)" & vbCrLf)
                    Session.Send("Time" & vbTab & vbTab & vbTab & "InvokeId {Tab} TIM" & vbCrLf)
                    Session.Send(vbCrLf)
                    Session.Send("Make call" & vbTab & vbTab & "InvokeId {Tab} MAK {Tab} Source {Tab} Destination" & vbCrLf)
                    Session.Send(vbCrLf)
                    Session.Send("Answer" & vbTab & vbTab & vbTab & "InvokeId {Tab} ANS {Tab} ConnectionId" & vbCrLf)
                    Session.Send("Hangup" & vbTab & vbTab & vbTab & "InvokeId {Tab} HAN {Tab} ConnectionId" & vbCrLf)
                    Session.Send("Hold" & vbTab & vbTab & vbTab & "InvokeId {Tab} HOL {Tab} ConnectionId" & vbCrLf)
                    Session.Send("Unhold" & vbTab & vbTab & vbTab & "InvokeId {Tab} UNH {Tab} ConnectionId" & vbCrLf)
                    Session.Send(vbCrLf)
                    Session.Send("Deflect" & vbTab & vbTab & vbTab & "InvokeId {Tab} DEF {Tab} ConnectionId {Tab} Destination" & vbCrLf)
                    Session.Send("Blind transfer" & vbTab & vbTab & "InvokeId {Tab} BLI {Tab} ConnectionId {Tab} Destination" & vbCrLf)
                    Session.Send("Consultation" & vbTab & vbTab & "InvokeId {Tab} CON {Tab} ConnectionId {Tab} Destination" & vbCrLf)
                    Session.Send("SendDTMF" & vbTab & vbTab & vbTab & "InvokeId {Tab} SEN {Tab} ConnectionId {Tab} Digits" & vbCrLf)
                    Session.Send(vbCrLf)
                    Session.Send("Complete Transfer" & vbTab & "InvokeId {Tab} TRA {Tab} HeldConnectionId {Tab} ConsultConnectionId" & vbCrLf)
                    Session.Send("Cancel transfer" & vbTab & vbTab & "InvokeId {Tab} CAN {Tab} HeldConnectionId {Tab} ConsultConnectionId" & vbCrLf)
                    Session.Send("Conference" & vbTab & vbTab & "InvokeId {Tab} CNF {Tab} HeldConnectionId {Tab} ConsultConnectionId" & vbCrLf)
                    Session.Send(vbCrLf)
                    Session.Send("Feature" & vbTab & vbTab & "InvokeId {Tab} FEA {Tab} Source {Tab} Feature (FORWARD, DND, USERSTATE) {Tab} State (ON/OFF/DESTINATION, AVAILABLE/BUSY/AWAY)" & vbCrLf)
                    Session.Send(vbCrLf)
                    Session.Send("AgentLogin" & vbTab & vbTab & "InvokeId {Tab} AGENTLOGIN {Tab} Extension {Tab} Agent {Tab} AgentGroup {Tab} AgentPin" & vbCrLf)
                    Session.Send("AgentLogout" & vbTab & vbTab & "InvokeId {Tab} AGENTLOGOUT {Tab} Extension {Tab} Agent {Tab} AgentGroup" & vbCrLf)
                    Session.Send("AgentState" & vbTab & vbTab & "InvokeId {Tab} AGENTSTATE {Tab} Extension or Agent {Tab} AgentState {Tab} Reason" & vbCrLf)
                    Session.Send(vbCrLf)
                    Session.Send("Get" & vbTab & vbTab & vbTab & "InvokeId {Tab} GET {Tab} Type (Device or User) {Tab} Identity (ShortName) {Tab} ValueName" & vbCrLf)
                    Session.Send("Set" & vbTab & vbTab & vbTab & "InvokeId {Tab} SET {Tab} Type (Device or User) {Tab} Identity (ShortName) {Tab} ValueName {Tab} Value" & vbCrLf)
                    Session.Send(vbCrLf)
                    Session.Send("Monitor" & vbTab & vbTab & "InvokeId {Tab} MON {Tab} Type (VoiceMail or AGENT)" & vbCrLf)
                    Session.Send(vbCrLf)
                Else
                    ' A request whose command field is empty gets no reply at all.
                    If Len(sSource) > 0 Then SendAPI(Session, "RESP{[9]}" & sToken & "{[9]}FAIL{[9]}Unknown command: " & sSource, "")
                End If
        End Select

        Exit Sub
' The error is logged first. A failed SET, for example an unknown entity type, then gets a
' "Failed" reply and the handler stops. For every other command, Resume Next goes on from the
' statement after the failing one.
eh:
        DealErrorSvr(Err.Description & "  @  TextCommands.ProcessAPI")
        If Left(Trim(sSource), 3) = "SET" Then
            SendAPI(Session, "FAIL{[9]}" & sToken & "{[9]}Failed", "")
            Exit Sub
        End If
        Resume Next
    End Sub

End Module
