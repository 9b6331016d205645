Imports UCClient

Module Sip
    ''' <summary>
    ''' Per-connection memory shared by every ConnectionEvent call. The key "conn" plus the
    ''' connection id holds the last upper-cased state, and "tel" plus the id holds "caller#called".
    ''' For example, connection 42 ringing from 100 to 200 stores conn42=RINGING and tel42=100#200.
    ''' Reads and writes happen under SyncLock on this object, and a Remove event blanks both keys.
    ''' </summary>
    Public xLastState As dbPacket = New dbPacket("LastState")
    ''' <summary>
    ''' Holds the client's own DeviceObject value under the key "Dev" plus the device number,
    ''' recorded at MONITORSTART. GetDeviceContext and GetDeviceContextExtended echo it back
    ''' unchanged, so events name a monitored device exactly as the client did.
    ''' </summary>
    Public xDeviceContext As New dbPacket
    ''' <summary>
    ''' Suffix added to tel: URIs for devices found by ShortName when gI164 is off. For example,
    ''' device 100 becomes "tel:100;phone-context=enterprise".
    ''' </summary>
    Public gPBXContext As String = ";phone-context=enterprise"

    ''' <summary>
    ''' Parses one CSTA request string into a dbPacket and dispatches on its root name, either
    ''' answering directly or forwarding to a sip* helper. It returns the XML reply to send. An
    ''' empty or invalid message, or an unrecognised request name, returns "" because sCommand keeps
    ''' its initial value.
    ''' </summary>
    Public Function ProcessSipMessage(sMessage As String, ocsSess As ocsSession) As String

        ' Every error is passed to DealError and execution resumes at the next statement. A
        ' failing step therefore leaves its variables unchanged, and the method carries on to
        ' return whatever sCommand holds.
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.ProcessMessage") : Resume Next
L1:
        Dim eDevice As Entity
        Dim sDest, sDevice As String
        Dim sCommand As String = ""

        If Len(sMessage) = 0 Then Return ""

        Dim xMessage As dbPacket = UCDatabase.StringToPacket(sMessage)
        If Not xMessage.Valid() Then Return ""

        ' Matching uses the upper-cased name, so "MonitorStart" and "MONITORSTART" reach the same
        ' branch.
        Select Case UCase(xMessage.Name)
            Case "REQUESTSYSTEMSTATUS"
                sCommand = "<RequestSystemStatusResponse xmlns='http://www.ecma-international.org/standards/ecma-323/csta/ed3'><systemStatus>normal</systemStatus></RequestSystemStatusResponse>"

            Case "GETCSTAFEATURES"
                ' The device number is taken from the private data and looked up by ShortName. The
                ' lookup's first entity decides which feature list is advertised.
                sDevice = GetTel(CStr(xMessage.Value("extensions\privateData\private")), False)
                Dim xDevices = scSession.dbGet("DEVICE", New dbFilter("ShortName", sDevice))
                ' An analog device gets a list without holdCall and retrieveCall. Any other device
                ' gets the fuller list only when the lookup found a record, meaning a non-empty
                ' Id. Otherwise the reply is a serviceNotSupported error.
                If IsTrue(CStr(xDevices.FirstEntity.Value("Analog"))) Then
                    sCommand = "<GetCSTAFeaturesResponse xmlns='http://www.ecma-international.org/standards/ecma-323/csta/ed3'>" &
                               "<supportedServices>" &
                               "<systemStatServList><requestSystemStatus /></systemStatServList>" &
                               "<monitoringServList><monitorStart /><monitorStop /></monitoringServList>" &
                               "<snapshotServList><snapshotDevice /></snapshotServList>" &
                               "<callControlServList><answerCall /><clearConnection /><consultationCall /><deflectCall /><makeCall /><singleStepTransfer /><transferCall /></callControlServList>" &
                               "<callAssociatedServList><generateDigits /></callAssociatedServList>" &
                               "<logicalServList><getDoNotDisturb /><getForwarding /><setDoNotDisturb /><setForwarding /></logicalServList>" &
                               "<callAssociatedEvtsList><serviceCompletionFailure /></callAssociatedEvtsList>" &
                               "</supportedServices>" &
                               "<supportedEvents>" &
                               "<callControlEvtsList><conferenced /><connectionCleared /><delivered /><diverted /><established /><failed /><held /><originated /><retrieved /><transferred /></callControlEvtsList>" &
                               "<logicalEvtsList><doNotDisturb /><forwarding /></logicalEvtsList>" &
                               "</supportedEvents>" &
                               "</GetCSTAFeaturesResponse>"
                Else
                    If Len(xDevices.FirstEntity.Id) > 0 Then
                        sCommand = "<GetCSTAFeaturesResponse xmlns='http://www.ecma-international.org/standards/ecma-323/csta/ed3'>" &
                                   "<supportedServices>" &
                                   "<systemStatServList><requestSystemStatus /></systemStatServList>" &
                                   "<monitoringServList><monitorStart /><monitorStop /></monitoringServList>" &
                                   "<snapshotServList><snapshotDevice /></snapshotServList>" &
                                   "<callControlServList><answerCall /><clearConnection /><consultationCall /><deflectCall /><holdCall /><makeCall /><retrieveCall /><singleStepTransfer /><transferCall /></callControlServList>" &
                                   "<callAssociatedServList><generateDigits /></callAssociatedServList>" &
                                   "<logicalServList><getDoNotDisturb /><getForwarding /><setDoNotDisturb /><setForwarding /></logicalServList>" &
                                   "<callAssociatedEvtsList><serviceCompletionFailure /></callAssociatedEvtsList>" &
                                   "</supportedServices>" &
                                   "<supportedEvents>" &
                                   "<callControlEvtsList><conferenced /><connectionCleared /><delivered /><diverted /><established /><failed /><held /><originated /><retrieved /><transferred /></callControlEvtsList>" &
                                   "<logicalEvtsList><doNotDisturb /><forwarding /></logicalEvtsList>" &
                                   "</supportedEvents>" &
                                   "</GetCSTAFeaturesResponse>"
                    Else
                        sCommand = "<CSTAErrorCode xmlns=""http://www.ecma-international.org/standards/ecma-323/csta/ed3""><operation>serviceNotSupported</operation></CSTAErrorCode>"
                    End If
                End If
                ' With gNoForward set, setForwarding is removed from whichever feature list was
                ' chosen. The error reply contains no such element and is left as it is.
                If gNoForward Then sCommand = Replace(sCommand, "<setForwarding />", "")

            Case "MONITORSTART"
                ' The client's original DeviceObject is remembered so that later events quote it
                ' verbatim, through GetDeviceContext.
                sDevice = GetTel(xMessage, "MonitorObject\DeviceObject", False)
                xDeviceContext.Value("Dev" & sDevice) = xMessage.Value("MonitorObject\DeviceObject")
                ' ocsSess.Devices is a comma-separated list. Any existing entry is removed before
                ' the device is appended, so it is not listed twice. For example, ",100,200," with
                ' device 100 becomes ",200," and then ",200,100,".
                ocsSess.Devices = Replace(ocsSess.Devices, "," & sDevice & ",", ",") & sDevice & ","
                sCommand = sipMonitorStart(sDevice)
                SendText("Monitor start: " & sDevice)

            Case "MONITORSTOP"
                ' The cross-reference id has the form "OCG-" plus the device number, as built by
                ' sipMonitorStart. Removing the prefix gives the number for the device list, for
                ' example "OCG-100" gives "100". The prefix is added back to end the backend
                ' monitor.
                sDevice = Replace(GetTel(xMessage, "monitorCrossRefID", True), "OCG-", "")
                ocsSess.Devices = Replace(ocsSess.Devices, "," & sDevice & ",", ",")
                SendText("Monitor stop: " & sDevice)
                sCommand = sipMonitorStop("OCG-" & sDevice)

            Case "SETFORWARDING"
                ' This empty acknowledgement is preset. It stays the reply when the device is
                ' unknown, and when forwarding is switched off while the stored ForwardState is
                ' empty or already OFF.
                sCommand = "<SetForwardingResponse xmlns='http://www.ecma-international.org/standards/ecma-323/csta/ed3' />"
                sDevice = GetTel(xMessage, "device", False)
                sDest = GetTel(xMessage, "forwardDN", True)
                ' The destination is normalised against the location of the forwarding device
                ' before it is tested for emptiness.
                sDest = CleanTelExtended(sDest, sDevice)
                eDevice = GetDevice(sDevice)
                If eDevice IsNot Nothing Then
                    If Len(sDest) = 0 Then
                        ' An empty destination means forwarding is cancelled. The client is told
                        ' forwardStatus false straight away, before any backend command is sent.
                        RaiseAsyncEvent(sDevice, UCDatabase.StringToPacket("<ForwardingEvent xmlns='http://www.ecma-international.org/standards/ecma-323/csta/ed3'>" &
                                                                       "<monitorCrossRefID>OCG-" & sDevice & "</monitorCrossRefID>" &
                                                                       "<device><deviceIdentifier>" & GetDeviceContext(sDevice) & "</deviceIdentifier></device>" &
                                                                       "<forwardingType>forwardImmediate</forwardingType>" &
                                                                       "<forwardStatus>false</forwardStatus>" &
                                                                       "</ForwardingEvent>"))
                        ' The backend Forward OFF command is sent only when the device currently
                        ' has a stored ForwardState other than OFF. Since And evaluates both
                        ' sides, both lookups always run.
                        If Len(eDevice.Value("ForwardState")) > 0 And UCase(eDevice.Value("ForwardState", "OFF").ToString) <> "OFF" Then
                            sCommand = sipFeature(sDevice, "Forward", "OFF")
                        End If
                    Else
                        ' The event reports the raw forwardDN from the request in forwardTo. The
                        ' backend instead receives the cleaned number in sDest.
                        RaiseAsyncEvent(sDevice, UCDatabase.StringToPacket("<ForwardingEvent xmlns='http://www.ecma-international.org/standards/ecma-323/csta/ed3'>" &
                                                                           "<monitorCrossRefID>OCG-" & sDevice & "</monitorCrossRefID>" &
                                                                           "<device><deviceIdentifier>" & GetDeviceContext(sDevice) & "</deviceIdentifier></device>" &
                                                                           "<forwardingType>forwardImmediate</forwardingType>" &
                                                                           "<forwardStatus>true</forwardStatus>" &
                                                                           "<forwardTo>" & GetTel(xMessage, "forwardDN", True) & "</forwardTo>" &
                                                                           "</ForwardingEvent>"))
                        ' sipFeature returns "OK" here, which the closing step turns into a
                        ' generic response named after the request. With gNoForward it returns
                        ' "OK" without sending anything.
                        sCommand = sipFeature(sDevice, "Forward", sDest)
                    End If
                End If

            Case "MAKECALL"
                sDevice = GetTel(xMessage, "callingDevice", False)
                sDest = GetTel(xMessage, "calledDirectoryNumber", True)
                ' The dialled number is normalised against the calling device's location. For
                ' example, with country code 31 and trunk prefix 0, "+31201234567;x" can become
                ' "0201234567", depending on gMaxExtLength.
                sDest = CleanTelExtended(sDest, sDevice) '<-- CSTA says we can skip this
                sCommand = sipMakeCall(sDevice, sDest)

            Case "ALTERNATECALL"
                ' GetConnection extracts the backend connection ids for the held call and the
                ' active call. sipAlternate then holds the active call and resumes the held one.
                sCommand = sipAlternate(GetConnection(xMessage, "heldCall"), GetConnection(xMessage, "activeCall"))
            Case "ANSWERCALL"
                sCommand = sipAnswer(GetConnection(xMessage, "callToBeAnswered"))
            Case "CONNECTIONCLEARED"
                ' With gDisableHold this request is acknowledged without sending a hangup to the
                ' backend.
                If gDisableHold Then
                    sCommand = "OK"
                Else
                    sCommand = sipHangup(GetConnection(xMessage, "connectionToBeCleared"))
                End If
            Case "CONSULTATIONCALL"
                sCommand = sipConsult(GetConnection(xMessage, "existingCall"), GetTel(xMessage, "consultedDevice", True))
            Case "DEFLECTCALL"
                sCommand = sipDeflect(GetConnection(xMessage, "calltoBeDiverted"), GetTel(xMessage, "newDestination", True))
            Case "GENERATEDIGITS"
                sCommand = sipSendDtmf(GetConnection(xMessage, "connectionToSendDigits"), GetTel(xMessage, "charactersToSend", True))
            Case "CLEARCONNECTION"
                ' The hangup is sent first. A ConnectionClearedEvent is then built and raised at
                ' once from the request's own callID and deviceID, instead of waiting for a
                ' backend update.
                sCommand = sipHangup(GetConnection(xMessage, "connectionToBeCleared"))

                Dim xReply As New dbPacket
                ' Only the digits of the deviceID are kept. They are used both to look up the
                ' device context and to form the "OCG-" cross-reference id, matching the form
                ' sipMonitorStart uses.
                Dim sId = DigitsOnly(CStr(xMessage.Value("connectionToBeCleared\deviceID")), False)
                xReply = New dbPacket("ConnectionClearedEvent")
                xReply.Value("droppedConnection\callID") = xMessage.Value("connectionToBeCleared\callID")
                xReply.Value("droppedConnection\deviceID", True) = GetDeviceContext(sId)
                xReply.Value("releasingDevice\deviceIdentifier", True) = GetDeviceContext(sId)
                xReply.Value("localConnectionInfo") = "null"
                xReply.Value("cause") = "normalClearing"
                xReply.Attribute("xmlns") = "http://www.ecma-international.org/standards/ecma-323/csta/ed3"
                xReply.Value("monitorCrossRefID") = "OCG-" & sId
                RaiseConnEvent(sId, xReply)

            Case "HOLDCALL"
                ' With gDisableHold the request is acknowledged as "OK" and no Hold command
                ' reaches the backend.
                If gDisableHold Then
                    sCommand = "OK"
                Else
                    sCommand = sipHold(GetConnection(xMessage, "callToBeHeld"))
                End If
            Case "RECONNECTCALL"
                sCommand = sipReconnect(GetConnection(xMessage, "heldCall"), GetConnection(xMessage, "activeCall"))
            Case "RETRIEVECALL"
                sCommand = sipRetrieve(GetConnection(xMessage, "callToBeRetrieved"))
            Case "SINGLESTEPTRANSFERCALL"
                sDest = GetTel(xMessage, "transferredTo", True)
                ' With an empty extension, CleanTelExtended only cuts off ";" parameters. For
                ' example, "0201234567;party" becomes "0201234567", and no country-code rewriting
                ' happens.
                sDest = CleanTelExtended(sDest, "") '<-- CSTA says we can skip this
                sCommand = sipTransferBlind(GetConnection(xMessage, "activeCall"), sDest)
            Case "TRANSFERCALL"
                sCommand = sipTransfer(GetConnection(xMessage, "heldCall"), GetConnection(xMessage, "activeCall"))
        End Select


        ' A helper's "OK" becomes an empty response element named after the request. For example,
        ' a request named AnswerCall gets "<AnswerCallResponse ...></AnswerCallResponse>". Any
        ' other value is returned unchanged.
        If sCommand = "OK" Then sCommand = "<" & xMessage.Name & "Response  xmlns='http://www.ecma-international.org/standards/ecma-323/csta/ed3'></" & xMessage.Name & "Response>"
        Return sCommand
    End Function

    ''' <summary>
    ''' Starts a backend monitor on CONNECTION records whose DeviceId matches the device, with all
    ''' connection and call fields and initial values. The monitor id is "OCG-" plus the device
    ''' number, and it comes back as MonitorId in the packets ConnectionEvent handles. An unknown
    ''' device yields an objectNotKnown error and no monitor.
    ''' </summary>
    Public Function sipMonitorStart(sDevice As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.sipMonitorStart") : Resume Next
L1:
        Dim sMonitor As String = "OCG-" & sDevice
        Dim eDevice As Entity = GetDevice(sDevice)
        If eDevice Is Nothing Then Return "<CSTAErrorCode xmlns=""http://www.ecma-international.org/standards/ecma-323/csta/ed3""><operation>objectNotKnown</operation></CSTAErrorCode>"

        scSession.dbMonitor("CONNECTION", sMonitor, New dbFilter("DeviceId", eDevice.Id), Nothing, New dbFields("All,Call\All"), New dbOptions("InitialValues"))
        ListAdd("Device: " & eDevice.DebugOutput(""), Nothing, False)
        Return "<MonitorStartResponse xmlns='http://www.ecma-international.org/standards/ecma-323/csta/ed3'><monitorCrossRefID>" & sMonitor & "</monitorCrossRefID></MonitorStartResponse>"
    End Function

    ''' <summary>
    ''' Ends the backend monitor with the given id, which already includes the "OCG-" prefix, and
    ''' echoes that id in the response.
    ''' </summary>
    Public Function sipMonitorStop(sMonitorId As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.sipMonitorStop") : Resume Next
L1:
        scSession.dbMonitorEnd(sMonitorId)
        Return "<MonitorStopResponse xmlns='http://www.ecma-international.org/standards/ecma-323/csta/ed3'><monitorCrossRefID>" & sMonitorId & "</monitorCrossRefID></MonitorStopResponse>"
    End Function

    ''' <summary>
    ''' Asks the backend to dial from the device under a freshly generated id passed as
    ''' NewConnectionId. The same id is then the callID in both the response and the
    ''' OriginatedEvent. The id is generated before the device check. An unknown device returns "",
    ''' with no command and no event.
    ''' </summary>
    Public Function sipMakeCall(sDevice As String, sDest As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.sipMakeCall") : Resume Next
L1:
        Dim eDevice As Entity = GetDevice(sDevice)
        Dim nId As String = GetGuid(False)
        If eDevice Is Nothing Then Return ""

        Dim xValues As New dbValues("Id=" & eDevice.Id & ",NewConnectionId=" & nId)
        xValues.Add("Destination", sDest)
        scSession.dbCommand("DEVICE", "MakeCall", xValues, "IGNORE")

        Dim xPacket = New dbPacket
        xPacket = New dbPacket("OriginatedEvent")
        xPacket.Value("originatedConnection\callID") = nId
        xPacket.Value("originatedConnection\deviceID", True) = GetDeviceContext(sDevice)
        xPacket.Value("callingDevice\deviceIdentifier", True) = GetDeviceContext(sDevice)
        ' The called party is left empty in this early OriginatedEvent.
        xPacket.Value("calledDevice\deviceIdentifier", True) = ""
        xPacket.Value("localConnectionInfo") = "connected"
        xPacket.Value("cause") = "normal"
        xPacket.Attribute("xmlns") = "http://www.ecma-international.org/standards/ecma-323/csta/ed3"
        xPacket.Value("monitorCrossRefID") = "OCG-" & sDevice
        ' The OriginatedEvent is handed to a pool thread through MakeCall2 instead of being raised
        ' on the calling thread while the response is still being built.
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf MakeCall2, xPacket)

        Return "<MakeCallResponse  xmlns='http://www.ecma-international.org/standards/ecma-323/csta/ed3'><callingDevice><callID>" & nId & "</callID><deviceID>" & GetDeviceContext(sDevice) & "</deviceID></callingDevice></MakeCallResponse>"
    End Function

    ''' <summary>
    ''' Pool-thread callback for sipMakeCall. The device number comes from the cross-reference id by
    ''' skipping its four-character "OCG-" prefix, for example "OCG-100" gives "100". The packet is
    ''' raised after a 20 ms pause.
    ''' </summary>
    Public Sub MakeCall2(state As Object)
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.MakeCall2") : Resume Next
L1:
        Dim xPacket As dbPacket = state
        Dim nId = CStr(xPacket.Value("originatedConnection\callID"))
        Dim sDevice = Mid(CStr(xPacket.Value("monitorCrossRefID")), 5)
        System.Threading.Thread.Sleep(20)
        RaiseConnEvent(sDevice, xPacket)
    End Sub

    ''' <summary>
    ''' Returns "" for an unknown device and "OK" otherwise. With gNoForward, no backend command is
    ''' sent, even though the reply is still "OK". The backend command always names the Forward
    ''' feature and carries sState as the state, so "OFF" or a destination number.
    ''' </summary>
    Public Function sipFeature(sDevice As String, sFeature As String, sState As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.sipFeature") : Resume Next
L1:
        Dim eDevice As Entity = GetDevice(sDevice)
        If eDevice Is Nothing Then Return ""
        If gNoForward Then Return "OK"
        Dim xValues As New dbValues("Id=" & eDevice.Id & ",Feature=Forward")
        xValues.Add("State", sState)
        scSession.dbCommand("DEVICE", "Feature", xValues, "IGNORE")
        Return "OK"
    End Function

    ''' <summary>
    ''' This and the following connection helpers each send one CONNECTION command with Id set to
    ''' the given connection and the "IGNORE" option. They return "OK" without looking at the
    ''' command's outcome, so ProcessSipMessage sends the generic response.
    ''' </summary>
    Public Function sipAnswer(sConnection As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.sipAnswer") : Resume Next
L1:
        scSession.dbCommand("CONNECTION", "Answer", New dbValues("Id=" & sConnection), "IGNORE")
        Return "OK"
    End Function

    Public Function sipHangup(sConnection As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.sipHangup") : Resume Next
L1:
        scSession.dbCommand("CONNECTION", "Hangup", New dbValues("Id=" & sConnection), "IGNORE")
        Return "OK"
    End Function

    Public Function sipHold(sConnection As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.sipHold") : Resume Next
L1:
        scSession.dbCommand("CONNECTION", "Hold", New dbValues("Id=" & sConnection), "IGNORE")
        Return "OK"
    End Function

    Public Function sipRetrieve(sConnection As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.sipRetrieve") : Resume Next
L1:
        ' A CSTA retrieve is carried out with the backend "Unhold" command.
        scSession.dbCommand("CONNECTION", "Unhold", New dbValues("Id=" & sConnection), "IGNORE")
        Return "OK"
    End Function

    Public Function sipConsult(sConnection As String, sDest As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.sipConsult") : Resume Next
L1:
        Dim xValues As New dbValues("Id=" & sConnection)
        xValues.Add("Destination", sDest)
        ' A consultation call is issued as the backend "SetupTransfer" command on the existing
        ' connection, with the consulted number as Destination.
        scSession.dbCommand("CONNECTION", "SetupTransfer", xValues, "IGNORE")
        Return "OK"
    End Function

    Public Function sipDeflect(sConnection As String, sDest As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.sipDeflect") : Resume Next
L1:
        Dim xValues As New dbValues("Id=" & sConnection)
        xValues.Add("Destination", sDest)
        scSession.dbCommand("CONNECTION", "Deflect", xValues, "IGNORE")
        Return "OK"
    End Function

    Public Function sipSendDtmf(sConnection As String, sDest As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.sipSendDtmf") : Resume Next
L1:
        Dim xValues As New dbValues("Id=" & sConnection)
        ' The digits to send travel in the Dtmf value of the SendDtmf command.
        xValues.Add("Dtmf", sDest)
        scSession.dbCommand("CONNECTION", "SendDtmf", xValues, "IGNORE")
        Return "OK"
    End Function

    Public Function sipTransferBlind(sConnection As String, sDest As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.sipTransferBlind") : Resume Next
L1:
        Dim xValues As New dbValues("Id=" & sConnection)
        xValues.Add("Destination", sDest)
        scSession.dbCommand("CONNECTION", "TransferBlind", xValues, "IGNORE")
        Return "OK"
    End Function

    ''' <summary>
    ''' Alternating is two separate commands: the consultation call is put on hold first, then the
    ''' held call is resumed. If the first one raises an error, the error handler logs it and the
    ''' second still runs.
    ''' </summary>
    Public Function sipAlternate(sHeldConn As String, sConsultConn As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.sipAlternate") : Resume Next
L1:
        scSession.dbCommand("CONNECTION", "Hold", New dbValues("Id=" & sConsultConn), "IGNORE")
        scSession.dbCommand("CONNECTION", "Unhold", New dbValues("Id=" & sHeldConn), "IGNORE")
        Return "OK"
    End Function

    Public Function sipReconnect(sHeldConn As String, sConsultConn As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.sipReconnect") : Resume Next
L1:
        ' Cancel and complete each pass both calls in a single command: the held call as Id and
        ' the consultation call as ConsultId.
        scSession.dbCommand("CONNECTION", "TransferCancel", New dbValues("Id=" & sHeldConn & ",ConsultId=" & sConsultConn), "IGNORE")
        Return "OK"
    End Function

    Public Function sipTransfer(sHeldConn As String, sConsultConn As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.sipTransfer") : Resume Next
L1:
        ' Completing the transfer sends the same Id and ConsultId pair as sipReconnect, but with
        ' the backend "TransferComplete" command.
        scSession.dbCommand("CONNECTION", "TransferComplete", New dbValues("Id=" & sHeldConn & ",ConsultId=" & sConsultConn), "IGNORE")
        Return "OK"
    End Function

    ''' <summary>
    ''' Turns one backend CONNECTION update into CSTA events for the monitored device. The event
    ''' type comes from the new state together with the state and parties remembered in xLastState.
    ''' To emit intermediate events the client would otherwise miss, such as a clear before a new
    ''' call or a delivery before establishment, it calls itself with synthetic packets.
    ''' </summary>
    Public Sub ConnectionEvent(xPacket As dbPacket)
        Dim bSendReleased As Boolean
        ' Errors are logged and execution resumes at the next statement, so a failed lookup leaves
        ' a field blank instead of stopping the event.
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  ConnectionEvent") : Resume Next
L1:
        Dim sDest, sOrig, sConnId, sDevice, sLastState, sLastTels As String
        Dim sState As String = UCase(xPacket.Value("Values\State").ToString)
        ' MonitorId has the form "OCG-" plus the device number, so the prefix is skipped by
        ' starting at the fifth character.
        sDevice = Mid(CStr(xPacket.Value("MonitorId")), 5)
        sOrig = CStr(xPacket.Value("Values\Call\CallerContact\Tel"))
        sDest = CStr(xPacket.Value("Values\Call\CalledContact\Tel"))
        sConnId = CStr(xPacket.Value("Id"))
        Dim xReply As dbPacket

        xReply = Nothing
        ' Anything from the first ":" onward is cut off. For example, "100:2" becomes "100". The
        ' appended ":" leaves a value without a colon whole.
        sDevice = Left(sDevice, InStr(sDevice & ":", ":") - 1)
        ' Synthetic packets built below carry an empty Values\_LastState. They take it as the
        ' previous state and skip the read-and-record step, so they do not overwrite the state
        ' just recorded for the real update. The Remove branch still blanks the entries.
        If xPacket.HasValue("Values\_LastState") Then
            sLastState = CStr(xPacket.Value("Values\_LastState"))
            sLastTels = ""
        Else
            ' The previous state and parties are read and the current ones are recorded in one
            ' locked step, so two updates for the same connection cannot both see the same
            ' previous state.
            SyncLock xLastState
                sLastState = CStr(xLastState.Value("conn" & sConnId, ""))
                sLastTels = CStr(xLastState.Value("tel" & sConnId, ""))
                xLastState.Value("conn" & sConnId) = sState
                xLastState.Value("tel" & sConnId) = sOrig & "#" & sDest
            End SyncLock
        End If
        Select Case sState
            Case "BUSY"
                xReply = New dbPacket("FailedEvent")
                xReply.Value("failedConnection\callID") = sConnId
                xReply.Value("failedConnection\deviceID", True) = GetDeviceContext(sDevice)
                xReply.Value("failingdevice\deviceIdentifier", True) = GetDeviceContext(sDevice)
                xReply.Value("callingDevice\deviceIdentifier", True) = GetDeviceContextExtended(sOrig, sDevice)
                xReply.Value("calledDevice\deviceIdentifier", True) = GetDeviceContextExtended(sDest, sDevice)
                xReply.Value("lastRedirectionDevice\notRequired", True) = ""
                xReply.Value("localConnectionInfo") = "fail"
                xReply.Value("cause") = "busy"

            ' A completed state produces no event, since xReply stays Nothing and the method
            ' exits.
            Case "COMPLETED"
                'Ignore this one.

            Case "CONFERENCED"
                xReply = New dbPacket("EstablishedEvent")
                xReply.Value("establishedConnection\callID") = sConnId
                xReply.Value("establishedConnection\deviceID", True) = GetDeviceContext(sDevice)
                xReply.Value("answeringDevice\deviceIdentifier", True) = GetDeviceContext(sDevice)
                xReply.Value("callingDevice\deviceIdentifier", True) = GetDeviceContextExtended(sOrig, sDevice)
                xReply.Value("calledDevice\deviceIdentifier", True) = GetDeviceContextExtended(sDest, sDevice)
                xReply.Value("lastRedirectionDevice\notRequired", True) = ""
                xReply.Value("localConnectionInfo") = "connected"
                xReply.Value("cause") = "normal"

            Case "CONNECTED"
                ' Becoming connected after a hold is reported as RetrievedEvent. Otherwise it is
                ' reported as EstablishedEvent, possibly preceded by synthetic events.
                If sLastState = "HELD" Or sLastState = "HELDXFER" Then
                    xReply = New dbPacket("RetrievedEvent")
                    xReply.Value("retrievedConnection\callID") = sConnId
                    xReply.Value("retrievedConnection\deviceID", True) = GetDeviceContext(sDevice)
                    xReply.Value("retrievingDevice\deviceIdentifier", True) = GetDeviceContext(sDevice)
                Else
                    ' The connection was already connected but the caller#called pair changed, for
                    ' example from "100#200" to "100#300". A synthetic Remove first clears the old
                    ' call, then a synthetic RINGING delivers the new one, and only after that is
                    ' it established.
                    If sLastState = "CONNECTED" And sLastTels <> sOrig & "#" & sDest Then
                        Dim xDummy = New dbPacket("Packet", "Event=Remove,Id=" & sConnId & ",MonitorId=" & xPacket.Value("MonitorId").ToString)
                        xDummy.Value("Values\_LastState", True) = ""
                        ConnectionEvent(xDummy)

                        xDummy = xPacket.Clone("")
                        xDummy.Value("Values\State") = "RINGING"
                        xDummy.Value("Values\_LastState", True) = ""
                        ConnectionEvent(xDummy)

                    ElseIf Len(sLastState) = 0 Or sLastState = "DIALTONE" Then
                        Dim xDummy = xPacket.Clone("")
                        xDummy.Value("Values\State") = "RINGING"
                        xDummy.Value("Values\_LastState", True) = ""
                        ConnectionEvent(xDummy)

                    End If
                    xReply = New dbPacket("EstablishedEvent")
                    xReply.Value("establishedConnection\callID") = sConnId
                    xReply.Value("establishedConnection\deviceID", True) = GetDeviceContext(sDevice)
                    xReply.Value("answeringDevice\deviceIdentifier", True) = GetDeviceContext(sDevice)
                End If
                ' These party and cause fields are added to whichever event was chosen above,
                ' Retrieved or Established.
                xReply.Value("callingDevice\deviceIdentifier", True) = GetDeviceContextExtended(sOrig, sDevice)
                xReply.Value("calledDevice\deviceIdentifier", True) = GetDeviceContextExtended(sDest, sDevice)
                xReply.Value("lastRedirectionDevice\notRequired", True) = ""
                xReply.Value("localConnectionInfo") = "connected"
                xReply.Value("cause") = "normal"

            Case "DIALING"
                xReply = New dbPacket("OriginatedEvent")
                xReply.Value("originatedConnection\callID") = sConnId
                xReply.Value("originatedConnection\deviceID", True) = GetDeviceContext(sDevice)
                ' The calling device here uses the plain context of the caller number, while the
                ' called device uses the extended form based on the monitored device's location.
                xReply.Value("callingDevice\deviceIdentifier", True) = GetDeviceContext(sOrig)
                xReply.Value("calledDevice\deviceIdentifier", True) = GetDeviceContextExtended(sDest, sDevice)
                xReply.Value("localConnectionInfo") = "connected"
                xReply.Value("cause") = "normal"

            Case "DIALTONE"
                ' Dial tone is reported as a service-initiated connection. The connection's
                ' deviceID is taken from the caller number, and the initiating device from the
                ' monitored device.
                xReply = New dbPacket("ServiceInitiatedEvent")
                xReply.Value("initiatedConnection\callID") = sConnId
                xReply.Value("initiatedConnection\deviceID", True) = GetDeviceContext(sOrig)
                xReply.Value("initiatingDevice\deviceIdentifier", True) = GetDeviceContext(sDevice)
                xReply.Value("localConnectionInfo") = "initiated"
                xReply.Value("cause") = "makeCall"


            ' Both states are reported the same way: a FailedEvent with cause "blocked". A BUSY
            ' state gets cause "busy" instead.
            Case "DISCONNECTED", "FAILED"
                xReply = New dbPacket("FailedEvent")
                xReply.Value("failedConnection\callID") = sConnId
                xReply.Value("failedConnection\deviceID", True) = GetDeviceContext(sDevice)
                xReply.Value("failingdevice\deviceIdentifier", True) = GetDeviceContext(sDevice)
                xReply.Value("callingDevice\deviceIdentifier", True) = GetDeviceContextExtended(sOrig, sDevice)
                xReply.Value("calledDevice\deviceIdentifier", True) = GetDeviceContextExtended(sDest, sDevice)
                xReply.Value("lastRedirectionDevice\notRequired", True) = ""
                xReply.Value("localConnectionInfo") = "fail"
                xReply.Value("cause") = "blocked"

            Case "HELD"
                xReply = New dbPacket("HeldEvent")
                xReply.Value("heldConnection\callID") = sConnId
                xReply.Value("heldConnection\deviceID", True) = GetDeviceContext(sDevice)
                xReply.Value("holdingDevice\deviceIdentifier", True) = GetDeviceContext(sDevice)
                xReply.Value("localConnectionInfo") = "held"
                xReply.Value("cause") = "normal"

            Case "HELDXFER"
                xReply = New dbPacket("HeldEvent")
                xReply.Value("heldConnection\callID") = sConnId
                xReply.Value("heldConnection\deviceID", True) = GetDeviceContext(sDevice)
                xReply.Value("holdingDevice\deviceIdentifier", True) = GetDeviceContext(sDevice)
                xReply.Value("localConnectionInfo") = "held"
                ' The cause "consultation" is the only thing separating this hold from a plain
                ' HELD.
                xReply.Value("cause") = "consultation"

            Case "NETWORK"
                xReply = New dbPacket("NetworkReachedEvent")
                xReply.Value("outboundConnection\callID") = sConnId
                xReply.Value("outboundConnection\deviceID", True) = GetDeviceContext(sDevice)
                ' The trunk value from the call is copied into networkInterfaceUsed as it is,
                ' without building a tel: URI.
                xReply.Value("networkInterfaceUsed\deviceIdentifier") = xPacket.Value("Values\Call\Trunk")
                xReply.Value("callingDevice\deviceIdentifier", True) = GetDeviceContextExtended(sOrig, sDevice)
                xReply.Value("calledDevice\deviceIdentifier", True) = GetDeviceContextExtended(sDest, sDevice)
                xReply.Value("lastRedirectionDevice\notRequired", True) = ""
                xReply.Value("localConnectionInfo") = "connected"
                xReply.Value("cause") = "normal"

            ' Ringback produces two events. The OriginatedEvent is completed and raised here,
            ' because it does not pass through the common closing step. Then a DeliveredEvent,
            ' whose alerting device is the called number, is raised by that closing step.
            Case "RINGBACK"
                xReply = New dbPacket("OriginatedEvent")
                xReply.Value("originatedConnection\callID") = sConnId
                xReply.Value("originatedConnection\deviceID", True) = GetDeviceContext(sDevice)
                xReply.Value("callingDevice\deviceIdentifier", True) = GetDeviceContext(sOrig)
                xReply.Value("calledDevice\deviceIdentifier", True) = GetDeviceContextExtended(sDest, sDevice)
                xReply.Value("localConnectionInfo") = "connected"
                xReply.Value("cause") = "normal"

                xReply.Attribute("xmlns") = "http://www.ecma-international.org/standards/ecma-323/csta/ed3"
                xReply.Value("monitorCrossRefID") = xPacket.Value("MonitorId")
                RaiseConnEvent(sDevice, xReply)
                xReply = New dbPacket("DeliveredEvent")
                xReply.Value("connection\callID") = sConnId
                xReply.Value("connection\deviceID", True) = GetDeviceContext(sDevice)
                xReply.Value("alertingDevice\deviceIdentifier", True) = GetDeviceContext(sDest)
                xReply.Value("callingDevice\deviceIdentifier", True) = GetDeviceContextExtended(sOrig, sDevice)
                xReply.Value("calledDevice\deviceIdentifier", True) = GetDeviceContextExtended(sDest, sDevice)
                xReply.Value("lastRedirectionDevice\notKnown", True) = ""
                xReply.Value("localConnectionInfo") = "connected"
                xReply.Value("cause") = "normal"

            Case "RINGING"
                ' A repeated RINGING with the same caller#called pair is dropped, with no event.
                ' If the pair changed, a synthetic Remove clears the old call before the new
                ' delivery is reported.
                If sLastState = "RINGING" Then
                    If sLastTels = sOrig & "#" & sDest Then
                        Exit Sub
                    Else
                        Dim xDummy = New dbPacket("Packet", "Event=Remove,Id=" & sConnId & ",MonitorId=" & xPacket.Value("MonitorId").ToString)
                        xDummy.Value("Values\_LastState", True) = ""
                        ConnectionEvent(xDummy)
                    End If
                End If

                ' Ringing on a connection that was held means the held call has ended. That call
                ' is cleared with its own event first, and then the DeliveredEvent follows.
                If sLastState = "HELD" Or sLastState = "HELDXFER" Then
                    xReply = New dbPacket("ConnectionClearedEvent")
                    xReply.Value("droppedConnection\callID") = sConnId
                    xReply.Value("droppedConnection\deviceID", True) = GetDeviceContext(sDevice)
                    xReply.Value("releasingDevice\deviceIdentifier", True) = GetDeviceContext(sDevice)
                    xReply.Value("localConnectionInfo") = "null"
                    xReply.Value("cause") = "normalClearing"
                    xReply.Attribute("xmlns") = "http://www.ecma-international.org/standards/ecma-323/csta/ed3"
                    xReply.Value("monitorCrossRefID") = xPacket.Value("MonitorId")
                    RaiseConnEvent(sDevice, xReply)
                End If
                xReply = New dbPacket("DeliveredEvent")
                xReply.Value("connection\callID") = sConnId
                xReply.Value("connection\deviceID", True) = GetDeviceContext(sDevice)
                xReply.Value("alertingDevice\deviceIdentifier", True) = GetDeviceContext(sDevice)
                xReply.Value("callingDevice\deviceIdentifier", True) = GetDeviceContextExtended(sOrig, sDevice)
                xReply.Value("calledDevice\deviceIdentifier", True) = GetDeviceContextExtended(sDest, sDevice)
                xReply.Value("lastRedirectionDevice\notKnown", True) = ""
                xReply.Value("localConnectionInfo") = "alerting"
                xReply.Value("cause") = "normal"

            Case "UNKNOWN"
                'Skip

            Case Else
                ' States not listed above produce an event only when the update is a Remove. This
                ' includes the synthetic Remove packets, which carry no state.
                If UCase(xPacket.Value("Event").ToString) = "REMOVE" Then
                    ' With gNoGroupMissed, a call removed while ringing keeps only the called part
                    ' after "#". If that differs from the monitored device, the call is reported
                    ' as diverted. For example, "100#300" seen on device 200 gives a
                    ' DivertedEvent, while on device 300 it gives ConnectionClearedEvent.
                    If gNoGroupMissed And sLastState = "RINGING" Then
                        sLastTels = Mid(sLastTels, InStr(sLastTels & "#", "#") + 1)
                        bSendReleased = sDevice <> sLastTels
                    End If

                    If bSendReleased Then
                        xReply = New dbPacket("DivertedEvent")
                        xReply.Value("connection\callID") = sConnId
                        xReply.Value("connection\deviceID", True) = GetDeviceContext(sDevice)
                        xReply.Value("divertingDevice\deviceIdentifier", True) = GetDeviceContext(sDevice)
                        xReply.Value("newDestination\deviceIdentifier", True) = GetDeviceContext(sDevice)
                        xReply.Value("lastRedirectionDevice\notKnown", True) = ""
                        xReply.Value("localConnectionInfo") = "null"
                        xReply.Value("cause") = "normal"
                    Else
                        xReply = New dbPacket("ConnectionClearedEvent")
                        xReply.Value("droppedConnection\callID") = sConnId
                        xReply.Value("droppedConnection\deviceID", True) = GetDeviceContext(sDevice)
                        xReply.Value("releasingDevice\deviceIdentifier", True) = GetDeviceContext(sDevice)
                        xReply.Value("localConnectionInfo") = "null"
                        xReply.Value("cause") = "normalClearing"
                    End If

                    ' The entries are set to empty strings rather than deleted, so a later update
                    ' for the same id starts with no previous state.
                    SyncLock xLastState
                        xLastState.Value("conn" & sConnId) = ""
                        xLastState.Value("tel" & sConnId) = ""
                    End SyncLock
                End If

        End Select

        ' States that built no event stop here.
        If xReply Is Nothing Then Exit Sub

        ' Every event raised by the closing step carries the CSTA namespace and echoes the backend
        ' MonitorId as monitorCrossRefID.
        xReply.Attribute("xmlns") = "http://www.ecma-international.org/standards/ecma-323/csta/ed3"
        xReply.Value("monitorCrossRefID") = xPacket.Value("MonitorId")
        RaiseConnEvent(sDevice, xReply)

    End Sub

    ''' <summary>
    ''' Builds the device identifier sent to the client. A monitored device gets the value the
    ''' client supplied. A device found by ShortName gets "tel:+100" under gI164, or "tel:100" plus
    ''' gPBXContext otherwise. An unknown number of up to six characters gets "+" or
    ''' ";phone-context=dialstring". A longer unknown number is first rewritten with the gTransform1
    ''' to gTransform2 regex and then gets the dialstring suffix.
    ''' </summary>
    Public Function GetDeviceContext(sTel As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.GetDeviceContext") : Resume Next
L1:
        Dim sContext = xDeviceContext.Value("Dev" & sTel).ToString
        If Len(sContext) > 0 Then Return sContext
        If gDevices("ShortName", sTel) IsNot Nothing Then
            If gI164 Then
                Return "tel:+" & sTel
            Else
                Return "tel:" & sTel & gPBXContext
            End If
        Else
            If Len(sTel) <= 6 Then
                If gI164 Then
                    Return "tel:+" & sTel
                Else
                    Return "tel:" & sTel & ";phone-context=dialstring"
                End If
            End If
            sTel = System.Text.RegularExpressions.Regex.Replace(sTel, gTransform1, gTransform2)
            Return "tel:" & sTel & ";phone-context=dialstring"
        End If
    End Function

    ''' <summary>
    ''' Builds the identifier of a remote party, using the location of extension sExt for numbers
    ''' that are not internal. Without gI164, a stored context wins outright. Numbers that end in
    ''' the location step lose their leading international or trunk prefix and become "+" numbers.
    ''' Anything not matched is returned as a dialstring URI.
    ''' </summary>
    Public Function GetDeviceContextExtended(sTel As String, sExt As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.GetDeviceContextExtended") : Resume Next
L1:
        Dim eExt As dbPacket
        Dim nLocID As Integer
        Dim sIntx, sCode, sTEL_Code, sContext As String
        sContext = CStr(xDeviceContext.Value("Dev" & sTel))
        If Not gI164 Then If Len(sContext) > 0 Then Return sContext
        If gDevices("ShortName", sTel) IsNot Nothing Then
            If gI164 Then
                If Len(sContext) > 0 Then
                    ' Under gI164, a stored context is returned without its "tel:" scheme, matched
                    ' case-insensitively. For example, "tel:+100" becomes "+100". A known device
                    ' of up to eight characters with no stored context gets "tel:+" instead.
                    ' Anything longer continues to the location step.
                    Return Replace(sContext, "Tel:", "", 1, -1, vbTextCompare)
                ElseIf Len(sTel) <= 8 Then
                    Return "tel:+" & sTel
                Else
                    'Ignore
                End If
            Else
                Return "tel:" & sTel & gPBXContext
            End If
        ElseIf Len(sTel) <= 6 Then
            ' An empty number returns "", so an absent party produces an empty identifier instead
            ' of "tel:".
            If Len(sTel) = 0 Then
                Return ""
            ElseIf gI164 Then
                Return "tel:+" & sTel
            Else
                Return "tel:" & sTel & ";phone-context=dialstring"
            End If
        ElseIf gE164 And Len(sExt) > 0 Then
        Else
            sTel = System.Text.RegularExpressions.Regex.Replace(sTel, gTransform1, gTransform2)
            Return "tel:" & sTel & ";phone-context=dialstring"
        End If

        ' The location comes from the extension's Equipment\LocationAreaId, defaulting to 0, and
        ' is looked up as "Loc" plus that id in gLocations. If either lookup fails, the number is
        ' returned as a dialstring.
        eExt = gDevices("ShortName", sExt)
        If eExt Is Nothing Then
            Return "tel:" & sTel & ";phone-context=dialstring"
        End If

        nLocID = CInt(eExt.Value("Equipment\LocationAreaId", 0))
        Dim xLocation As dbPacket = gLocations.SubPacket("Loc" & nLocID, False)
        If xLocation Is Nothing Then
            Return "tel:" & sTel & ";phone-context=dialstring"
        End If

        sIntx = CStr(xLocation.Value("Country\InternationalAccess", "x"))
        sTEL_Code = CStr(xLocation.Value("Country\StdAccess", ""))
        sCode = CStr(xLocation.Value("Country\Code", "x"))
        ' The international prefix is checked before the trunk prefix, since it usually begins
        ' with it. For example, with 00, 0 and country code 31, "0031201234567" and "0201234567"
        ' both give "tel:+31201234567".
        If Left(sTel, Len(sIntx)) = sIntx Then
            Return "tel:+" & Mid(sTel, Len(sIntx) + 1)
        ElseIf Left(sTel, Len(sTEL_Code)) = sTEL_Code Then
            Return "tel:+" & sCode & Mid(sTel, Len(sTEL_Code) + 1)
        End If

        Return "tel:" & sTel & ";phone-context=dialstring"
    End Function

    ''' <summary>
    ''' Normalises a dialled number for the backend. It first removes any ";" parameters. Then, if
    ''' the extension has a valid location, it rewrites "+country" numbers into the local dialling
    ''' form. Without an extension, a known device or a valid location, only the parameter cut
    ''' applies.
    ''' </summary>
    Public Function CleanTelExtended(sTel As String, sExt As String) As String
        On Error GoTo L0 : GoTo L1
L0:         Common.DealError(Err.Description & "  @  Sip.CleanTelExtended") : Resume Next
L1:
        Dim nLocID As Integer
        Dim sTEL_Code, sCode As String

        'Ignore parameters such as Party-Info
        sTel = Left(sTel, InStr(sTel & ";", ";") - 1)

        If Len(sExt) = 0 Then Return sTel

        Dim eExt As dbPacket = gDevices("ShortName", sExt)
        If eExt Is Nothing Then Return sTel

        nLocID = CInt(eExt.Value("Equipment\LocationAreaId", 0))
        Dim xLocation As dbPacket = gLocations.SubPacket("Loc" & nLocID, False)
        If xLocation Is Nothing OrElse Not xLocation.Valid() Then Return sTel

        sTEL_Code = CStr(xLocation.Value("Country\StdAccess", ""))
        sCode = CStr(xLocation.Value("Country\Code", "x"))

        'Strip leading "+<countrycode>" if followed by the std access code.
        'Add countryStdAccess but only if in same country
        If Left(sTel, Len(sCode & sTEL_Code) + 1) = "+" & sCode & sTEL_Code Then sTel = Mid(sTel, Len(sCode) + 2)
        ' A remaining "+country" number loses its "+". If it is then longer than gMaxExtLength,
        ' the country code is replaced by the trunk prefix, so "+31201234567" becomes
        ' "0201234567". A short one such as "+3112" with a limit of 4 stays "3112".
        If Left(sTel, Len(sCode) + 1) = "+" & sCode Then
            sTel = Mid(sTel, 2)
            If Len(sTel) > gMaxExtLength Then sTel = sTEL_Code & Mid(sTel, Len(sCode) + 1)
        End If

        Return sTel
    End Function

End Module
