' Builds and sends manager-protocol actions over m_Session, splits the text that comes back into
' packets, and turns several kinds of directory listing into "Extensions" and "Trunks" sub-packets
' of m_Dir. Outgoing messages take a generated ActionId from the shared iInvokedId counter and are
' written under the mrSend lock. Incoming text collects in m_Buffer under EventSynch until a blank
' line closes a packet, which then goes to ProcessEvent. The directory builders all add to the
' shared m_Dir, and most then post a "Directory" equipment event; ProcessDirectoryVMG expects a
' Success response first, then one call per entry, then a completion event.
Imports System.Threading
Imports System.Net.Sockets
Imports UCClient
Imports System.IO
Partial Public Class Equipment
    Implements UCClient.Interfaces.IEquipment


#Region "Events"

    ''' <summary>
    ''' Asks the device on channel cId to answer by itself, or withdraws that request. The PJSIP
    ''' path adds or removes headers through PJSIP_HEADER; the other path fills or blanks the five
    ''' numbered __SIPADDHEADER variables. Each SendCommand call passes an empty invoke id, so a new
    ''' id is generated for every action.
    ''' </summary>
    Public Sub SetAutoAnswer(cId As String, bSet As Boolean)
        On Error GoTo DoError
        If bSet Then
            If m_PjSip Then
                ' Each SetVar adds one more header, so the channel carries four Alert-Info values
                ' plus one Call-Info with answer-after=0, all pointing at m_Ip.
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: PJSIP_HEADER(add,Alert-Info)", "Value: ring-answer")
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: PJSIP_HEADER(add,Call-Info)", "Value: sip:<" & m_Ip & "> \; answer-after=0")
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: PJSIP_HEADER(add,Alert-Info)", "Value: Ring Answer")
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: PJSIP_HEADER(add,Alert-Info)", "Value: Intercom")
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: PJSIP_HEADER(add,Alert-Info)", "Value: ai-answer")
            Else
                ' The leading double underscore is Asterisk's prefix for a variable that is passed
                ' on to channels created from this one.
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: __SIPADDHEADER61", "Value: ""Alert-Info: ring-answer""")
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: __SIPADDHEADER62", "Value: ""Call-Info: sip:<" & m_Ip & "> \; answer-after=0""")
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: __SIPADDHEADER63", "Value: ""Alert-Info: Ring Answer""")
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: __SIPADDHEADER64", "Value: ""Alert-Info: Intercom""")
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: __SIPADDHEADER65", "Value: ""Alert-Info: ai-answer""")
            End If
        Else
            If m_PjSip Then
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: PJSIP_HEADER(remove,Alert-Info)")
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: PJSIP_HEADER(remove,Call-Info)")
            Else
                ' Each variable is set to a value of two quote characters rather than being
                ' removed.
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: __SIPADDHEADER61", "Value: """"")
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: __SIPADDHEADER62", "Value: """"")
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: __SIPADDHEADER63", "Value: """"")
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: __SIPADDHEADER64", "Value: """"")
                SendCommand("SetVar", "", "Channel: " & cId, "Variable: __SIPADDHEADER65", "Value: """"")
            End If
        End If
        Exit Sub
' Resume Next carries on with the statement after the one that failed, so one failed action does
' not stop the rest.
DoError:
        DealError(Err.Description & "  @  SendCommand")
        Resume Next
    End Sub


    ''' <summary>
    ''' Builds one manager message: an Action line, an ActionId line, one line for each non-empty
    ''' parameter, then a blank line to end it. Because sInvokeId is ByRef, an empty id is filled in
    ''' as "Inv" plus the counter and the caller can read it back. The counter goes up on every
    ''' call, even when an id is supplied. Example: with iInvokedId = 7, SendCommand("Ping", "")
    ''' sends "Action: Ping", "ActionId: Inv7" and a blank line, and leaves the counter at 8.
    ''' </summary>
    Public Sub SendCommand(ByVal sCommand As String, ByRef sInvokeId As String, ParamArray sParams() As String)
        On Error GoTo DoError

        Dim sParam As String

        If Len(sCommand) = 0 Then Exit Sub
        If Len(sInvokeId) = 0 Then sInvokeId = "Inv" & iInvokedId
        iInvokedId = iInvokedId + 1

        sCommand = "Action: " & sCommand & vbCrLf
        sCommand = sCommand & "ActionId: " & sInvokeId & vbCrLf
        For Each sParam In sParams
            ' An empty parameter would become a blank line and end the message early, so it is
            ' skipped. This lets callers pass "" for unused slots.
            If Len(sParam) = 0 Then Continue For
            sCommand = sCommand & sParam & vbCrLf
        Next
        sCommand = sCommand & vbCrLf

        ' The lock stops two senders from interleaving their lines on the session.
        SyncLock mrSend
            If m_Debug > 4 Then DiagnosticsOutput("Send: " & sCommand, "", "", "")
            m_Session.Send(sCommand, True)
        End SyncLock

        Exit Sub
DoError:
        DealError(Err.Description & "  @  SendCommand")
        Resume Next
    End Sub

    ''' <summary>
    ''' A packet can arrive over several reads, so text is added to m_Buffer and only complete
    ''' blocks ending in a blank line are parsed. Whatever follows the last blank line waits for the
    ''' next call. Each line with a colon, where the part before the first colon has no space or LF,
    ''' becomes a child named by that key, holding the trimmed rest of the line. Any other line
    ''' becomes a "Data" child. Example: "Event: Hangup" gives child Event = "Hangup", while "Some
    ''' text: x" gives a Data child.
    ''' </summary>
    Public Sub m_Session_AsyncText(sText As String) Handles m_Session.AsyncText
        On Error GoTo DoError

        Dim ePacket As dbPacket
        Dim sLine As String
        Dim sAttr As String
        Dim ePart As dbPacket

        SyncLock EventSynch
            If m_Debug >= 5 Then DiagnosticsOutput(sText, "", "", "")
            m_Buffer = m_Buffer & sText

            While InStr(m_Buffer, vbCrLf & vbCrLf) > 0
                sText = Left(m_Buffer, InStr(m_Buffer, vbCrLf & vbCrLf) - 1)
                ' The +4 skips both CR LF pairs of the separator.
                m_Buffer = Mid(m_Buffer, InStr(m_Buffer, vbCrLf & vbCrLf) + 4)
                ePacket = New dbPacket
                While Len(sText)
                    ' Adding vbCrLf to the search lets the last line, which has no CR LF of its
                    ' own, be found at the end of the text. In the same way, adding ":" makes a
                    ' line with no colon give the whole line as sAttr.
                    sLine = Left(sText, InStr(sText & vbCrLf, vbCrLf) - 1)
                    sAttr = Left(sLine, InStr(sLine & ":", ":") - 1)
                    If InStr(sLine, ":") > 0 And InStr(sAttr, " ") = 0 And InStr(sAttr, vbLf) = 0 Then
                        ePart = New dbPacket(sAttr)
                        ePart.InnerText = Trim(Mid(sLine, InStr(sLine, ":") + 1))
                    Else
                        ePart = New dbPacket("Data")
                        ePart.InnerText = sLine
                    End If
                    ePacket.Append(ePart)
                    ' The +2 skips the CR LF. After the last line Mid returns an empty string,
                    ' which ends the loop.
                    sText = Mid(sText, InStr(sText & vbCrLf, vbCrLf) + 2)

                End While
                ProcessEvent(ePacket)

            End While

        End SyncLock

        Exit Sub
DoError:
        DealError(Err.Description & "  @  m_Session_AsyncText")
        Resume Next
    End Sub


#End Region

#Region "Directory Building"

    Public Sub ProcessDirectorySA(xDir As dbPacket)
        On Error GoTo DoError

        Dim eDir As dbPacket
        Dim eEmp As dbPacket
        Dim eLine As dbPacket
        Dim iCount As Integer
        Dim iLines As Integer

        Dim eExts As dbPacket = m_Dir.SubPacket("Extensions", True)
        Dim eTrnks As dbPacket = m_Dir.SubPacket("Trunks", True)

        For iCount = 0 To 500   'Categories
            ' "000000" & 3 is "0000003", and Right(…, 6) keeps "000003".
            eDir = xDir.SubPacket("Category-" & Right("000000" & iCount, 6), False)
            If eDir Is Nothing Then Exit For
            If Not eDir.Valid Then Exit For
            eEmp = New dbPacket("Device" & eDir.InnerText)
            eEmp.Value("ShortName", Nothing) = eDir.InnerText
            'Attributes
            For iLines = 0 To 200      'Attributes
                eLine = xDir.SubPacket("Line-" & Right("000000" & iCount, 6) & "-" & Right("000000" & iLines, 6), False)
                If eLine Is Nothing Then Exit For
                If Not eLine.Valid Then Exit For
                eDir.AppendValues(eLine.InnerText)
            Next
            'Map Attributes
            eEmp.Value("Dial", Nothing) = eDir.Value("Dial", Nothing)
            If UCase(eDir.Value("type", Nothing)) = "PEER" Then
                eTrnks.Append(eEmp)
            Else
                eExts.Append(eEmp)
            End If
        Next
        PostEquipmentEvent("Directory", m_Dir)

        Exit Sub
DoError:
        DealError(Err.Description & "  @  ProcessDirectorySA")
        Resume Next
    End Sub

    ''' <summary>
    ''' Uses the same numbered section layout as ProcessDirectorySA, but keeps only sections for the
    ''' current context. Each line is read as "ext=rest,name,…". Example: "201=9,Front Desk,x" gives
    ''' ShortName 201 and Name Front Desk, and the "9" is split off into sSEMAIL.
    ''' </summary>
    Public Sub ProcessDirectoryVM(xDir As dbPacket)
        On Error GoTo DoError

        Dim eDir As dbPacket
        Dim eEmp As dbPacket
        Dim eLine As dbPacket
        Dim iCount As Integer
        Dim iLines As Integer

        Dim Value As String
        Dim sSEXT As String
        Dim sSEMAIL As String
        Dim sSNAME As String


        Dim eExts As dbPacket = m_Dir.SubPacket("Extensions", True)
        Dim eTrnks As dbPacket = m_Dir.SubPacket("Trunks", True)

        For iCount = 0 To 500   'Categories
            eDir = xDir.SubPacket("Category-" & Right("000000" & iCount, 6), False)
            If eDir Is Nothing Then Exit For
            If Not eDir.Valid Then Exit For
            ' The comparisons ignore letter case. With m_Context "office", the sections "OFFICE"
            ' and "officevoicemail" both match. When m_IsIPCortex is set, the first test is
            ' against "DEFAULT" instead of the context.
            If UCase(eDir.InnerText) = IIf(m_IsIPCortex, "DEFAULT", UCase(m_Context)) Or UCase(eDir.InnerText) = UCase(m_Context) & "VOICEMAIL" Then
                For iLines = 0 To 200      'Attributes
                    eLine = xDir.SubPacket("Line-" & Right("000000" & iCount, 6) & "-" & Right("000000" & iLines, 6), False)
                    If eLine Is Nothing Then Exit For
                    If Not eLine.Valid Then Exit For
                    Value = eLine.InnerText
                    sSEXT = Left(Value, InStr(Value & ",", ",") - 1)
                    Value = Mid(Value, InStr(Value & ",", ",") + 1)

                    sSEMAIL = Mid(sSEXT, InStr(sSEXT & "=", "=") + 1)
                    sSEXT = Left(sSEXT, InStr(sSEXT & "=", "=") - 1)

                    sSNAME = Left(Value, InStr(Value & ",", ",") - 1)
                    Value = Mid(Value, InStr(Value & ",", ",") + 1)

                    eEmp = New dbPacket("Extension")
                    eEmp.Value("ShortName", Nothing) = sSEXT
                    eEmp.Value("Name", Nothing) = sSNAME
                    eExts.Append(eEmp)
                Next

            End If
        Next

        PostEquipmentEvent("Directory", m_Dir)

        Exit Sub
DoError:
        DealError(Err.Description & "  @  ProcessDirectoryVM")
        Resume Next
    End Sub


    ''' <summary>
    ''' Called once for each packet of a streamed mailbox listing. A Success response replaces m_Dir
    ''' with an empty packet. Each entry writes ShortName and Name under "Ext" plus the mailbox, and
    ''' an entry with no VoiceMailbox is ignored. The completion event posts the finished directory.
    ''' </summary>
    Public Sub ProcessDirectoryVMG(xDir As dbPacket)
        On Error GoTo DoError

        Dim sSEXT As String
        Dim sSNAME As String
        Dim eExts As dbPacket
        Dim eEmp As dbPacket

        If UCase(xDir.Value("Response", Nothing)) = "SUCCESS" Then
            m_Dir = New dbPacket
            Exit Sub
        End If
        If UCase(xDir.Value("Event", Nothing)) = "VOICEMAILUSERENTRYCOMPLETE" Then
            PostEquipmentEvent("Directory", m_Dir)
            Exit Sub
        End If

        sSEXT = xDir.Value("VoiceMailbox", Nothing)
        sSNAME = xDir.Value("Fullname", Nothing)
        If Len(sSEXT) = 0 Then Exit Sub
        eExts = m_Dir.SubPacket("Extensions", True)
        eEmp = eExts.SubPacket("Ext" & sSEXT, True)
        eEmp.Value("ShortName", Nothing) = sSEXT
        eEmp.Value("Name", Nothing) = sSNAME

        Exit Sub
DoError:
        DealError(Err.Description & "  @  ProcessDirectoryVMG")
        Resume Next
    End Sub


    ''' <summary>
    ''' For each Category-* sub-packet, the name is turned into the matching upper-case Line prefix,
    ''' for example "Category-000004" becomes "LINE-000004". The callerid and host lines under that
    ''' prefix are then collected. A section with no host is skipped. With a host and a callerid
    ''' number it becomes an extension; without a number it becomes a trunk named after the section.
    ''' Unlike the other builders, this one posts no event.
    ''' </summary>
    Public Sub ProcessDirectoryConf(sType As String, Packet As dbPacket)
        On Error GoTo DoError

        Dim sSEXT As String
        Dim s As String

        Dim eExts As dbPacket = m_Dir.SubPacket("Extensions", True)
        Dim eTrnks As dbPacket = m_Dir.SubPacket("Trunks", True)
        Dim ePart As dbPacket
        Dim eChild As dbPacket
        Dim iStart As Integer
        Dim sName As String
        Dim sHost As String
        Dim eExt As dbPacket
        Dim sChanAdd As String

        For Each ePart In Packet.SubPackets
            If UCase(Left(ePart.Name, 9)) = "CATEGORY-" Then
                s = UCase(Replace(ePart.Name, "Category", "Line", 1, -1, CompareMethod.Text))
                sChanAdd = ""
                If m_IsFonality Then
                    ' The suffix is added even when there is no callerid, so a matching Fonality
                    ' section with a host becomes extension "-M" or "-W" rather than a trunk.
                    If Left(ePart.InnerText, 14) = "HUDMOBILE_FOR_" Then sChanAdd = "-M"
                    If Left(ePart.InnerText, 8) = "HUD_FOR_" Then sChanAdd = "-W"
                End If
                iStart = Len(s)
                sSEXT = ""
                sName = ""
                sHost = ""
                For Each eChild In Packet.SubPackets
                    If UCase(Left(eChild.Name, iStart)) = s Then
                        If UCase(Left(eChild.InnerText, 9)) = "CALLERID=" Then
                            sSEXT = Mid(eChild.InnerText, 10)
                            ' "Front Desk <201>" gives the name "Front Desk" and the number 201.
                            ' With no "<", the whole text becomes the name and the number is left
                            ' empty.
                            sName = Trim(Left(sSEXT, InStr(sSEXT & "<", "<") - 1))
                            sSEXT = Mid(sSEXT, InStr(sSEXT & "<", "<") + 1)
                            sSEXT = Left(sSEXT, InStr(sSEXT & ">", ">") - 1)
                        ElseIf UCase(Left(eChild.InnerText, 5)) = "HOST=" Then
                            sHost = Mid(eChild.InnerText, 6)
                        End If
                    End If
                Next
                sSEXT = sSEXT & sChanAdd
                If Len(sHost) > 0 Then
                    If Len(sSEXT) > 0 Then
                        eExt = New dbPacket("Ext" & sSEXT)
                        If Len(sSEXT) Then
                            eExt.Value("ShortName", Nothing) = sSEXT
                            eExt.Value("Name", Nothing) = sName
                            eExt.Value("Channel", Nothing) = m_Prefix & ePart.InnerText
                            eExts.Append(eExt)
                            ' Records which device a section belongs to, under a path-style key in
                            ' m_Dir.
                            m_Dir.Value("Channels\Channel" & ePart.InnerText & "\Device", Nothing) = sSEXT
                        End If
                    Else
                        eExt = New dbPacket("Trunk")
                        eExt.Value("ShortName", Nothing) = UCase(ePart.InnerText)
                        eExt.Value("Name", Nothing) = ePart.InnerText
                        eTrnks.Append(eExt)
                    End If
                End If
            End If
        Next

        Exit Sub
DoError:
        DealError(Err.Description & "  @  ProcessDirectoryConf")
        Resume Next
    End Sub

    ''' <summary>
    ''' Adds one endpoint per call, and only when its Contacts value is non-empty. ObjectName is
    ''' used as both ShortName and Channel. A name beginning with TRUNK, in any letter case, files
    ''' it under Trunks. No event is posted here.
    ''' </summary>
    Public Sub ProcessDirectoryPJ(Packet As dbPacket)
        On Error GoTo DoError

        Dim eExt As dbPacket

        If Len(Packet.Value("Contacts", Nothing)) = 0 Then Exit Sub
        eExt = New dbPacket("Device")
        eExt.Value("ShortName", Nothing) = Packet.Value("ObjectName", Nothing)
        eExt.Value("Channel", Nothing) = Packet.Value("ObjectName", Nothing)

        If UCase(Left(Packet.Value("ObjectName", Nothing), 5)) = "TRUNK" Then
            m_Dir.SubPacket("Trunks", True).Append(eExt)
        Else
            m_Dir.SubPacket("Extensions", True).Append(eExt)
        End If

        Exit Sub
DoError:
        DealError(Err.Description & "  @  ProcessDirectoryPJ")
        Resume Next
    End Sub


#End Region


End Class
