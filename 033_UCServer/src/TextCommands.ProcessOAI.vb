Partial Module TextCommands

    ''' <summary>
    ''' Handles one text command from a client session: the command is picked from the text, one
    ''' reply is sent for most commands, and call-control commands are queued as server commands.
    ''' Query commands read the device cache or definitions. Subscription commands register monitors
    ''' whose ids carry an $#OAI prefix.
    ''' </summary>
    Public Sub ProcessOAI(Session As ServerTcpSession, sText As String)

        ' Any runtime error in the method jumps to ErrorHandler, which logs it and resumes at the
        ' statement after the failing one.
        On Error GoTo ErrorHandler

        ' Field 1 selects the command. Field 2 (sParam0) is echoed back in the CF replies, right
        ' after the reply's command code, so the client can match each reply to its request.
        Dim sCmd As String = itParam(sText, 1, True)
        Dim sParam0 As String = itParam(sText, 2, False)
        Dim sConnection As String

        Select Case sCmd
            Case "_NA"
                SendOAI(Session, "CF,_NA," & sParam0 & ",45")
            Case "_XE"
                SendOAI(Session, "CF,_XE," & sParam0 & ",0,0")
            Case "_LR"   'Log In Request - <sjid>,_LR,<DnShortName>
                Dim sDnShortName As String = itParam(sText, 3, False)
                Dim eDevice As dbEntity = gDefDevice.Cache.GetItem(New dbFilter("ShortName=" & sDnShortName))

                Dim sPresence As String = ""
                ' The RD and CF lines go out before the device lookup, so a client with an unknown
                ' short name still gets both, followed by loginAttemptFailed.
                SendOAI(Session, "RD,0")
                SendOAI(Session, "CF,_LR," & sParam0 & ",0,1,000083f9,0000159669,")
                If eDevice Is Nothing Then
                    SendOAI(Session, "loginAttemptFailed")
                    Return
                End If
                ' After a successful login, a Connection monitor filtered by the device's Id is
                ' queued under the id $#OAICONNS-<short name>. A later _MS request for the same
                ' single device builds the same monitor id.
                SendOAI(Session, "loginAttemptOK")

                'monitor the devices
                Queue.EnqueuePacket(UCDatabase.StringToPacket("<Packet><Command>Monitor</Command><Entity>Connection</Entity><MonitorId>$#OAICONNS-" & System.Security.SecurityElement.Escape(sDnShortName) & "</MonitorId>" &
                                                   "<Filter><DeviceId>" & eDevice.Id & "</DeviceId></Filter>" &
                                                   "<Fields><All/><Call><All/></Call></Fields></Packet>"), Session, Nothing)

            Case "_MS" 'Make Subscription - CallId,_MS,<CallId>,<monitorDevices>
                Dim sCallId As String = itParam(sText, 3, False)
                ' Val followed by concatenation normalises the subscription type: "05" becomes
                ' "5", and both "" and "abc" become "0". Text that is not a number therefore takes
                ' the call-monitoring case.
                Dim sMonitorDevices As String = Val(itParam(sText, 4, False)) & ""
                Dim pDevices As dbPacket, sFilter As String  'Devices (shortname) or classtype to monitor
                Dim sDevices As String, sFields As String   'Device REquest for subpacket

                Select Case sMonitorDevices
                    Case "0"  'Calls - monitor connections
                        Dim eCall As dbEntity = gDefCall.GetEntity(sCallId)
                        If eCall Is Nothing Then
                            SendOAI(Session, "CF,_MS," & sParam0 & ",8,0000") 'No appearance 
                            Return
                        Else
                            ' One new monitor id is shared by both monitors: $#OAICONNC- watches
                            ' the call itself and $#OAICONNX- watches its connections. The
                            ' connection monitor also asks for initial values.
                            Dim sMonitorId As String = NextMonitorId()
                            Queue.EnqueuePacket(UCDatabase.StringToPacket("<Packet><Command>Monitor</Command><Entity>Call</Entity><MonitorId>$#OAICONNC-" & sMonitorId & "</MonitorId>" &
                                                               "<Filter><Id>" & System.Security.SecurityElement.Escape(sCallId) & "</Id></Filter>" &
                                                               "<Fields><Id/></Fields></Packet>"), Session, Nothing)
                            'pro-actively monitor connections for the new call
                            Queue.EnqueuePacket(UCDatabase.StringToPacket("<Packet><Command>Monitor</Command><Entity>Connection</Entity><MonitorId>$#OAICONNX-" & sMonitorId & "</MonitorId><InitialValues/>" &
                                                               "<Filter><CallId>" & System.Security.SecurityElement.Escape(sCallId) & "</CallId></Filter>" &
                                                               "<Fields><All/><Call><All/></Call></Fields></Packet>"), Session, Nothing)

                            ' The success reply carries the new monitor id and the call id, so the
                            ' client can relate later events to this subscription.
                            SendOAI(Session, "CF,_MS," & sParam0 & ",0,1," & sMonitorId & "," & sCallId & ",A:00FC,C:FFFE,F:00F0")

                            Return
                        End If

                    ' Types 1, 5 and 7 target one device by short name. Types 3/6 and 4/10 select
                    ' every DE or DT device for the reply list, and set sDevices to "ALL". Types 5
                    ' and 6 also trigger the per-device status lines further down.
                    Case "1", "5"  'device - shortname,device
                        sFilter = "ShortName=" & sCallId
                        sDevices = sCallId
                    Case "3", "6" 'All DE
                        sFilter = "ClassType=DE"
                        sDevices = "ALL"
                    Case "4", "10" 'All DT
                        sFilter = "ClassType=DT"
                        sDevices = "ALL"
                    Case "7" 'call park
                        sFilter = "ShortName=" & sCallId
                        sDevices = sCallId
                    Case "11" 'speed dial lists
                        SendOAI(Session, "CF,_MS," & sParam0 & ",0,1,0001,1:,S:00F8")
                        Return
                    Case "9" 'speed dialer
                        SendOAI(Session, "CF,_MS," & sParam0 & ",0,0000,A:00FC,C:FFFC,F:00F0")
                        Return
                    Case "0" 'Not very helpful
                        SendOAI(Session, "CF,???," & sParam0 & "," & sText)
                        Return
                    Case Else
                        SendOAI(Session, "CF,???," & sParam0 & "," & sText)
                        Return
                End Select

                Dim fDevice As New dbFilter(sFilter)
                ' Reads Id, ShortName, Name and State for the matching devices from the cache,
                ' sorted by ShortName.
                pDevices = gDefDevice.Cache.GetEntities(fDevice, "Id,ShortName,Name,State", "ShortName", 1, 1000)
                ' An empty result is answered with code 9 and nothing is monitored.
                If pDevices.Count = 0 Then 'No matches - shouldn't ever be the case
                    SendOAI(Session, "CF,_MS," & sParam0 & ",9,0000") 'No appearance 
                    Return
                End If
                ' The count is zero-padded to four digits: 7 gives "0007", 12 gives "0012"; Right
                ' keeps only the last four, so 12345 would give "2345".
                sFields = "CF,_MS," & sParam0 & ",0," & Right("000" & pDevices.Count, 4) & ","
                fDevice = New dbFilter

                For Each pDevice As dbPacket In pDevices.SubPackets
                    ' Each device adds two fields: its short name with every letter L removed,
                    ' then the full short name. For example, "L201" adds "201,L201,". Every device
                    ' Id is also collected into the monitor filter.
                    sFields &= Replace(pDevice.Value("ShortName", Nothing), "L", "") & "," & pDevice.Value("ShortName", Nothing) & ","
                    fDevice.AppendValues("DeviceId=" & pDevice.Id)
                Next

                ' For "ALL" requests, the collected ids are replaced by an All filter, so the
                ' monitors cover every device and not only the listed ones. If no id was
                ' collected, a single fixed DeviceId keeps the filter from being empty.
                If sDevices = "ALL" Then
                    fDevice = New dbFilter("All")
                ElseIf fDevice.Count = 0 Then
                    fDevice.AppendValues("DeviceId=eeeeeeee-eeee-eeee-eeee-eeeeeeeeeeee")
                End If

                ' The subscription reply is sent before the monitors are queued.
                SendOAI(Session, sFields & "A:00FC,C:FFFE,F:01F9")

                ' Types 5 and 6 follow the reply with DND, FW, OL and FE lines for each device,
                ' then a closing RD line.
                If sMonitorDevices = "5" Or sMonitorDevices = "6" Then
                    For Each pDevice As dbPacket In pDevices.SubPackets
                        SendOAI(Session, "DND,1," & pDevice.Value("ShortName", Nothing) & "," & pDevice.Value("ShortName", Nothing) & ",,")
                        SendOAI(Session, "FW,1," & pDevice.Value("ShortName", Nothing) & "," & pDevice.Value("ShortName", Nothing) & ",,,N")
                        SendOAI(Session, "OL," & "1," & pDevice.Value("ShortName", Nothing) & "," & pDevice.Value("ShortName", Nothing) & ",0")
                        SendOAI(Session, "FE," & "1," & pDevice.Value("ShortName", Nothing) & "," & pDevice.Value("ShortName", Nothing) & ",101D808")
                    Next
                    SendOAI(Session, "RD,1,")
                End If

                ' Both monitors take their id suffix from sDevices. Every DE or DT request
                ' therefore uses $#OAICONNS-ALL and $#OAIDEVSX-ALL, while a single-device request
                ' uses its short name.
                Queue.EnqueuePacket(UCDatabase.StringToPacket("<Packet><Command>Monitor</Command><Entity>Connection</Entity><MonitorId>$#OAICONNS-" & System.Security.SecurityElement.Escape(sDevices) & "</MonitorId>" &
                                                   fDevice.OuterXml &
                                                   "<Fields><All/><Call><All/></Call></Fields></Packet>"), Session, Nothing)
                Queue.EnqueuePacket(UCDatabase.StringToPacket("<Packet><Command>Monitor</Command><Entity>Device</Entity><MonitorId>$#OAIDEVSX-" & System.Security.SecurityElement.Escape(sDevices) & "</MonitorId>" &
                                                   fDevice.OuterXml &
                                                   "<Fields><Shortname/><State/></Fields></Packet>"), Session, Nothing)
            ' The presence commands _MP, _SP, _SD and _NO are only acknowledged with a fixed
            ' success reply; nothing else is done.
            Case "_MP" 'Make Presence - TrackingId,_MP,UserId
                SendOAI(Session, "CF,_MP," & sParam0 & ",0")
            Case "_SP" 'Set Presence - TransId,_SP,UserId,Presence
                SendOAI(Session, "CF,_SP," & sParam0 & ",0,0")
            Case "_SD" 'Presence Defaults - TrackingId,_SD,device,presence,name
                SendOAI(Session, "CF,_SD," & sParam0 & ",0")
            Case "_NO" 'Presence Defaults - TrackingId,_SD,device
                SendOAI(Session, "CF,_NO," & sParam0 & ",0")
            Case "RR"
                ' The status reply embeds the current time and date, formatted as HH:mm,MMddyy.
                SendOAI(Session, "RS,1," & Format(Now, "HH:mm,MMddyy") & ",V10.20,V5.0.4.63,3,1,1,3,1")
            Case "_QH" 'no input needed
                SendOAI(Session, "CF,_QH," & sParam0 & ",0,0")
            Case "_QL"
                Dim n As Integer
                Dim sr As New System.Text.StringBuilder
                ' Field 4 selects the list. With "2", every DT device is listed. With "10", a
                ' single DO-NOT-DISTURB entry is returned. Any other value is answered with a
                ' count of 0000 and an empty list.
                Select Case itParam(sText, 4, False)
                    Case "2" 'SubGroup Lists - TrackingId,_QL,device,2
                        For Each ePacket As dbPacket In gDefDevice.ProcessGet(New QueueMessage("<Packet><Filter><ClassType>DT</ClassType></Filter><Fields><ShortName/><Name/></Fields><Sort><ShortName/></Sort></Packet>")).Packet("Entities", False).SubPackets
                            sr.Append(ePacket.Value("ShortName", Nothing) & ",")
                            ' Names are wrapped in pipe characters, so any pipe inside a name is
                            ' changed to "!" to keep the wrapping unambiguous. The name is written
                            ' twice per entry.
                            sr.Append("|" & Replace(ePacket.Value("Name", Nothing), "|", "!") & "|,")
                            sr.Append("|" & Replace(ePacket.Value("Name", Nothing), "|", "!") & "|,")
                            n += 1
                        Next
                    Case "10"
                        sr.Append("1,")
                        sr.Append(",|DO-NOT-DISTURB|,")
                        n = 1
                End Select
                ' n counts the entries added. It is padded to four digits the same way as in _MS.
                SendOAI(Session, "CF,_QL," & sParam0 & "," & itParam(sText, 4, False) & ",0,1," & Right("000" & n, 4) & "," & sr.ToString)
            Case "_QX" 'Query Extended - TrackingId,_QX,0,device,feature
                ' Field 5 is read as hex, so "103" gives 259 (256 + 2 + 1), which sets all three
                ' flag bits tested below. Hex(nFlags) later echoes "103" back.
                Dim nFlags As Integer = Val("&h" & itParam(sText, 5, False))
                Dim sCType As String
                ' Field 4 maps to a device class type: 1 to DE, 2 to DT, 3 to DG and 17 to DA.
                ' Type 10 gets a fixed DO-NOT-DISTURB answer. Any other type gets a reply with an
                ' empty list.
                Select Case itParam(sText, 4, False)
                    Case "1"
                        sCType = "DE"
                    Case "2"
                        sCType = "DT"
                    Case "3"
                        sCType = "DG"
                    Case "17"
                        sCType = "DA"
                    Case "10"
                        SendOAI(Session, "CF,_QX," & sParam0 & ",0,10,0,1,1,1,1,|DO-NOT-DISTURB|")
                        Return
                    Case Else
                        SendOAI(Session, "CF,_QX," & sParam0 & ",0," & itParam(sText, 4, False) & "," & Hex(nFlags) & ",1,0")
                        Return
                End Select
                Dim pResp As Response = gDefDevice.ProcessGet(New QueueMessage("<Packet><Filter><ClassType>" & sCType & "</ClassType></Filter><Fields><ShortName/><Name/></Fields><Sort><ShortName/></Sort></Packet>"))
                Dim c As Integer
                Dim sr As New System.Text.StringBuilder
                For Each ePacket As dbPacket In pResp.Packet("Entities", False).SubPackets
                    sr.Append("" & ePacket.Value("ShortName", Nothing) & ",")
                    ' Bits 1 and 2 each append the pipe-wrapped name, so with both set the name
                    ' appears twice. Bit 256 appends a "0" field.
                    If (nFlags And 1) Then sr.Append("|" & Replace(ePacket.Value("Name", Nothing), "|", "!") & "|,")
                    If (nFlags And 2) Then sr.Append("|" & Replace(ePacket.Value("Name", Nothing), "|", "!") & "|,")
                    If (nFlags And 256) Then sr.Append("0,")
                    c += 1
                Next
                ' c counts the listed devices and is padded to four digits before the entries.
                SendOAI(Session, "CF,_QX," & sParam0 & ",0," & itParam(sText, 4, False) & "," & Hex(nFlags) & ",1," & Right("000" & c, 4) & "," & sr.ToString)
                Return
            Case "_QXLK" 'Query Extended Loop Keys - TrackingId,_QXLK,device
                SendOAI(Session, "CF,_QXLK," & sParam0 & ",2,0,1,3,1,0")
            Case "_QI" 'Query Information - TrackingId,_QI,device
                Dim sDevice As String = itParam(sText, 3, False)
                ' The device is looked up in the cache by short name. An unknown device gets code
                ' 9.
                Dim eDevice As dbEntity = gDefDevice.Cache.GetItem(New dbFilter("ShortName=" & sDevice))
                If eDevice Is Nothing Then
                    SendOAI(Session, "CF,_QI," & sParam0 & ",9") 'Invalid appearance
                    Return
                End If
                Dim sType As String = "1"
                ' The type code is 2 for DG and 3 for DT; every other class type reports 1.
                If eDevice("ClassType", Nothing) = "DG" Then sType = "2"
                If eDevice("ClassType", Nothing) = "DT" Then sType = "3"
                SendOAI(Session, "CF,_QI," & sParam0 & ",0," & sDevice & "," & sType & ",0,|" & Replace(eDevice("Name", Nothing), "|", "!") & "|,|" & Replace(eDevice("Name", Nothing), "|", "!") & "|,0,0,0,0,0,0")
            Case "_AC" 'Answer Call - TrackingId,_AC,device,connection
                ' The connection id comes from itConnection, given fields 3 and 4. It is escaped
                ' with SecurityElement.Escape so that XML-special characters in client text cannot
                ' alter the queued command packet.
                sConnection = itConnection(itParam(sText, 3, False), itParam(sText, 4, False))
                Queue.QuickCommand("Answer", "<Entity>Connection</Entity><Id>" & System.Security.SecurityElement.Escape(sConnection) & "</Id>", Session.m_qiCommand, Nothing)
            ' _CC and _CX are both handled as a hangup of the given connection.
            Case "_CC", "_CX" 'Available - TrackingId,_CA,connection
                sConnection = itConnection(itParam(sText, 3, False), itParam(sText, 4, False))
                Queue.QuickCommand("Hangup", "<Entity>Connection</Entity><Id>" & System.Security.SecurityElement.Escape(sConnection) & "</Id>", Session.m_qiCommand, Nothing)
            Case "_HC" 'Hold Call - TrackingId,_HC,Device,Connection
                sConnection = itConnection(itParam(sText, 3, False), itParam(sText, 4, False))
                Queue.QuickCommand("Hold", "<Entity>Connection</Entity><Id>" & System.Security.SecurityElement.Escape(sConnection) & "</Id>", Session.m_qiCommand, Nothing)
            Case "_MC" 'Make Call - TrackingId,_MC,Device
                Dim sDevice As String = itParam(sText, 3, False)
                Dim eDevice As dbEntity = gDefDevice.Cache.GetItem(New dbFilter("ShortName=" & sDevice))
                If eDevice Is Nothing Then
                    SendOAI(Session, "CF,_MC," & sParam0 & ",9") 'Invalid appearance
                    Return
                End If
                ' A fresh connection id is generated before the call exists. It is returned to the
                ' client in the CF reply and passed to MakeCall as NewConnectionId, so both sides
                ' use the same id. Field 4 is the destination.
                Dim sNewConnectionId As String = Common.GetGuid(False)
                SendOAI(Session, "CF,_MC," & sParam0 & ",0," & sNewConnectionId & "," & sDevice)
                Queue.QuickCommand("MakeCall", "<Entity>Device</Entity><Id>" & eDevice.Id & "</Id><NewConnectionId>" & sNewConnectionId & "</NewConnectionId>" &
                             "<Destination>" & System.Security.SecurityElement.Escape(itParam(sText, 4, False)) & "</Destination>", Session.m_qiCommand, Nothing)
            Case "_RV" 'Unhold - TrackingId,_RV,Device,Connection
                sConnection = itConnection(itParam(sText, 3, False), itParam(sText, 4, False))
                Queue.QuickCommand("Unhold", "<Entity>Connection</Entity><Id>" & System.Security.SecurityElement.Escape(sConnection) & "</Id>", Session.m_qiCommand, Nothing)
            Case "_DF" 'Blind Transfer (deflect) - TrackingId,_DF,Device,Connection,Destination
                sConnection = itConnection(itParam(sText, 3, False), itParam(sText, 4, False))
                ' Deflect and TransferBlind both take field 5 as the destination. _TR instead
                ' passes field 5 as the consultation connection to TransferComplete.
                Queue.QuickCommand("Deflect", "<Entity>Connection</Entity><Id>" & System.Security.SecurityElement.Escape(sConnection) & "</Id>" &
                            "<Destination>" & System.Security.SecurityElement.Escape(itParam(sText, 5, False)) & "</Destination>", Session.m_qiCommand, Nothing)
            Case "_TO" 'Blind Transfer (deflect) - TrackingId,_TO,Device,Connection,Destination
                sConnection = itConnection(itParam(sText, 3, False), itParam(sText, 4, False))
                Queue.QuickCommand("TransferBlind", "<Entity>Connection</Entity><Id>" & System.Security.SecurityElement.Escape(sConnection) & "</Id>" &
                 "<Destination>" & System.Security.SecurityElement.Escape(itParam(sText, 5, False)) & "</Destination>", Session.m_qiCommand, Nothing)
            Case "_TR" 'Transfer - TrackingId,_TR,Device,Connection,Consultation Device
                sConnection = itConnection(itParam(sText, 3, False), itParam(sText, 4, False))
                Queue.QuickCommand("TransferComplete", "<Entity>Connection</Entity><Id>" & System.Security.SecurityElement.Escape(sConnection) & "</Id>" &
                             "<ConsultId>" & System.Security.SecurityElement.Escape(itParam(sText, 5, False)) & "</ConsultId>", Session.m_qiCommand, Nothing)
            Case "_QN" 'Query Number of Sub-Nodes - TrackingId,_QN,Device
                ' _QN, _QM and _QF get fixed replies that do not depend on the device field.
                SendOAI(Session, "CF,_QN," & sParam0 & ",0,1,1,|Node 1|")
            Case "_QM" 'Query Number Of Mail Messages - TrackingId,_QM,Device
                SendOAI(Session, "CF,_QM," & sParam0 & ",0,0")
            Case "_QF" 'Query Number Of Faxes - TrackingId,_QF,Device
                SendOAI(Session, "CF,_QF," & sParam0 & ",0,N")
            ' Visual Basic strings have no escape sequences, so this matches the literal text
            ' backslash-zero three times. Such a command gets no reply.
            Case "\0\0\0"
                'Ignore for now
            Case Else
                ' A command field that matches nothing else but whose text starts with "RR" gets
                ' the same status reply as RR. Everything else is echoed back under the command
                ' code "???".
                If Left(sText, 2) = "RR" Then
                    SendOAI(Session, "RS,1," & Format(Now, "HH:mm,MMddyy") & ",V10.20,V5.0.4.63,3,1,1,3,1")
                Else
                    SendOAI(Session, "CF,???," & sParam0 & "," & sText)
                End If
        End Select
        ' Exit Sub keeps a normal run from falling into the handler.
        Exit Sub

ErrorHandler:
        DealErrorSvr(Err.Description & "  @  TextCommands.ProcessOAI")
        ' Resume Next continues after the failing statement, so the remaining sends and queued
        ' commands in the same branch still run after an error is logged.
        Resume Next
    End Sub

End Module
