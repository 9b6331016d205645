''' <summary>
''' Manages user entities and their links to devices and sessions. Init marks every cached user
''' OFFLINE and passes each configured device to Registration.UpdateDevice. ProcessOther handles
''' DEVICELOGIN and DEVICELOGOUT: it links or unlinks a user and device through Registration,
''' updates user, session and device entities through ProcessSet, and on login adds location dialing
''' data from the device's equipment. RemoveHostSession runs when a session closes: it marks the
''' user offline if no other session remains for that user, then logs out the session's device.
''' ProcessAvailabilityEvent turns an availability event's numbered actions into queued Feature, Set
''' and message commands.
''' </summary>
Friend Class defUser
    Inherits defBase

    Public Overrides Sub Init()
        ' Logout all users.
        On Error GoTo Err_

        ' The cache dictionary is locked for the whole loop so entries cannot change while it is
        ' enumerated.
        SyncLock Cache.m_Dictionary
            Dim ent As dbEntity
            For Each ent In Cache.m_Dictionary.Values
                ' Each of the four device fields is registered with its role name only when it
                ' holds a value.
                If Len(ent("DeskDevice")) > 0 Then Registration.UpdateDevice(ent.Id, ent("DeskDevice"), "DESKPHONE")
                If Len(ent("SecondDevice")) > 0 Then Registration.UpdateDevice(ent.Id, ent("SecondDevice"), "SECONDDEVICE")
                If Len(ent("SoftDevice")) > 0 Then Registration.UpdateDevice(ent.Id, ent("SoftDevice"), "SOFTPHONE")
                If Len(ent("MobileDevice")) > 0 Then Registration.UpdateDevice(ent.Id, ent("MobileDevice"), "MOBILEPHONE")
                ' Both State and UserState are forced to OFFLINE whatever they held before.
                ent.State = "OFFLINE"
                ent("UserState") = "OFFLINE"
            Next
        End SyncLock

        Exit Sub

Err_:
        DealErrorSvr(Err.Description & "  @  defUser.Init")
        Resume Next
    End Sub

    Public Overrides Function ProcessOther(ByRef Msg As QueueMessage) As Response
        On Error GoTo Err_
        ' Local variable(s).
        Dim sResponse As Response

        ' Both commands need a session, a user Id and a DeviceId, all checked before dispatch.
        If Not Msg.HasSession Then Return New Response("FAILURE", "MISSINGPARAMETER")

        Dim xTemp As dbValues
        Dim sId As String, sDeviceId As String
        Dim ent As dbEntity
        Dim entUser As dbEntity
        Dim QMsg As QueueMessage
        Dim entEqmt As dbEntity

        sId = Msg.Packet.Value("Id")
        sDeviceId = Msg.Packet.Value("DeviceId")
        If Len(sId) = 0 Or Len(sDeviceId) = 0 Then Return New Response("FAILURE", "MISSINGPARAMETER")

        Select Case UCase(Msg("Command"))

            Case "DEVICELOGIN"

                entUser = gDefUser.Cache.GetItem(sId)
                ent = gDefDevice.Cache.GetItem(sDeviceId)
                If Len(sDeviceId) = 0 Then Return New Response("FAILURE", "NODATA")
                If ent Is Nothing Then Return New Response("FAILURE", "NOENTITY")
                If entUser Is Nothing Then Return New Response("FAILURE", "NOENTITY")

                ' If Socket or Session already registered with a device then logout that device.
                If Len(Msg.m_TcpSession.m_Session("DeviceId")) > 0 Then
                    ' A connection already holding a device first runs DeviceLogout with the user
                    ' and device ids stored on it. The call is synchronous, so it finishes before
                    ' the new login starts. XmlText escapes the ids.
                    gDefUser.ProcessOther(New QueueMessage(UCDatabase.StringToPacket("<Packet><Command>DeviceLogout</Command>" _
                        & "<Id>" & XmlText(Msg.m_TcpSession.m_Session("UserId")) & "</Id>" _
                        & "<DeviceId>" & XmlText(Msg.m_TcpSession.m_Session("DeviceId")) & "</DeviceId>" _
                        & "</Packet>"), Msg.m_TcpSession))
                End If

                ' If Session already registered with a device then logout that device.
                If Len(Msg.SessionId) > 0 Then
                    ' Stores the new DeviceId on the session entity.
                    gDefSession.ProcessSet(New QueueMessage("<Packet><Id>" & XmlText(Msg.SessionId) & "</Id>" _
                        & "<Values>" _
                        & "<DeviceId>" & XmlText(sDeviceId) & "</DeviceId>" _
                        & "</Values>" _
                        & "</Packet>"))
                End If

                ' The "x" default means a device with no UserId is never taken as already owned.
                ' If the device already belongs to this user, registration and the state refresh
                ' are skipped and an empty packet is returned.
                If ent("UserId", "x") = sId Then
                    sResponse = New Response("SUCCESS", New dbPacket)
                Else
                    ' Registers the user on the device, announces the device change, then re-sends
                    ' the user's current state.
                    Registration.Add(sId, sDeviceId, ent("ShortName"), Msg.SessionId)
                    DeviceStateChanged(sDeviceId)

                    xTemp = New dbValues
                    xTemp = New dbValues
                    xTemp.Value("UserState") = entUser("UserState")
                    xTemp.Value("Availability") = entUser("Availability")
                    xTemp.Value("AbsenceText") = entUser("AbsenceText")
                    ' UserState, Availability and AbsenceText are copied unchanged with StateOnly
                    ' and ForceUpdate flags. The ProcessSet Response, sent on the caller's TCP
                    ' session, becomes the login response.
                    QMsg = New QueueMessage("<Packet><Id>" & XmlText(sId) & "</Id><StateOnly/><ForceUpdate/>" _
                        & xTemp.OuterXml & "</Packet>")
                    QMsg.m_TcpSession = Msg.m_TcpSession
                    sResponse = ProcessSet(QMsg)
                End If

                ' Send location information.
                entEqmt = gDefEquipment.Cache.GetItem(ent("EquipmentId"))
                If Not entEqmt Is Nothing Then
                    Dim entLocArea As dbEntity
                    ' Country access codes come from the location subpacket named "Loc" plus the
                    ' equipment's LocationAreaId.
                    entLocArea = New dbEntity("LocationEntity", Areas.gLocations.SubPacket("Loc" & entEqmt("LocationAreaId")))
                    If Not entLocArea Is Nothing Then
                        sResponse.Packet.Value("Location\StdAccess") = entLocArea("Country\StdAccess")
                        sResponse.Packet.Value("Location\InternationalAccess") = entLocArea("Country\InternationalAccess")
                    End If
                    sResponse.Packet.Value("Location\TrunkAccess") = entEqmt("TrunkAccess")
                    sResponse.Packet.Value("Location\AreaCode") = entEqmt("LocationArea")
                    sResponse.Packet.Value("Location\CountryCode") = entEqmt("LocationCountry")
                End If

                Return sResponse

            Case "DEVICELOGOUT"

                Dim sUserState1 As String = ""
                Dim entDev As dbEntity
                entDev = gDefDevice.Cache.GetItem(sDeviceId)

                Dim xDevValues As New dbValues
                ' Only when Registration.Remove returns True is the user set OFFLINE and, if
                ' ClearAbsenceOnLogout is set, Availability cleared.
                If Registration.Remove(Msg.SessionId, sId, sDeviceId, sUserState1) Then
                    ProcessSet(New QueueMessage("<Packet><Id>" & XmlText(sId) & "</Id><Values><State>OFFLINE</State></Values></Packet>"))
                    If ClearAbsenceOnLogout Then xDevValues.Value("Availability", True) = ""
                End If
                ' The device gets sUserState1 as it stands after Remove, whether or not Remove
                ' succeeded.
                xDevValues.Value("UserState") = sUserState1

                gDefDevice.ProcessSet(New QueueMessage("<Packet><Id>" & XmlText(sDeviceId) & "</Id>" _
                & xDevValues.OuterXml _
                & "</Packet>"))

                ' Device state is announced on every logout, matching the registering login
                ' branch.
                DeviceStateChanged(sDeviceId)

                Return New Response("SUCCESS")

            Case Else
                Return New Response("FAILURE", "COMMANDNOTSUPPORTED")
        End Select

        Return New Response("SUCCESS")

Err_:
        DealErrorSvr(Err.Description & "  @  defUser.ProcessOther")
        Resume Next
    End Function

    Public Overrides Sub RemoveHostSession(ByRef Sess As ServerTcpSession)
        On Error GoTo Err_

        Dim QMsg As QueueMessage
        ' The user and device ids are read from the session before MyBase.RemoveHostSession runs.
        Dim sUserId As String = Sess.m_Session("UserId")
        Dim sDeviceId As String = Sess.m_Session("DeviceId")

        If Len(sUserId) > 0 Then
            Dim x As dbPacket
            x = gDefSession.GetEntities(New dbFilter("UserId", sUserId))
            ' A count of at most one is taken to mean this closing session is the user's last;
            ' ForceState then pushes OFFLINE.
            If x.Count <= 1 Then
                ProcessSet(New QueueMessage("<Packet><Id>" & XmlText(sUserId) & "</Id>" _
                                         & "<Values>" _
                                         & "<ForceState/>" _
                                         & "<UserState>OFFLINE</UserState>" _
                                         & "</Values></Packet>"))
            End If
        End If

        If Len(sUserId) > 0 And Len(sDeviceId) > 0 Then
            ' Passing Sess gives the logout message a session, which ProcessOther requires.
            ProcessOther(New QueueMessage(UCDatabase.StringToPacket("<Packet><Id>" & XmlText(sUserId) & "</Id>" _
                                         & "<DeviceId>" & XmlText(sDeviceId) & "</DeviceId><Command>DeviceLogout</Command></Packet>"), Sess))
        End If

        MyBase.RemoveHostSession(Sess)

        Exit Sub

Err_:
        DealErrorSvr(Err.Description & "  @  RemoveHostSession")
        Resume Next
    End Sub

    Public Sub ProcessAvailabilityEvent(sUserId As String, xEvent As dbPacket)
        On Error GoTo Err_

        If Len(sUserId) = 0 Then Exit Sub
        If xEvent Is Nothing Then Exit Sub
        If Not xEvent.Valid Then Exit Sub

        Dim entUser As dbEntity = QuickEntity("USER", sUserId)
        Dim xAct As dbPacket, i As Integer, sDevice As String, sDeviceId As String, sValue As String

        ' Actions are read as Action1 to Action50; the first missing or invalid one ends the loop.
        For i = 1 To 50
            xAct = xEvent("Action" & i, False)
            If xAct Is Nothing Then Exit For
            If Not xAct.Valid Then Exit For

            ' Device defaults to DeskDevice; the known aliases map to user field names, and any
            ' other value is used as the field name itself.
            sDevice = UCase(xAct.Value("Device", "DeskDevice"))
            sDeviceId = ""
            sValue = xAct.Value("Destination")

            Select Case sDevice
                Case "DESKPHONE" : sDevice = "DeskDevice"
                Case "DESKPHONE2" : sDevice = "SecondDevice"
                Case "MOBILE" : sDevice = "MobileDevice"
                Case "SOFTPHONE" : sDevice = "SoftDevice"
            End Select

            If Len(sDevice) > 0 Then
                sDeviceId = entUser(sDevice)
            End If
            ' If the user field is empty, the device comes from gAvailEvents under
            ' "User<id>\<field>".
            If Len(sDeviceId) = 0 Then sDeviceId = gAvailEvents.Value("User" & sUserId & "\" & sDevice)

            Select Case xAct.Value("Action")

                Case "FORWARD"
                    ' An empty Destination turns forwarding OFF.
                    If Len(sValue) = 0 Then sValue = "OFF"
                    Queue.QuickCommand("Feature", "<Entity>Device</Entity>" _
                                & "<Filter><ShortName>" & XmlText(sDeviceId) & "</ShortName></Filter>" _
                                & "<Feature>FORWARD</Feature><State>" & XmlText(sValue) & "</State>", Nothing, Nothing)

                Case "DELAYED"

                Case "DND"
                    ' DND reads its state from State, not Destination.
                    sValue = xAct.Value("State")
                    Queue.QuickCommand("Feature", "<Entity>Device</Entity>" _
                                & "<Filter><ShortName>" & XmlText(sDeviceId) & "</ShortName></Filter>" _
                                & "<Feature>DND</Feature><State>" & XmlText(sValue) & "</State>", Nothing, Nothing)

                Case "VOLUME"

                Case "PREFERRED"
                    ' The device short name is resolved to its Id; the user's current device is
                    ' set only if that lookup finds one.
                    Dim sId As String = QuickValue("DEVICE", New dbFilter("ShortName", sDeviceId), "Id")
                    If Len(sId) > 0 Then
                        Queue.QuickCommand("Set", "<Entity>User</Entity><Id>" & XmlText(sUserId) & "</Id><Values>" _
                                & "<CurrentTel>" & XmlText(sDeviceId) & "</CurrentTel>" _
                                & "<CurrentDeviceId>" & XmlText(sId) & "</CurrentDeviceId></Values>", Nothing, Nothing)
                    End If

                Case "FEATURE"
                    Queue.QuickCommand("Feature", "<Entity>Device</Entity>" _
                                & "<Filter><ShortName>" & XmlText(sDeviceId) & "</ShortName></Filter>" _
                                & "<Feature>FEATURE</Feature><State>" & XmlText(sValue) & "</State>", Nothing, Nothing)

                Case "ABSENCE"
                    Dim xUpdate As dbPacket = New dbPacket
                    xUpdate.Value("Command") = "Set"
                    xUpdate.Value("Entity") = "USER"
                    xUpdate.Value("Id") = sUserId
                    ' ABSENCE queues a Set of the user's AbsenceText from the action's Text.
                    xUpdate.Value("Values\AbsenceText", True) = xAct.Value("Text")
                    Queue.EnqueuePacket(xUpdate, Nothing, Nothing)

                Case "MESSAGE"
                    Dim xUpdate As dbPacket = New dbPacket
                    xUpdate.Value("Command") = "CreateAndSend"
                    xUpdate.Value("Entity") = "MESSAGE"
                    ' MESSAGE sends Text to the action's Destination as a new message.
                    xUpdate.Value("Values\Destination") = sValue
                    xUpdate.Value("Values\Body") = xAct.Value("Text")
                    Queue.EnqueuePacket(xUpdate, Nothing, Nothing)

            End Select
        Next

        Exit Sub

Err_:
        DealErrorSvr(Err.Description & "  @  ProcessAvailabilityEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Escapes XML special characters so ids and values can be inserted into packet strings;
    ''' Nothing becomes "".
    ''' </summary>
    Private Shared Function XmlText(s As String) As String
        If s Is Nothing Then Return ""
        Return System.Security.SecurityElement.Escape(s)
    End Function

End Class
