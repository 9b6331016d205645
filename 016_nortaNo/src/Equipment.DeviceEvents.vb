' Turns incoming CSTA event packets for one device into changes to its line list, device state
' updates and connection state changes. A SWITCHINGFUNCTIONDEVICES event rebuilds Lines from the
' reported device list. Before that it queues the previously monitored lines in gEquipment's
' shared m_MonitorPending string, and afterwards it either registers or terminates the device. Any
' other event is matched to a line by its monitor cross reference and mapped to a connection state
' such as RINGING, CONNECTED or CLEARED. The result is posted through gEquipment under a key made
' of the line's FullDeviceId, a pipe and the event's call id. Service, do-not-disturb and
' forwarding events post device updates instead and stop there.
Option Strict Off
Option Explicit On

Imports System
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets

Imports UCClient
Imports UCClient.Interfaces

Partial Public Class Equipment
        Implements UCClient.Interfaces.IEquipment

        Partial Public Class uaCstaDevice


#Region "Process Incoming Events"

            ''' <summary>
            ''' Runs in two passes: the first Select handles only the device list event and returns,
            ''' and every other event falls through to the monitor lookup and state mapping below.
            ''' </summary>
            Public Sub ProcessEvent(xEvent As dbPacket)
                ' On any runtime error control jumps to derror, which logs the error and resumes
                ' at the statement after the failing one, so the rest of the event is still
                ' processed.
                On Error GoTo derror

                Dim cLine As uaCstaLine
                Dim xEvtPacket As dbPacket
                Dim tCalledDevice As String
                Dim tCallingDevice As String
                Dim tPartySelf As String
                Dim tPartyRemote As String
                Dim eSource As String
                Dim tXfered As String
                Dim tForward As String
                ' Holds the local party's connection state as reported by the event; several cases
                ' below pick the posted state from it, and the final check turns "NULL" into
                ' CLEARED.
                Dim cLocalConnectionInfo As String = xEvent.Value("localConnectionInfo")

                tCallingDevice = xEvent.Value("callingDevice\deviceIdentifier")
                tCalledDevice = xEvent.Value("calledDevice\deviceIdentifier")

                xEvtPacket = New dbPacket

                Select Case UCase(xEvent.Name)
                    ' This name has an empty case, so such an event leaves the Select and goes on
                    ' to the monitor lookup like any other event.
                    Case "SWFUNCTIONDEVICSCHANGE"
                    Case "SWITCHINGFUNCTIONDEVICES"
                        For Each cLine In Me.Lines
                            If cLine.Monitored Then
                                ' Removes any existing ",id," entry before appending "id,", so
                                ' each id appears once. For example ",a,b," with id a becomes
                                ' ",b,a,".
                                gEquipment.m_MonitorPending = Replace(gEquipment.m_MonitorPending, "," & cLine.FullDeviceId & ",", ",") & cLine.FullDeviceId & ","
                            End If
                        Next
                        ' All lines are discarded and rebuilt from the device list, so line
                        ' objects and their monitor ids do not survive this event.
                        Lines.Clear()

                        If Brand = BrandYealink Then
                            ' For this brand a list holding a single device replaces the event
                            ' with an empty packet, so the loop below reads no reported devices.
                            If xEvent.SubPacket("deviceList", False).Count = 1 Then
                                xEvent = New dbPacket
                            End If
                        End If


                        Dim xDeviceId As String

                        For Each xLine As dbPacket In xEvent.SubPacket("deviceList").SubPackets
                            cLine = New uaCstaLine
                            xDeviceId = xLine.Value("DeviceId")
                            ' With Option Strict Off a nonzero length counts as True, so entries
                            ' without a DeviceId are skipped.
                            If Len(xDeviceId) Then
                                ' Entries that contain the server name (compared
                                ' case-insensitively) are not treated as lines.
                                If InStr(xDeviceId, Me.Server, CompareMethod.Text) > 0 Then
                                Else
                                    If UCase(Left(xDeviceId, 4)) = "SIP:" Then
                                        xDeviceId = Mid(xDeviceId, 5)
                                    End If
                                    gEquipment.PostEquipmentInformation("Detected: " & xDeviceId)
                                    cLine.FullDeviceId = xDeviceId
                                    ' Appending "@" makes InStr find a position even when none is
                                    ' present, so LineId is the part before "@" or the whole id.
                                    ' For example "201@pbx" gives "201".
                                    cLine.LineId = Left(xDeviceId, InStr(xDeviceId & "@", "@") - 1)
                                    If InStr(xDeviceId, ";TEL=", CompareMethod.Text) > 0 Then
                                        ' Takes the text after ";TEL=" up to the first space, then
                                        ' ShortName up to the first ";". For example
                                        ' "alice@pbx;tel=201;x" gives ShortName "201".
                                        xDeviceId = Trim(Mid(xDeviceId, InStr(xDeviceId, ";TEL=", CompareMethod.Text) + 5))
                                        xDeviceId = Left(xDeviceId, InStr(xDeviceId & " ", " ") - 1)
                                        cLine.ShortName = Left(xDeviceId, InStr(xDeviceId & ";", ";") - 1)
                                        xDeviceId = GetTel(Me.Destination)
                                        If InStr(xDeviceId, "*") > 0 Then
                                            ' A tenant is taken from the Destination telephone
                                            ' part as the uppercased text before "*", if it
                                            ' contains one.
                                            Tenant = UCase(Left(xDeviceId, InStr(xDeviceId, "*") - 1))
                                        End If
                                    Else
                                        ' Without a TEL parameter the short name is built from
                                        ' Contact instead: the user part before "@", with "<",
                                        ' "sip:" and an encoded "%40" removed.
                                        xDeviceId = Replace(Left(Contact, InStr(Contact & "@", "@") - 1), "<", "")
                                        xDeviceId = Replace(Replace(xDeviceId, "%40", "@"), "sip:", "", Compare:=CompareMethod.Text)
                                        If gEquipment.m_Mirage > 0 Then
                                            cLine.ShortName = xDeviceId
                                            If gEquipment.m_Mirage > 1 Then
                                                ' Tenant becomes the host part of To without its
                                                ' port. For example "x@tenant1:5060" gives
                                                ' "tenant1".
                                                Tenant = Mid(Me.To, InStr(Me.To & "@", "@") + 1)
                                                Tenant = Left(Tenant, InStr(Tenant & ":", ":") - 1)
                                            End If
                                        ElseIf InStr(xDeviceId, "*") > 0 Then
                                            ' A "tenant*extension" form splits at the first "*".
                                            ' For example "acme*201" gives Tenant "ACME" and
                                            ' ShortName "201".
                                            Tenant = UCase(Left(xDeviceId, InStr(xDeviceId, "*") - 1))
                                            cLine.ShortName = UCase(Mid(xDeviceId, InStr(xDeviceId, "*") + 1))
                                        Else
                                            ' A purely numeric contact is used as the short name
                                            ' unless it is exactly 12 digits long; anything else
                                            ' falls back to LineId, cut to 100 characters.
                                            If Len(xDeviceId) > 0 AndAlso gEquipment.DigitsOnly(xDeviceId) = xDeviceId AndAlso Not Len(xDeviceId) = 12 Then
                                                cLine.ShortName = UCase(xDeviceId)
                                            Else
                                                xDeviceId = Left(cLine.LineId, 100)
                                                cLine.ShortName = UCase(xDeviceId)
                                            End If
                                        End If
                                    End If
                                    ' DeviceId keeps the id without a tenant prefix, while
                                    ' FullDeviceId may gain a "Tenant\" prefix. Tenant is not
                                    ' reset per entry, so a value set for an earlier entry can
                                    ' carry over.
                                    cLine.DeviceId = cLine.FullDeviceId
                                    If gEquipment.m_IncludeTenantInId Then
                                        If Len(Tenant) > 0 Then
                                            cLine.FullDeviceId = Tenant & "\" & cLine.FullDeviceId
                                        End If
                                    End If
                                    Lines.Add(cLine)
                                    ' In single-line mode only the first accepted device becomes a
                                    ' line.
                                    If MultiLine = False Then Exit For
                                End If
                            End If
                        Next
                        ' An empty result ends the device, and otherwise the rebuilt lines are
                        ' registered.
                        If Lines.Count = 0 Then
                            Terminate()
                        Else
                            RegisterCreate()
                        End If
                        Return
                End Select


                cLine = Nothing
                For Each xLine As uaCstaLine In Lines
                    ' The line is found by matching its MonitorId to monitorCrossRefID. The
                    ' default "x" is used when the value is absent, and an event that matches no
                    ' line is dropped at the next step.
                    If xLine.MonitorId = xEvent.Value("monitorCrossRefID", "x") Then
                        cLine = xLine
                        Exit For
                    End If
                Next
                If cLine Is Nothing Then
                    Return
                End If
                If gEquipment.m_Debug > 2 Then DiagnosticsOutputDev(Me.EndPoint, "Dev:" & cLine.FullDeviceId & Chr(9) & xEvent.OuterXml)

                eSource = ""
                Select Case UCase(xEvent.Name)

                    Case ("PRIVATEEVENT")
                        Return
                    Case ("BACKINSERVICEEVENT")
                        gEquipment.PostDeviceEvent("Update", cLine.FullDeviceId, New dbPacket("Values", "STATE=ONHOOK"))
                        Return
                    Case ("OUTOFSERVICEEVENT")
                        gEquipment.PostDeviceEvent("Update", cLine.FullDeviceId, New dbPacket("Values", "STATE=OFFLINE"))
                        Return
                    Case ("FAILEDEVENT")
                        tXfered = "DISCONNECTED"
                        tPartySelf = xEvent.Value("failedConnection\deviceID")
                        tPartyRemote = xEvent.Value("failedConnection\callID") ' not the callID
                        eSource = xEvent.Value("failingdevice\deviceIdentifier")
                        xEvtPacket.Value("Cause") = xEvent.Value("cause")
                        ' A failure is posted only if a connection already exists under this
                        ' line's key, so failures for calls that were never seen are ignored.
                        Dim C As Connection = gEquipment.GetConnection(cLine.FullDeviceId, cLine.FullDeviceId & "|" & tPartyRemote)
                        If C Is Nothing Then Return
                    Case ("ESTABLISHEDEVENT")
                        tXfered = "CONNECTED"
                        tPartySelf = xEvent.Value("establishedConnection\deviceID")
                        tPartyRemote = xEvent.Value("establishedConnection\callID") ' not the callID
                        eSource = xEvent.Value("answeringDevice\deviceIdentifier")
                        ' The direction is forced only when the established party equals the
                        ' calling or called device. Otherwise no ForceDirection value is set.
                        If tPartySelf = tCallingDevice Then
                            xEvtPacket.Value("ForceDirection") = "OUT"
                        ElseIf tPartySelf = tCalledDevice Then
                            xEvtPacket.Value("ForceDirection") = "IN"
                        End If
                    Case ("RETRIEVEDEVENT")
                        tXfered = "CONNECTED"
                        tPartySelf = xEvent.Value("retrievedConnection\deviceID")
                        tPartyRemote = xEvent.Value("retrievedConnection\callID")
                        eSource = xEvent.Value("retrievingDevice\deviceIdentifier")
                        xEvtPacket.Value("Cause") = "Retrieved"
                    Case ("ORIGINATEDEVENT")
                        tXfered = "DIALING"
                        tPartySelf = xEvent.Value("originatedConnection\deviceID")
                        tPartyRemote = xEvent.Value("originatedConnection\callID")
                    Case ("SERVICEINITIATEDEVENT")
                        tXfered = "DIALTONE"
                        ' For a new dial tone the calling side is the line itself, so its short
                        ' name is reported as the caller.
                        tCallingDevice = cLine.ShortName
                        tPartySelf = xEvent.Value("initiatedConnection\deviceID")
                        tPartyRemote = xEvent.Value("initiatedConnection\callID")
                        eSource = xEvent.Value("initiatingDevice\deviceIdentifier")
                    Case ("HELDEVENT")
                        ' A hold with cause NORMAL is a plain hold, and any other cause is
                        ' reported as HELDXFER.
                        If UCase(xEvent.Value("Cause")) = "NORMAL" Then
                            tXfered = "HELD"
                        Else
                            tXfered = "HELDXFER"
                        End If
                        tPartySelf = xEvent.Value("heldConnection\deviceID")
                        tPartyRemote = xEvent.Value("heldConnection\callID")
                        eSource = xEvent.Value("holdingDevice\deviceIdentifier")
                        xEvtPacket.Value("Cause") = xEvent.Value("cause")
                    Case ("NETWORKREACHEDEVENT")
                        tXfered = "NETWORK"
                        tPartySelf = xEvent.Value("outboundConnection\deviceID")
                        tPartyRemote = xEvent.Value("outboundConnection\callID")
                        xEvtPacket.Value("Trunk") = xEvent.Value("networkInterfaceUsed\deviceIdentifier")
                    Case ("CONNECTIONCLEAREDEVENT")
                        tXfered = "CLEARED"
                        tPartySelf = Replace(xEvent.Value("droppedConnection\deviceID"), "sip:", "", Compare:=CompareMethod.Text)
                        tPartyRemote = xEvent.Value("droppedConnection\callID")
                        ' The clear is kept only when the dropped party starts with this line's
                        ' FullDeviceId or its telephone part equals the line's ShortName. Clears
                        ' for other parties of the call are ignored.
                        If Left(tPartySelf, Len(cLine.FullDeviceId)) <> cLine.FullDeviceId Then
                            If GetTel(tPartySelf) = cLine.ShortName Then
                            Else
                                Return
                            End If
                        End If
                    Case ("CONFERENCEDEVENT")
                        ' On mDIgnet, this maps onto conferenced (secondaryOldCall dies), held (xferRemoteParty secondary call).
                        ' Then the conference remote party gets established
                        tPartyRemote = xEvent.Value("primaryOldCall\callID")
                        ' The primary old call is cleared first, and then the CONFERENCED state is
                        ' posted on the new conference call. That post links back to the secondary
                        ' old call through PreviousConnection.
                        gEquipment.PostConnectionEvent(cLine.FullDeviceId, cLine.FullDeviceId & "|" & tPartyRemote, "CLEARED", xEvtPacket)
                        tXfered = "CONFERENCED"
                        tPartySelf = xEvent.Value("conferencingDevice\deviceIdentifier")
                        tPartyRemote = xEvent.Value("conferenceConnections\connectionListItem\newConnection\callID")
                        xEvtPacket.Value("PreviousConnection") = cLine.FullDeviceId & "|" & xEvent.Value("secondaryOldCall\callID")

                    Case "DIVERTEDEVENT" ' Call forward busy, call forward no answer
                        ' A forwarded call keeps the state of the local connection: alerting
                        ' rings, connected stays connected, and anything else clears.
                        Select Case UCase(cLocalConnectionInfo)
                            Case "ALERTING"
                                tXfered = "RINGING"
                            Case "CONNECTED"
                                tXfered = "CONNECTED"
                            Case Else
                                tXfered = "CLEARED"
                        End Select
                        tPartySelf = xEvent.Value("connection\deviceID")
                        tPartyRemote = xEvent.Value("connection\callID")
                        eSource = xEvent.Value("divertingDevice\deviceIdentifier")
                        xEvtPacket.Value("Cause") = xEvent.Value("cause")
                        tPartySelf = Replace(tPartySelf, "tel:", "", Compare:=CompareMethod.Text)
                        ' Removes the "tel:" scheme and everything from the first ";". For example
                        ' "tel:201;phone-context=x" gives "201".
                        tPartySelf = Left(tPartySelf, InStr(tPartySelf & ";", ";") - 1)
                    Case ("OFFEREDEVENT")
                        Return

                    Case ("DELIVEREDEVENT")
                        tPartySelf = xEvent.Value("connection\deviceID")
                        tPartyRemote = xEvent.Value("connection\callID")
                        eSource = xEvent.Value("alertingDevice\deviceIdentifier")
                        ' Alerting on the local side means an incoming ring, and otherwise this
                        ' party hears ringback. Setting "connected" stops the NULL check at the
                        ' end from turning RINGBACK into CLEARED.
                        If UCase(cLocalConnectionInfo) = "ALERTING" Then
                            tXfered = "RINGING"
                        Else
                            tXfered = "RINGBACK"
                            cLocalConnectionInfo = "connected"
                        End If
                        xEvtPacket.Value("Cause") = xEvent.Value("cause")

                    Case ("TRANSFEREDEVENT"), ("TRANSFERREDEVENT")
                        tPartySelf = xEvent.Value("primaryOldCall\deviceID")
                        tPartyRemote = xEvent.Value("primaryOldCall\callID")
                        tCallingDevice = xEvent.Value("transferredConnections\connectionListItem\oldConnection\deviceId")
                        tCalledDevice = xEvent.Value("primaryOldCall\deviceId")
                        xEvtPacket.Value("PreviousConnection") = cLine.FullDeviceId & "|" & xEvent.Value("secondaryOldCall\callID")

                        Select Case UCase(cLocalConnectionInfo)
                            Case "ALERTING"
                                tXfered = "RINGING"
                            Case "CONNECTED"
                                tXfered = "CONNECTED"
                            Case Else
                                tXfered = "CLEARED"
                                ' When the local side is neither alerting nor connected, the call
                                ' that was transferred away is also cleared under its own
                                ' connection key.
                                gEquipment.PostConnectionEvent(cLine.FullDeviceId, xEvtPacket.Value("PreviousConnection"), "CLEARED", xEvtPacket)
                        End Select


                        eSource = xEvent.Value("transferringDevice\deviceIdentifier")
                        Dim xToDevice As String = xEvent.Value("transferredToDevice\deviceIdentifier")
                        xEvtPacket.Value("Cause") = xEvent.Value("cause")
                        tPartySelf = Replace(tPartySelf, "tel:", "", Compare:=CompareMethod.Text)
                        tPartySelf = Left(tPartySelf, InStr(tPartySelf & ";", ";") - 1)
                    Case ("DIGITSGENERATEDEVENT")
                        Return
                    Case ("DONOTDISTURBEVENT")
                        ' Only the literal "FALSE" (or a missing value) turns DND off, and any
                        ' other value turns it on.
                        Select Case UCase(xEvent.Value("doNotDisturbOn", "FALSE"))
                            Case "FALSE"
                                gEquipment.PostDeviceEvent("Update", cLine.FullDeviceId, New dbValues("DndState=OFF"))
                            Case Else
                                gEquipment.PostDeviceEvent("Update", cLine.FullDeviceId, New dbValues("DndState=ON"))
                        End Select
                        Return
                    Case ("FORWARDINGEVENT")
                        Select Case UCase(xEvent.Value("forwardingType"))
                            Case "FORWARDIMMEDIATE"
                                tForward = GetTel(xEvent.Value("forwardTo"))
                                ' Immediate forwarding is reported as OFF when there is no target
                                ' or the status is false, and otherwise as the target's telephone
                                ' part. Other forwarding types post nothing.
                                If Len(tForward) = 0 Or IsFalse(xEvent.Value("forwardStatus")) Then
                                    tForward = "OFF"
                                End If
                                gEquipment.PostDeviceEvent("Update", cLine.FullDeviceId, New dbValues("ForwardState=" & tForward))
                            Case Else
                        End Select
                        Return


                    ' Event types not listed, including those above that only return, produce no
                    ' connection event.
                    Case Else
                        Return

                End Select


                ' A NULL local connection overrides whatever state the event case chose.
                If UCase(cLocalConnectionInfo) = "NULL" Then tXfered = "CLEARED"

                xEvtPacket.Value("CallerTel") = GetTel(tCallingDevice, xEvtPacket)
                xEvtPacket.Value("CalledTel") = GetTel(tCalledDevice, xEvtPacket)
                xEvtPacket.Value("Subject") = GetTel(tPartySelf)
                xEvtPacket.Value("Subject2") = GetTel(eSource)
                ' Connections are keyed by FullDeviceId, "|" and the call id, which is the same
                ' form used for the lookup in the failed case and for PreviousConnection.
                gEquipment.PostConnectionEvent(cLine.FullDeviceId, cLine.FullDeviceId & "|" & tPartyRemote, tXfered, xEvtPacket)
                Return
' Reached only through On Error. Resume Next returns to the statement after the one that raised
' the error.
derror:         DealError(Err.Description & "  @  ProcessEvent")
                Resume Next
            End Sub


#End Region


        End Class


    End Class
