' Loads a PBX driver assembly chosen by configuration, connects it, and turns its events into
' session messages and device records. Driver events come in through Equipment_Event. Information
' events are sent on at once; all other driver events, and device-added notices, go through the
' qHost queue into EquipmentEvent or MonitorDevice. EquipmentEvent handles equipment state
' changes, directory syncs, device updates, agent logins and connection events. Connection events
' are kept in the shared Connections dictionary under Connections_Lock by UpdateConnection and
' RemoveConnection. Device snapshots are queued in DeviceSnapshot and requested one at a time on
' the thread pool by SnapshotTimer. Initalize must run first, since every other method needs
' Config and Equipment.
Imports System.Threading
Imports UCClient

Public Class EquipmentHost
  Public WithEvents Equipment As Interfaces.IEquipment
  Public WithEvents Devices As Entities
  ''' <summary>
  ''' Packets queued here are handled one at a time by qHost_NextEvent, so driver events and
  ''' device-added notices take the same path into EquipmentEvent and MonitorDevice.
  ''' </summary>
  Public WithEvents qHost As New EventQueue(False)
  Public Config As UCClient.dbPacket
  Public Connected As Boolean = False
  ''' <summary>
  ''' One flat packet holds three kinds of key: "Device" &amp; device gives the agent logged in
  ''' there, "Agent" &amp; agent gives the device, and "Groups" &amp; agent gives a comma-terminated
  ''' list of ACD groups such as "A,B,".
  ''' </summary>
  Public Agents As New dbPacket
  ''' <summary>
  ''' Set on the first agent login and never cleared here; while it is set, connection events on a
  ''' device are repeated for the agent logged in on it.
  ''' </summary>
  Public AgentsUsed As Boolean = False
  Public InternationalAccess As String = ""
  Public StdAccess As String = ""
  Public CountryCode As String
  Public AreaCode As String
  Public DialingRule As String
  Public TapiRules As String
  Public OverlayCode As String
  Public TrunkAccess As String
  Public Translate As UCClient.Translation
  ''' <summary>
  ''' These capability flags are re-read from the driver's Capabilities each time it reports
  ''' CONNECTED or RECONNECTED, so the values given here only apply before the first connect.
  ''' </summary>
  Public ClearHeld As Boolean = True
  Public NoSnapshot As Boolean = False
  Public NoSnapshotTrunks As Boolean = True
  Public AutoDisconnect As Boolean = False
  Public IgnoreName As Boolean = False
  Public ReverseTrunk As Boolean = True
  Public HideConference As Boolean = False
  ''' <summary>
  ''' Holds only the digits and commas taken from the LocalAreas setting, or "*" for two partner
  ''' ids.
  ''' </summary>
  Public LocalAreas As String = ""
  ''' <summary>
  ''' Directory entries waiting to be confirmed by a device update, one sub-packet per device, named
  ''' "Dev" &amp; short name with "#" replaced by "_" and "*" by ":".
  ''' </summary>
  Private xDirectorySnap As New UCClient.dbPacket
  ''' <summary>
  ''' Short names waiting for a snapshot request. DirectoryAdd, SnapshotAdd and SnapshotTimer all
  ''' touch it, always while holding a lock on the queue itself.
  ''' </summary>
  Private DeviceSnapshot As New Queue(Of String)
  ''' <summary>
  ''' Counts DISCONNECTED updates in a row. A CONNECTED or RECONNECTED update resets it to zero, and
  ''' the ninth disconnection in a row forces a restart.
  ''' </summary>
  Private DisconnectedRetry As Integer = 0
  ''' <summary>
  ''' The PbxTypes whose driver is not named torvinia + PbxType, keyed without regard to case. The
  ''' value is the driver's root name, which is both its assembly's name and its namespace.
  ''' </summary>
  Public Shared ReadOnly Drivers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
    {"Samsung", "dorvaRo"}, {"Mitel", "zalraNor"}, {"UACSTA", "nortaNo"}, {"CSTA2", "torvaDex"}, {"Samsung2", "dorvaRo2"},
    {"Nortel", "ralsaRio"}, {"SamsungSCME", "dorvaRoSCME"}, {"MITEL3", "elteMex"}, {"NEC", "torviniaNec"}, {"LG", "torviniaLg"},
    {"ELG", "torviniaLg"}, {"Elmeg", "torviniaTapi"}, {"Evlador", "torviniaTapi"}, {"ShoreTel", "torviniaTapi"}, {"Innovaphone", "torviniaTapi"}}

  ''' <summary>
  ''' Reads the dialing settings, loads the driver named by PbxType, passes it the shared objects
  ''' and connects. Because errors resume at the next statement, one failing step is logged and the
  ''' steps after it still run.
  ''' </summary>
  Public Sub Initalize(ByVal _Config As UCClient.dbPacket)
    On Error GoTo derror

    ' A second call first disconnects the driver already loaded, before Config and Equipment are
    ' replaced.
    If Equipment IsNot Nothing Then Equipment.Disconnect()

    Config = _Config

    InternationalAccess = Config.Value("LocationArea\Country\InternationalAccess", "")
    StdAccess = Config.Value("LocationArea\Country\StdAccess", "")
    DialingRule = Config.Value("LocationArea\Area\DialingRule", "")
    OverlayCode = Config.Value("LocationArea\Area\OverlayCode", "")

    Translate = New UCClient.Translation(My.Application.Info.ProductName, Config.Value("Language", ""))
    TrunkAccess = Config.Value("TrunkAccess") ' Outgoing Trunks are forwarded to this Trunk

    Dim lLocalAreas As String = Config.Value("LocalAreas")
    LocalAreas = ""
    ' Keeps only digits and commas, one character at a time: "02 0,3a" becomes "020,3". InStr
    ' gives a position, and any position above zero counts as true.
    While Len(lLocalAreas) > 0
      If InStr("1234567890,", Left(lLocalAreas, 1)) Then LocalAreas &= Left(lLocalAreas, 1)
      lLocalAreas = Mid(lLocalAreas, 2)
    End While

    ' For these two partner ids, LocalAreas is set to "*", whatever the filtered setting held.
    Select Case UCase(GetBrandingText("PartnerId", ""))
      Case "ADP"
        LocalAreas = "*"
      Case "XARIOS"
        LocalAreas = "*"
    End Select

    CountryCode = Config.Value("LocationCountry")
    AreaCode = Config.Value("Location")
    ' InitializeLocation is only called when the country code is "86".
    If CountryCode = "86" Then InitializeLocation()
    ' TapiRules is a String, so it holds the text form of the Boolean from IsTrue.
    TapiRules = IsTrue(Config.Value("TapiRules"))

    Dim sPbxType As String = Config.Value("PbxType")
    ' Keeps only the first word of PbxType: "Samsung 7200" becomes "Samsung". Appending a space
    ' makes InStr find a match even for a single word or an empty value.
    sPbxType = Left(sPbxType, InStr(sPbxType & " ", " ") - 1)
    If UCase(sPbxType) = "DEMO" Then TrunkAccess = "" ' Don't forwared any outgoing calls to a trunk if we are in demo move

    ' For PbxType X, the driver is class torviniaX.Equipment in torviniaX.dll under CurrPath, or
    ' the root name that Drivers gives for X: "CSTA2" loads torvaDex.Equipment from torvaDex.dll.
    Dim sDriver As String = Nothing
    ' The Drivers lookup ignores case, but the fallback name keeps the case from the
    ' configuration.
    If Not Drivers.TryGetValue(sPbxType, sDriver) Then sDriver = "torvinia" & sPbxType
    Dim sNetObjectType As String = sDriver & ".Equipment"

    Dim sDllFile As String
    sDllFile = CurrPath & sDriver & ".dll"

    ' If no object is created, the method returns before Connect and Equipment stays Nothing. The
    ' other methods check for Nothing before they use it.
    Equipment = CreateNetObjectFrom(sDllFile, sNetObjectType)
    If Equipment Is Nothing Then Exit Sub

    Equipment.Initialize(Config)
    ' An explicit Debug setting wins. Without one, the level is 5 when the command line contains
    ' "-debug" in any case, and 0 otherwise.
    Equipment.DebugMode = Config.Value("Debug", IIf(InStr(Command, "-debug", CompareMethod.Text) > 0, 5, 0))
    AutoDisconnect = IsTrue(Config.Value("AutoDisconnect"))
    IgnoreName = IsTrue(Config.Value("IgnoreName", "1"))

    ' Any nonzero debug level makes sure a Log folder exists beside the application.
    If Equipment.DebugMode Then
      If Not My.Computer.FileSystem.DirectoryExists(My.Application.Info.DirectoryPath & "\Log") Then My.Computer.FileSystem.CreateDirectory(My.Application.Info.DirectoryPath & "\Log")
    End If

    ' These objects are handed over before Connect, so the driver already has them when its first
    ' events arrive.
    Equipment.SetProperty("Translation", Translate)
    Equipment.SetProperty("Devices", Devices)
    Equipment.SetProperty("Tenants", Tenants)
    Equipment.SetProperty("Branding", Branding)
    If Branding IsNot Nothing Then
      ' Only under SERVICECHECK licensing is the Serial from the SYSTEMPAGE record with Id
      ' TAPIOPTIONS passed to the driver.
      If UCase(Branding.GetText("Licensing", "")) = "SERVICECHECK" Then
        Dim submitSerial As dbResult = scSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "TAPIOPTIONS"))
        Equipment.SetProperty("Serial", submitSerial.FirstEntity.Value("Serial"))
      End If
    End If

    ' Go online
    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\UC", "PasswordFail", "0")

    ' The driver's connect result arrives later, as an EQUIPMENT Update event handled in
    ' EquipmentEvent.
    Connect()

    Exit Sub
derror:
    DealError(Err.Description & "  @  EquipmentHost_Initalize")
    Resume Next
  End Sub

  ''' <summary>
  ''' When the driver asks for an exclusive start, the equipment claims the registry key
  ''' HKLM\Software\UC\Exclusive (Id and Time) before connecting. That way only one equipment on the
  ''' machine starts at a time. The claim is released when EquipmentEvent sees CONNECTED.
  ''' </summary>
  Public Sub Connect()
    On Error GoTo derror
    Dim sEquipmentId As String = Config.Id
    Dim bExclusiveStart As Boolean

    If Equipment Is Nothing Then Exit Sub
    bExclusiveStart = Equipment.GetProperty("ExclusiveStart")
    If bExclusiveStart Then
      ' Kept between calls. Each deferral lowers it by one, so calls 1 to 29 back off and call 30
      ' takes the claim even if another claim is still fresh.
      Static ExclusiveWait As Integer = 30
      Dim lExclusiveId As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\UC\Exclusive", "Id", "")
      Dim lExclusiveTime As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\UC\Exclusive", "Time", "")
      ' The wait applies only when another equipment's Id holds the key. An empty key, or this
      ' equipment's own Id, goes straight to claiming.
      If Len(lExclusiveId) > 0 And lExclusiveId <> sEquipmentId Then
CheckExclusive:
        If Len(lExclusiveTime) > 0 Then
          ' A claim younger than 300 seconds is respected. An older claim, or one with no Time, is
          ' treated as stale and taken over.
          If DateDiff(DateInterval.Second, CDate(lExclusiveTime), Now) < 300 Then
            ExclusiveWait -= 1
            If ExclusiveWait > 0 Then
              ' Sends the WAITING state, then a second message with the state cleared and a text
              ' for the user, and returns without connecting.
              Dim sendState As New dbValues("Entity=Equipment,Command=Set,Id=" & sEquipmentId & ",Values\State=WAITING")
              scSession.Send(sendState)
              sendState.Value("Values\State") = Nothing
              sendState.Value("Values\Text") = "Waiting for other equipment to connect first. Will retry again soon automatically."
              scSession.Send(sendState)
              Exit Sub
            End If
          End If
        End If
      End If
      ' Writes the claim, waits, and reads it back. If another process wrote its own Id in the
      ' meantime, control jumps back to CheckExclusive with the values just read.
      My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\UC\Exclusive", "Id", sEquipmentId)
      My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\UC\Exclusive", "Time", Now.ToString)
      Thread.Sleep(500) ' Wait 1/2 a second
      lExclusiveId = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\UC\Exclusive", "Id", "")
      lExclusiveTime = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\UC\Exclusive", "Time", "")
      If Len(lExclusiveId) > 0 And lExclusiveId <> sEquipmentId Then GoTo CheckExclusive
    End If

    ' Reached once there is no exclusive start, the claim has held, or the wait count has run out.
    Equipment.Connect()
    Exit Sub
derror:
    DealError(Err.Description & "  @  Connect")
    Resume Next
  End Sub

  ''' <summary>
  ''' Returns a FAILURE result with NOSESSION when no driver is loaded, instead of calling Nothing.
  ''' </summary>
  Public Function GetDirectory() As dbResult
    On Error GoTo derror
    If Equipment Is Nothing Then Return New dbResult("FAILURE", "NOSESSION")
    GetDirectory = Equipment.GetDirectory

    Exit Function
derror:
    DealError(Err.Description & "  @  GetDirectory")
    Resume Next
  End Function

  ''' <summary>
  ''' Clears every device's Monitored flag before disconnecting. MonitorDevice skips devices still
  ''' flagged, so without this they would not be monitored again after a reconnect.
  ''' </summary>
  Public Sub Disconnect()
    On Error GoTo derror

    If Equipment Is Nothing Then Exit Sub

    ' Clear monitor flags
    SyncLock Devices
      For Each d As dbPacket In Devices
        d.Value("Monitored") = "0"
      Next
    End SyncLock

    Equipment.Disconnect()

    Exit Sub
derror:
    DealError(Err.Description & "  @  Disconnect")
    Resume Next
  End Sub

  ''' <summary>
  ''' Dispatches queued packets by Source. Device-added notices look the device up again because it
  ''' may be gone by the time the packet is handled. Then they start monitoring it and ask the
  ''' session to host it, so its name is learned.
  ''' </summary>
  Private Sub qHost_NextEvent(ByVal pEvent As dbPacket) Handles qHost.NextEvent
    On Error GoTo derror
    Dim dDevice As Entity

    ' Use Select Case so all cases are evaluated
    Select Case UCase(pEvent.Value("Source"))
      Case "EQUIPMENT"
        EquipmentEvent(pEvent)
      Case "DEVICES"
        Select Case UCase(pEvent.Value("Command"))
          Case "ADDED"
            dDevice = Devices.Item(pEvent.Value("Id"))
            If dDevice Is Nothing Then Exit Sub
            MonitorDevice(dDevice)
            ' Learn Device Name on creation
            scSession.dbHost("DEVICE", "", New dbHosts(pEvent.Value("Id") & "="), Nothing, "Ignore") ' Monitor all devices to get Device_Name 
        End Select
    End Select

    Exit Sub
derror:
    DealError(Err.Description & "  @  qHost_NextEvent")
    Resume Next
  End Sub

  ''' <summary>
  ''' Only queues a notice here. Monitoring and the session request run later in qHost_NextEvent,
  ''' outside the Devices collection's Added event.
  ''' </summary>
  Private Sub Devices_Added(ByVal sEntityId As String, ByVal _Entity As Entity) Handles Devices.Added
    On Error GoTo derror
    Dim qEvent As New dbPacket("Packet")

    qEvent.Value("Source") = "Devices"
    qEvent.Value("Command") = "Added"
    qEvent.Value("Id") = sEntityId
    qHost.EnqueuePacket(qEvent)
    Exit Sub
derror:
    DealError(Err.Description & "  @  Devices_Added")
    Resume Next
  End Sub

  ''' <summary>
  ''' INFORMATION events skip the queue: they are rewritten in place into a Set command on this
  ''' equipment and sent at once. Every other event is marked Source=Equipment and queued.
  ''' </summary>
  Private Sub Equipment_Event(ByVal xPacket As dbPacket) Handles Equipment.EquipmentEvent
    On Error GoTo derror

    Select Case UCase(xPacket.Value("Event"))
      Case "INFORMATION"
        xPacket.Rename("Packet")
        xPacket.Value("Event") = ""
        xPacket.Value("Entity") = "EQUIPMENT"
        xPacket.Value("Command") = "Set"
        xPacket.Value("Id") = Config.Id
        scSession.Send(xPacket.OuterXml)

      Case Else
        xPacket.Value("Source") = "Equipment"
        qHost.EnqueuePacket(xPacket)
    End Select

    Exit Sub
derror:
    DealError(Err.Description & "  @  Equipment_EquipmentEvent")
    Resume Next
  End Sub

  ''' <summary>
  ''' Handles one driver event by Entity and Event. Under EQUIPMENT it covers state changes
  ''' (connect, reconnect, disconnect, restart) and directory syncs. Under DEVICE it covers create,
  ''' update and agent login and logout. Under CONNECTION it covers connection updates and removals.
  ''' After EQUIPMENT events, a restart re-monitors every device or marks them all OFFLINE. When
  ''' connected, it can also pull the driver's directory and feed it back into this method.
  ''' </summary>
  Friend Sub EquipmentEvent(ByVal Packet As dbPacket)
    On Error GoTo derror
    ' Remembers which Config object the automatic directory pull last ran for, so the pull happens
    ' once per Config object. The two are compared by reference.
    Static Equipment_LastConfig As New UCClient.dbPacket
    Dim bRestart As Boolean = False
    Dim hosts As New dbHosts
    ' These variables are reused with other meanings: in the directory loops, sState holds the
    ' truncated short name, sGroups the tenant short name, and sWaiting the tenant's full name.
    Dim sState, sDevice, sConnection, sAgent, sGroups, sWaiting As String
    Dim xOptions As dbPacket = Nothing
    Dim xValues As dbPacket
    Dim xFilter As dbFilter
    Dim xValues2 As dbValues
    Dim sShortName As String
    Dim xResult As dbResult
    Dim xPacket2 As dbPacket
    Dim dDevice, dDevice2 As Entity
    Dim xDevice As dbPacket
    Dim xDevice2, xDevice3 As Entity
    Dim xDirectory As dbPacket
    Dim xDirectoryEntry As dbPacket

    ' Use Select Case so all cases are evaluated
    Select Case UCase(Packet.Value("Entity"))
      Case "EQUIPMENT"
        Select Case UCase(Packet.Value("Event"))
          Case "UPDATE"
            xValues = Packet.SubPacket("Values", True)
            sState = xValues.Value("State")

            Select Case sState
              ' Config receives CONNECTED, but sState keeps RECONNECTED. That value is still what
              ' gets sent and what triggers clearing the Monitored flags.
              Case "CONNECTED", "RECONNECTED"
                DisconnectedRetry = 0
                xValues.Value("State") = "CONNECTED"
                ' Clears the exclusive claim only if this equipment owns it, which lets an
                ' equipment waiting in Connect go ahead.
                If Config.Id = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\UC\Exclusive", "Id", "") Then
                  My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\UC\Exclusive", "Id", "")
                  My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\UC\Exclusive", "Time", "")
                End If

                ' ReverseTrunk defaults to on and NoSnapshotTrunks to "1" when the driver leaves
                ' them out. The NoSnapshot setting in Config can turn NoSnapshot on but never off.
                xOptions = CType(Equipment.GetProperty("Capabilities"), dbPacket)
                ReverseTrunk = IsTrue(xOptions.Value("ReverseTrunk", "Yes"))
                ClearHeld = IsTrue(xOptions.Value("ClearHold"))
                NoSnapshot = IsTrue(xOptions.Value("NoSnapshot"))
                If IsTrue(Config.Value("NoSnapshot")) Then NoSnapshot = True
                NoSnapshotTrunks = IsTrue(xOptions.Value("NoSnapshotTrunks", "1"))

                ' After a reconnect every device is flagged unmonitored, so the restart loop below
                ' monitors all of them again.
                If sState = "RECONNECTED" Then
                  bRestart = True
                  For Each xPacket2 In Devices
                    xPacket2.Value("Monitored") = "0"
                  Next xPacket2
                End If
                ' The first CONNECTED after being offline also runs the restart loop, so each
                ' device is monitored.
                If Not Connected Then
                  bRestart = True
                  Connected = True
                End If

              ' Exit Select leaves only the inner Select, so the Config merge and the state
              ' message below still run. Disconnections 1 to 8 just mark the equipment offline.
              ' The ninth, or any disconnection when PbxName matches the tested value, becomes
              ' RESTARTING.
              Case "DISCONNECTED"
                bRestart = True
                Connected = False
                DisconnectedRetry += 1
                If DisconnectedRetry <= 8 Then
                  If Not UCase(Config.Value("PbxName")) = "SAMSUNG OFFICESERV" Then Exit Select
                End If
                ' Both the merged values and sState become RESTARTING, and Restart=1 is added to
                ' the packet that is sent.
                xValues.Value("State") = "RESTARTING"
                sState = "RESTARTING"
                Packet.Value("Values\Restart") = "1"

              Case "RESTARTING"
                Connected = False
            End Select

            ' The Config merge may change AutoDisconnect or HideConference, so both are read again
            ' here. A third partner id always hides conferences.
            Config.Merge(xValues, False)
            AutoDisconnect = IsTrue(Config.Value("AutoDisconnect"))
            HideConference = IsTrue(Config.Value("HideConference"))
            If GetBrandingText("PartnerId", "") = "QGATE" Then HideConference = True

            ' An update with no State only gets merged into Config, without any message. CONNECTED
            ' sends two messages: the state, then the capabilities with the state field cleared.
            If Len(sState) <> 0 Then
              Packet.Rename("Packet")
              Packet.Value("Entity") = "EQUIPMENT"
              Packet.Value("Command") = "Set"
              Packet.Value("Id") = Config.Id
              Packet.Value("Values\State") = sState
              scSession.Send(Packet.OuterXml)
              Packet.Value("Values\State") = ""
              If xOptions IsNot Nothing Then
                Packet.SubPacket("Values\Capabilities", False) = xOptions
                scSession.Send(Packet.OuterXml)
              End If

              ' End stops the whole process after the session is closed. The pauses on either side
              ' give the last messages and the close time to go out.
              If sState = "RESTARTING" Then
                Thread.Sleep(1000)
                scSession.Close()
                Thread.Sleep(1000)
                End ' Restart control
              End If
              ' NOLICENSE returns before the packet is merged into Config and before devices are
              ' re-monitored or marked offline.
              If sState = "NOLICENSE" Then Exit Sub
            End If

            ' Merges the whole rewritten packet, not just its Values.
            Config.Merge(Packet, False)

          Case "INFORMATION", "ERROR"
            Packet.Rename("Packet")
            Packet.Value("Event") = ""
            Packet.Value("Entity") = "EQUIPMENT"
            Packet.Value("Command") = "Set"
            Packet.Value("Id") = Config.Id
            scSession.Send(Packet.OuterXml)

          ' Each section of the directory creates the devices that are missing, with class types
          ' DE, DT, DS, DG, DA and DP in order. Devices that already exist and have UsePbxName set
          ' only get their name and details refreshed, and only when these differ.
          Case "DIRECTORY"
            xValues2 = New UCClient.dbValues
            For Each xValues In Packet.SubPacket("Extensions", False).SubPackets
              ' Check for existing device
              sState = Left(xValues.Value("ShortName"), MaxNameLength)
              ' Tenant short name: WordsOnly of the Tenant value with commas removed, cut to 20
              ' characters.
              sGroups = Left(Replace(WordsOnly(xValues.Value("Tenant"), True), ",", ""), 20)
              sWaiting = xValues.Value("Tenant")

              xFilter = New dbFilter("ShortName", sState)
              ' A UserId, when present, replaces ShortName as the match key.
              If Len(xValues.Value("UserId")) > 0 Then xFilter = New dbFilter("UserId", xValues.Value("UserId"))
              dDevice = Nothing

              dDevice = Devices(xFilter)

              ' Tenant matching only runs when some tenant already exists. With no tenants at all,
              ' no tenant is created and the device match ignores tenants.
              If Len(sGroups) > 0 Then
                If Tenants.Count > 0 Then
                  SyncLock Tenants
                    dDevice2 = Tenants("ShortName", sGroups)
                  End SyncLock
                  If dDevice2 IsNot Nothing Then
                    xValues.Value("TenantId") = dDevice2.Value("Id")
                  Else
                    xValues2 = New UCClient.dbValues
                    xValues2.Value("ShortName") = sGroups
                    xValues2.Value("Name") = sWaiting
                    xResult = scSession.dbCreate("TENANT", xValues2)
                    xValues.Value("TenantId") = xResult.Value("Id")
                  End If
                  ' Narrows the device match to the tenant as well, so the same extension number
                  ' can exist once per tenant.
                  xFilter.Add("TenantId", xValues.Value("TenantId"))
                  dDevice = Devices(xFilter)
                End If
              End If

              ' Entries with no short name are skipped in every section.
              If Len(sState) = 0 Then
                ' Ignore it


              ElseIf dDevice Is Nothing Then
                ' Extensions and trunks marked Tentative are held back in the snapshot list
                ' instead of being created, unless ForceAll is set.
                xValues2 = New UCClient.dbValues("ClassType=DE,EquipmentId=" & Config.Id & ",ShortName=" & sState & ",UsePbxName=1,DontMonitor=" & xValues.Value("DontMonitor"))
                xValues2.Value("Name") = Left(xValues.Value("Name", "Ext " & sState), MaxNameLength)
                xValues2.Value("Department") = xValues.Value("Department")
                xValues2.Value("DDI") = xValues.Value("DDI")
                xValues2.Value("UserId") = xValues.Value("UserId")
                xValues2.Value("TenantId") = xValues.Value("TenantId")
                If IsTrue(xValues.Value("Analog")) Then xValues2.Value("Analog") = "1"
                If IsTrue(xValues.Value("Hide")) Then xValues2.Value("Hide") = "1"
                If IsTrue(xValues.Value("MainNumber")) Then xValues2.Value("MainNumber") = "1"
                If IsTrue(xValues.Value("IgnoreAnswer")) Then xValues2.Value("IgnoreAnswer") = "1"
                DirectoryAdd(sState, xValues2, Not xValues.HasValue("Tentative"))

              ElseIf IsTrue(dDevice.Value("UsePbxName", "0")) Then
                ' "###" is returned only when the entry has no Name, and then nothing is changed.
                Dim sName As String = Left(xValues.Value("Name", "###"), MaxNameLength)
                If sName = "###" Then
                Else
                  ' Names are compared in upper case and only over the length of the PBX name. A
                  ' stored "Reception Desk" against an incoming "Reception" counts as equal, so a
                  ' longer name edited by hand is kept.
                  If UCase(sName) & "###" & xValues.Value("Department") & "###" & xValues.Value("DDI") & "###" & xValues.Value("UserId") & "###" & xValues.Value("TenantId") <> Left(UCase(dDevice.Value("Name")), Len(sName)) & "###" & dDevice.Value("Department") & "###" & dDevice.Value("DDI") & "###" & dDevice.Value("UserId") & "###" & dDevice.Value("TenantId") Then
                    xValues2 = New UCClient.dbValues
                    xValues2.Value("Name") = sName
                    xValues2.Value("Department") = xValues.Value("Department")
                    xValues2.Value("DDI") = xValues.Value("DDI")
                    xValues2.Value("UserId") = xValues.Value("UserId")
                    xValues2.Value("TenantId") = xValues.Value("TenantId")
                    scSession.dbSet("DEVICE", New dbFilter("Id", dDevice.Id), xValues2)
                  End If
                End If
              End If
            Next xValues
            ' Trunks, speed dials, groups, agents and parks are matched by ShortName alone,
            ' without UserId or tenant.
            For Each xValues In Packet.SubPacket("Trunks", False).SubPackets
              ' Check for existing device
              sShortName = UCase(xValues.Value("ShortName"))
              sState = Left(sShortName, MaxNameLength)
              dDevice = Nothing

              dDevice = Devices("ShortName", sState)

              If Len(sState) = 0 Then
                ' Ignore it

              ElseIf Devices("ShortName", sState) Is Nothing Then
                ' The Devices lookup just above is repeated in this test. A new trunk carries
                ' Name, Department and DDI, and is held back when Tentative, the same as
                ' extensions.
                xValues2 = New UCClient.dbValues("ClassType=DT,EquipmentId=" & Config.Id & ",ShortName=" & sState & ",UsePbxName=1,DontMonitor=" & xValues.Value("DontMonitor"))
                xValues2.Value("Name") = Left(xValues.Value("Name", "Trunk " & sState), MaxNameLength)
                xValues2.Value("Department") = xValues.Value("Department")
                xValues2.Value("DDI") = xValues.Value("DDI")
                ' The forcing flag is the inverse of Tentative. The speed dial, group, agent and
                ' park sections below always pass True.
                DirectoryAdd(sState, xValues2, Not xValues.HasValue("Tentative"))

              ElseIf IsTrue(dDevice.Value("UsePbxName", "0")) Then
                Dim sName As String = Left(xValues.Value("Name", "###"), MaxNameLength)
                If sName = "###" Then
                Else
                  If UCase(sName) & "###" & xValues.Value("Department") & "###" & xValues.Value("DDI") <> Left(UCase(dDevice.Value("Name")), Len(sName)) & "###" & dDevice.Value("Department") & "###" & dDevice.Value("DDI") Then
                    xValues2 = New UCClient.dbValues
                    xValues2.Value("Name") = sName
                    xValues2.Value("Department") = xValues.Value("Department")
                    xValues2.Value("DDI") = xValues.Value("DDI")
                    scSession.dbSet("DEVICE", New dbFilter("Id", dDevice.Id), xValues2)
                  End If
                End If
              End If
            Next xValues
            For Each xValues In Packet.SubPacket("Speeddials", False).SubPackets
              ' Check for existing device
              sShortName = UCase(xValues.Value("ShortName"))
              sState = Left(sShortName, MaxNameLength)
              dDevice = Nothing

              dDevice = Devices("ShortName", sState)

              If Len(sState) = 0 Then
                ' Ignore it

              ElseIf Devices("ShortName", sState) Is Nothing Then
                xValues2 = New UCClient.dbValues("ClassType=DS,EquipmentId=" & Config.Id & ",ShortName=" & sState & ",UsePbxName=1,DontMonitor=" & xValues.Value("DontMonitor"))
                xValues2.Value("Name") = Left(xValues.Value("Name", "Speed dial " & sState), MaxNameLength)
                xValues2.Value("Department") = xValues.Value("Department")
                xValues2.Value("DDI") = xValues.Value("DDI")
                ' Speed dials are always created at once, whether or not they are marked
                ' Tentative.
                DirectoryAdd(sState, xValues2, True)

              ElseIf IsTrue(dDevice.Value("UsePbxName", "0")) Then
                Dim sName As String = Left(xValues.Value("Name", "###"), MaxNameLength)
                If sName = "###" Then
                Else
                  If UCase(sName) & "###" & xValues.Value("Department") & "###" & xValues.Value("DDI") <> Left(UCase(dDevice.Value("Name")), Len(sName)) & "###" & dDevice.Value("Department") & "###" & dDevice.Value("DDI") Then
                    xValues2 = New UCClient.dbValues
                    xValues2.Value("Name") = sName
                    xValues2.Value("Department") = xValues.Value("Department")
                    xValues2.Value("DDI") = xValues.Value("DDI")
                    scSession.dbSet("DEVICE", New dbFilter("Id", dDevice.Id), xValues2)
                  End If
                End If
              End If
            Next xValues
            ' Groups follow the same create-or-refresh rules as speed dials.
            For Each xValues In Packet.SubPacket("Groups", False).SubPackets
              ' Check for existing device
              sShortName = UCase(xValues.Value("ShortName"))
              sState = Left(sShortName, MaxNameLength)
              dDevice = Nothing

              dDevice = Devices("ShortName", sState)

              If Len(sState) = 0 Then
                ' Ignore it

              ElseIf Devices("ShortName", sState) Is Nothing Then
                xValues2 = New UCClient.dbValues("ClassType=DG,EquipmentId=" & Config.Id & ",ShortName=" & sState & ",UsePbxName=1,DontMonitor=" & xValues.Value("DontMonitor"))
                xValues2.Value("Name") = Left(xValues.Value("Name", "Group " & sState), MaxNameLength)
                xValues2.Value("Department") = xValues.Value("Department")
                xValues2.Value("DDI") = xValues.Value("DDI")
                DirectoryAdd(sState, xValues2, True)

              ElseIf IsTrue(dDevice.Value("UsePbxName", "0")) Then
                Dim sName As String = Left(xValues.Value("Name", "###"), MaxNameLength)
                If sName = "###" Then
                Else
                  If UCase(sName) & "###" & xValues.Value("Department") & "###" & xValues.Value("DDI") <> Left(UCase(dDevice.Value("Name")), Len(sName)) & "###" & dDevice.Value("Department") & "###" & dDevice.Value("DDI") Then
                    xValues2 = New UCClient.dbValues
                    xValues2.Value("Name") = sName
                    xValues2.Value("Department") = xValues.Value("Department")
                    xValues2.Value("DDI") = xValues.Value("DDI")
                    scSession.dbSet("DEVICE", New dbFilter("Id", dDevice.Id), xValues2)
                  End If
                End If
              End If
            Next xValues
            ' Agents follow the same rules. Devices created at agent login in EquipmentEvent use
            ' the same DA class type.
            For Each xValues In Packet.SubPacket("Agents", False).SubPackets
              ' Check for existing device
              sShortName = UCase(xValues.Value("ShortName"))
              sState = Left(sShortName, MaxNameLength)
              dDevice = Nothing

              dDevice = Devices("ShortName", sState)

              If Len(sState) = 0 Then
                ' Ignore it

              ElseIf Devices("ShortName", sState) Is Nothing Then
                xValues2 = New UCClient.dbValues("ClassType=DA,EquipmentId=" & Config.Id & ",ShortName=" & sState & ",UsePbxName=1,DontMonitor=" & xValues.Value("DontMonitor"))
                xValues2.Value("Name") = Left(xValues.Value("Name", "Agent " & sState), MaxNameLength)
                xValues2.Value("Department") = xValues.Value("Department")
                xValues2.Value("DDI") = xValues.Value("DDI")
                DirectoryAdd(sState, xValues2, True)

              ElseIf IsTrue(dDevice.Value("UsePbxName", "0")) Then
                Dim sName As String = Left(xValues.Value("Name", "###"), MaxNameLength)
                If sName = "###" Then
                Else
                  If UCase(sName) & "###" & xValues.Value("Department") & "###" & xValues.Value("DDI") <> Left(UCase(dDevice.Value("Name")), Len(sName)) & "###" & dDevice.Value("Department") & "###" & dDevice.Value("DDI") Then
                    xValues2 = New UCClient.dbValues
                    xValues2.Value("Name") = sName
                    xValues2.Value("Department") = xValues.Value("Department")
                    xValues2.Value("DDI") = xValues.Value("DDI")
                    scSession.dbSet("DEVICE", New dbFilter("Id", dDevice.Id), xValues2)
                  End If
                End If
              End If
            Next xValues
            ' Parks follow the same rules, except that a new park gets no DDI, although the
            ' refresh below still compares it.
            For Each xValues In Packet.SubPacket("Parks", False).SubPackets
              ' Check for existing device
              sShortName = UCase(xValues.Value("ShortName"))
              sState = Left(sShortName, MaxNameLength)
              dDevice = Nothing

              dDevice = Devices("ShortName", sState)

              If Len(sState) = 0 Then
                ' Ignore it

              ElseIf Devices("ShortName", sState) Is Nothing Then
                xValues2 = New UCClient.dbValues("ClassType=DP,EquipmentId=" & Config.Id & ",ShortName=" & sState & ",UsePbxName=1,DontMonitor=" & xValues.Value("DontMonitor"))
                xValues2.Value("Name") = Left(xValues.Value("Name", "Park " & sState), MaxNameLength)
                xValues2.Value("Department") = xValues.Value("Department")
                ' Parks are always created at once, like the three sections before them.
                DirectoryAdd(sState, xValues2, True)

              ElseIf IsTrue(dDevice.Value("UsePbxName", "0")) Then
                Dim sName As String = Left(xValues.Value("Name", "###"), MaxNameLength)
                If sName = "###" Then
                Else
                  If UCase(sName) & "###" & xValues.Value("Department") & "###" & xValues.Value("DDI") <> Left(UCase(dDevice.Value("Name")), Len(sName)) & "###" & dDevice.Value("Department") & "###" & dDevice.Value("DDI") Then
                    xValues2 = New UCClient.dbValues
                    xValues2.Value("Name") = sName
                    xValues2.Value("Department") = xValues.Value("Department")
                    xValues2.Value("DDI") = xValues.Value("DDI")
                    scSession.dbSet("DEVICE", New dbFilter("Id", dDevice.Id), xValues2)
                  End If
                End If
              End If
            Next xValues
        End Select

        ' Runs after a restart-type state change. When connected, each device is monitored again.
        ' When offline, each device is marked and reported OFFLINE. The ids of all devices are
        ' gathered for the host request below.
        If bRestart And Devices IsNot Nothing Then
          For Each xDevice In Devices
            hosts.Add(xDevice.Value("Id"), "")
            If xDevice IsNot Nothing Then
              If Connected Then
                MonitorDevice(xDevice)
              Else
                xDevice.Value("State") = "OFFLINE"
                scSession.Send(New dbValues("Entity=Device,Command=Set,Id=" & xDevice.Id & ",Values\State=OFFLINE"))
              End If
            End If
          Next xDevice
        End If

        ' The host request lists devices only when a restart ran in this call; otherwise the list
        ' is empty.
        If Connected Then
          scSession.dbHost("DEVICE", "", hosts)
          ' With AutoCreate on, the driver's directory is pulled once per Config object and
          ' handled by a recursive call as a Directory event.
          If IsTrue(Config.Value("AutoCreate")) And Config IsNot Equipment_LastConfig Then
            Equipment_LastConfig = Config
            xResult = Equipment.GetDirectory()
            If xResult.Success Then
              xResult.Packet.Value("Entity") = "EQUIPMENT"
              xResult.Packet.Value("Event") = "Directory"
              EquipmentEvent(xResult.Packet)
            End If
          End If
        End If

      Case "DEVICE"
        ' Collects the fields to send for the device. It is sent only if something was added.
        xDirectory = New dbPacket
        ' Get Device name from packet (some protocols will return name without prefix)
        sDevice = Packet.Value("Device")
        ' Check for existing device
        Select Case UCase(Packet.Value("Event"))
          ' CREATE only acts on a short name that is not yet known. ClassType defaults to DE, and
          ' Tentative entries go to the snapshot list instead of being created.
          Case "CREATE"
            xDevice2 = Devices("ShortName", sDevice)
            If xDevice2 Is Nothing Then
              xDirectory.Value("ClassType") = Packet.Value("ClassType", "DE")
              xDirectory.Value("EquipmentId") = Config.Id
              xDirectory.Value("Name") = Packet.Value("Name", "Ext " & sDevice)
              xDirectory.Value("UserId") = Packet.Value("UserId")
              xDirectory.Value("DDI") = Packet.Value("DDI")
              DirectoryAdd(sDevice, xDirectory, Not Packet.HasValue("Tentative"))
            End If

          Case "UPDATE"
            xDevice2 = Devices("ShortName", sDevice)
            ' The reported device may be a UserId instead of a ShortName, so both are tried.
            If xDevice2 Is Nothing Then xDevice2 = Devices("UserId", sDevice)
            sState = UCase(Packet.Value("State"))
            If xDevice2 Is Nothing Then
              ' Create a new device in the directory
              xDirectoryEntry = xDirectorySnap.SubPacket("Dev" & Replace(Replace(sDevice, "#", "_"), "*", ":"), False)
              ' An unknown device is created only when the driver sets Force, or when a valid
              ' entry is pending in xDirectorySnap, usually left there by DirectoryAdd for a
              ' tentative entry.
              If Not IsTrue(Packet.Value("Force")) Then
                If xDirectoryEntry Is Nothing Then
                  Exit Sub
                ElseIf Not xDirectoryEntry.Valid Then
                  Exit Sub
                End If
              End If
              ' An OFFLINE or MISSING report never creates a device.
              If sState = "OFFLINE" Or sState = "MISSING" Then
                Exit Sub
              End If

              ' Creates the device from the pending entry and drops that entry. Then it looks the
              ' device up again; if the new device is not yet in Devices, the update is dropped.
              If IsTrue(Config.Value("AutoCreate")) Then
                If Not xDirectoryEntry.HasValue("ClassType") Then xDirectoryEntry.Value("ClassType") = "DE" ' default to Line
                xDirectoryEntry.Value("EquipmentId") = Config.Id
                DirectoryAdd(sDevice, xDirectoryEntry, True)
                xDirectorySnap.Remove("Dev" & Replace(Replace(sDevice, "#", "_"), "*", ":"))
                xDevice2 = Devices("ShortName", sDevice)
              End If
              If xDevice2 Is Nothing Then
                Exit Sub
              End If
            End If
            sShortName = Packet.Value("Name")
            ' The PBX name replaces the stored one only with UsePbxName set, and only when the
            ' stored name does not start with the reported one.
            If Len(sShortName) > 0 And Left(xDevice2.Value("Name"), Len(sShortName)) <> sShortName Then
              If IsTrue(xDevice2.Value("UsePbxName", "0")) Then xDirectory.Value("Values\Name") = sShortName
            End If
            ' A state is sent when it changed. ONHOOK is always sent again, because it also clears
            ' the device's connections below.
            If Len(sState) > 0 And (xDevice2.Value("State") <> sState Or sState = "ONHOOK") Then xDirectory.Value("Values\State") = sState
            ' if state changes from - to + then do a "snapshot"
            xDirectory.Value("Values\UserId") = Packet.Value("UserId")
            xDirectory.Value("Values\DndState") = Packet.Value("DndState")
            xDirectory.Value("Values\Availability") = Packet.Value("Availability")
            xDirectory.Value("Values\MessageState") = Packet.Value("MessageState")
            xDirectory.Value("Values\ForwardState") = Packet.Value("ForwardState")
            xDirectory.Value("Values\ForwardIntState") = Packet.Value("ForwardIntState")
            If Packet.HasValue("NewShortName") Then xDirectory.Value("Values\ShortName") = Packet.Value("NewShortName")
            If Packet.HasValue("AgentState") Then xDirectory.Value("Values\AgentState", True) = Packet.Value("AgentState")
            If Packet.HasValue("Reason") Then xDirectory.Value("Values\Reason", True) = Packet.Value("Reason")
            If Packet.HasValue("AcdGroups") Then xDirectory.Value("Values\AcdGroups", True) = Packet.Value("AcdGroups")
            If Packet.HasValue("Handset") Then xDirectory.Value("Values\Handset", True) = Packet.Value("Handset")
            If Packet.HasValue("Context") Then xDirectory.Value("Values\Context", True) = Packet.Value("Context")
            If Packet.HasValue("Capabilities") Then xDirectory.Value("Values\Capabilities", True) = Packet.Value("Capabilities")
            ' An ONLINE report on a device already ONHOOK is ignored. Otherwise it asks for a
            ' snapshot so the device's calls are learned.
            If Len(sState) > 0 Then
              If sState = "ONLINE" Then
                If xDevice2.Value("State") = "ONHOOK" Then Exit Sub
                Packet.Value("State") = "UNKNOWN"
                SnapshotAdd(xDevice2)
              End If
            End If

            If xDirectory.Count > 0 Then
              ' Before ONHOOK or OFFLINE is sent, the device's connections are cleared, unless
              ' snapshots are off. If RemoveConnections keeps a held or ringing call (ClearHeld
              ' off), the whole device update is held back.
              If (sState = "ONHOOK" Or sState = "OFFLINE") And Not NoSnapshot Then
                If Not RemoveConnections(xDevice2) Then Exit Sub
              End If

              xDirectory.Value("Entity") = "Device"
              xDirectory.Value("Command") = "Set"
              xDirectory.Value("Id") = xDevice2.Id
              scSession.Send(xDirectory)

            End If

          Case "DND"
            sState = UCase(Packet.Value("State"))

          Case "MESSAGE"
            sState = UCase(Packet.Value("State"))

          Case "FORWARD"
            sState = UCase(Packet.Value("State"))


          Case "AGENTLOGIN"
            ' Agent events are ignored unless gACD is set.
            If gACD = False Then Exit Sub
            sAgent = Packet.Value("Agent")
            sGroups = Packet.Value("AcdGroup")
            ' With no Agent given, the device itself is the agent, and an agent logging in on its
            ' own device is ignored.
            If Len(sAgent) = 0 Then sAgent = sDevice
            If sDevice = sAgent Then Exit Sub
            xDevice2 = Devices("ShortName", sDevice)
            If xDevice2 Is Nothing Then xDevice2 = Devices("UserId", sDevice)
            xDevice3 = Devices("ShortName", sAgent)
            If xDevice2 Is Nothing Then Exit Sub
            ' A missing agent device is created with class type DA, but only when AutoCreate is
            ' on. Otherwise the login is dropped.
            If xDevice3 Is Nothing Then
              If Not IsTrue(Config.Value("AutoCreate")) Then Exit Sub
              scSession.dbCreate("DEVICE", New dbValues("ClassType=DA,EquipmentId=" & Config.Id & ",ShortName=" & sAgent & ",UsePbxName=1,Name=Agent " & sAgent))
            End If

            ' Records the login both ways, so connection events and AgentCheck can translate
            ' between the physical device and the agent.
            Agents.Value("Device" & sDevice) = sAgent
            Agents.Value("Agent" & sAgent) = sDevice
            sConnection = Agents.Value("Groups" & sAgent)
            ' Adds the group once. With groups "A," a login to "B" gives "A,B,", and a second
            ' login to "B" leaves that unchanged, because ",A,B," already contains ",B,".
            If Len(sGroups) > 0 Then
              If InStr("," & sConnection, "," & sGroups & ",") = 0 Then sConnection &= sGroups & ","
            End If

            Agents.Value("Groups" & sAgent) = sConnection
            AgentsUsed = True

            ' Queues a made-up device update that marks the agent ONHOOK and AVAILABLE with its
            ' group list. It passes through qHost like any driver event.
            Packet = New dbPacket("Packet", "Source=Equipment,Entity=Device,Event=Update,Device=" & sAgent)
            Packet.Value("AcdGroups", True) = sConnection
            Packet.Value("State") = "ONHOOK"
            Packet.Value("AgentState") = "AVAILABLE"
            qHost.EnqueuePacket(Packet)

          ' Fills in whichever of agent and device is missing from the login records, then clears
          ' both records.
          Case "AGENTLOGOUT"
            If gACD = False Then Exit Sub
            sAgent = Packet.Value("Agent")
            sGroups = Packet.Value("AcdGroup")
            If Len(sAgent) = 0 Then sAgent = Agents.Value("Device" & sDevice)
            xDevice3 = Devices("ShortName", sAgent)
            If Len(sDevice) = 0 Then sDevice = Agents.Value("Agent" & sAgent)
            Agents.Value("Device" & sDevice) = ""
            Agents.Value("Agent" & sAgent) = ""
            sConnection = Agents.Value("Groups" & sAgent)
            ' Removes one group: ",A,B," with ",B," replaced by "," gives ",A,", and dropping the
            ' first character leaves "A,". An empty AcdGroup leaves the list as it was.
            sConnection = Mid(Replace("," & sConnection, "," & sGroups & ",", ","), 2)
            Agents.Value("Groups" & sAgent) = sConnection

            Packet = New dbPacket("Packet", "Source=Equipment,Entity=Device,Event=Update,Device=" & sAgent)
            Packet.Value("AcdGroups", True) = sConnection
            ' An empty list, or one holding only a comma, means no group is left: the agent's
            ' connections are cleared and it is reported LOGGEDOUT.
            If Len(sConnection) <= 1 Then
              RemoveConnections(xDevice3)
              Packet.Value("AgentState") = "LOGGEDOUT"
              ' An agent on another device also goes OFFLINE; an agent on its own device keeps its
              ' line state.
              If sAgent <> sDevice Then Packet.Value("State") = "OFFLINE"
            Else
              Packet.Value("AgentState") = "AVAILABLE"
            End If
            qHost.EnqueuePacket(Packet)
        End Select

      Case "CONNECTION"
        Dim xAgentPacket As dbPacket = Nothing
        Dim sPreviousConnection As String
        sDevice = Packet.Value("Device")
        ' Use Select Case so all cases are evaluated
        Select Case UCase(Packet.Value("Event"))
          ' The packet is cloned before UpdateConnection because UpdateConnection clears
          ' PreviousConnection, Event and Entity on the packet it receives.
          Case "UPDATE"
            If AgentsUsed Then
              sAgent = Agents.Value("Device" & sDevice)
              If Len(sAgent) > 0 Then xAgentPacket = Packet.Clone("")
            Else
              sAgent = ""
            End If
            UpdateConnection(Packet)
            If Len(sAgent) > 0 Then
              ' The agent's copy gets the connection id prefixed with the agent, for example
              ' "5001:17", and keeps the driver's own id in RealConnection.
              xAgentPacket.Value("device") = sAgent
              xAgentPacket.Value("RealConnection") = xAgentPacket.Value("Connection")
              xAgentPacket.Value("Connection") = sAgent & ":" & xAgentPacket.Value("Connection")
              sPreviousConnection = xAgentPacket.Value("PreviousConnection")
              If Len(sPreviousConnection) > 0 Then
                ' A PreviousConnection starting with "#" is a transfer marker that
                ' UpdateConnection reads as a state, so it is left without the prefix.
                If Left(sPreviousConnection, 1) <> "#" Then
                  xAgentPacket.Value("PreviousConnection") = sAgent & ":" & sPreviousConnection
                End If
              End If
              UpdateConnection(xAgentPacket)
            End If

          Case "REMOVE"
            RemoveConnection(Packet)
            xDevice3 = Devices("ShortName", sDevice)
            If xDevice3 Is Nothing Then xDevice3 = Devices("UserId", sDevice)
            If xDevice3 Is Nothing Then Exit Sub
            ' A trunk loses all its connections when NoSnapshotTrunks is on. Other devices ask for
            ' a snapshot instead, unless snapshots are off.
            If xDevice3.Value("ClassType") = "DT" And NoSnapshotTrunks Then
              RemoveConnections(xDevice3)
            ElseIf Not NoSnapshot Then
              SnapshotAdd(xDevice3)
            End If
            ' Removes the agent's prefixed copy of the connection as well.
            If AgentsUsed Then
              sAgent = Agents.Value("Device" & sDevice)
              If Len(sAgent) > 0 Then
                xAgentPacket = Packet.Clone("")
                xAgentPacket.Value("device") = sAgent
                xAgentPacket.Value("Connection") = sAgent & ":" & xAgentPacket.Value("Connection")
                RemoveConnection(xAgentPacket)
              End If
            End If

          Case "PRIVATE"

        End Select
    End Select

    Exit Sub
derror:
    DealError(Err.Description & "  @  EquipmentEvent")
    Resume Next
  End Sub

  ''' <summary>
  ''' A forced entry, or any entry when ForceAll is set, is created in the database at once. Any
  ''' other entry is kept in xDirectorySnap and a snapshot of the device is queued. The device's
  ''' later UPDATE event then finds the entry and creates the device.
  ''' </summary>
  Public Sub DirectoryAdd(ByVal sDevice As String, ByVal xValues As dbPacket, Optional ByVal bForce As Boolean = False)
    On Error GoTo derror
    Dim xCommand As dbValues

    If bForce OrElse IsTrue(Config.Value("ForceAll")) Then
      xCommand = New dbValues
      ' Copies the entry's XML into a new Values packet, so the caller's packet is not renamed or
      ' given a ShortName.
      xCommand.XmlElement("") = xValues.XmlElement("")
      xCommand.Rename("Values")
      xCommand.Value("ShortName") = sDevice
      scSession.dbCreate("DEVICE", xCommand)
    Else
      xDirectorySnap.SubPacket("Dev" & Replace(Replace(sDevice, "#", "_"), "*", ":"), False) = xValues

      SyncLock DeviceSnapshot
        DeviceSnapshot.Enqueue(sDevice)
        ' A worker is started only when this item is the first in the queue. The running worker
        ' queues itself again while items remain, so one chain drains the queue.
        If DeviceSnapshot.Count <= 1 Then
          ThreadPool.QueueUserWorkItem(AddressOf SnapshotTimer, Nothing)
        End If
      End SyncLock
    End If
    Exit Sub
derror:
    DealError(Err.Description & "  @  DirectoryAdd")
    Resume Next
  End Sub

  Public Sub MonitorDevice(ByVal d As dbPacket)
    On Error GoTo derror
    ' A device set to DontMonitor is unmonitored if it is being monitored now, and otherwise just
    ' reported as NOMONITOR.
    If IsTrue(d.Value("DontMonitor", 0)) Then
      If IsTrue(d.Value("Monitored")) Then
        UnmonitorDevice(d)
      Else
        qHost.EnqueuePacket(New UCClient.dbPacket("Packet", "Source=Equipment,Entity=Device,Event=Update,Device=" & d.Value("ShortName") & ",State=NOMONITOR"))
      End If
      Exit Sub
    End If
    ' The Monitored flag makes repeated calls harmless; only Disconnect, RECONNECTED and
    ' UnmonitorDevice clear it.
    If IsTrue(d.Value("Monitored")) Then Exit Sub
    d.Value("Monitored") = "1"
    ' Clears the snapshot timestamp that SnapshotAdd checks, so the time limit does not block the
    ' first snapshot after monitoring starts.
    d.Value("_LastSnapshot") = ""
    Equipment.Monitor(d.Value("ShortName"), d.Value("ClassType"), d.Value("UserId"))
    Exit Sub
derror:
    DealError(Err.Description & "  @  MonitorDevice")
    Resume Next
  End Sub

  ''' <summary>
  ''' Order: clear the flag, send the driver a Reset for the device, report NOMONITOR, stop
  ''' monitoring, then drop its connections from the session.
  ''' </summary>
  Public Sub UnmonitorDevice(ByVal d As dbPacket)
    On Error GoTo derror
    Dim xData As UCClient.dbPacket
    d.Value("Monitored") = ""
    xData = UCClient.UCDatabase.StringToPacket("<Packet><Command>Reset</Command></Packet>")
    xData.Value("Device") = d.Value("ShortName")
    xData.Value("UserId") = d.Value("UserId")
    Equipment.ConnectionCommand(xData)
    qHost.EnqueuePacket(New UCClient.dbPacket("Packet", "Source=Equipment,Entity=Device,Event=Update,Device=" & d.Value("ShortName") & ",State=NOMONITOR"))
    Equipment.Unmonitor(d.Value("ShortName"), d.Value("UserId"))
    ' Remove All Connections
    RemoveConnections(d)
    Exit Sub
derror:
    DealError(Err.Description & "  @  UnmonitorDevice")
    Resume Next
  End Sub

  ''' <summary>
  ''' Merges one driver connection packet into the Connections entry kept under the driver's
  ''' connection id. It creates the entry, or moves it to a new key on a transfer, when needed. Then
  ''' it sends a Connection Update event built from the merged entry, with normalized caller and
  ''' called fields.
  ''' </summary>
  Public Sub UpdateConnection(ByVal cPacket As dbPacket)
    On Error GoTo derror
    Dim xConnection As Connection = Nothing
    Dim xPacket As New dbPacket("Packet")
    Dim xValues As dbPacket
    Dim sDevice As String, sConnection As String, sCallId As String, sFromState As String
    Dim sNextCallId As String, sNextCalledTel As String
    Dim bCreate As Boolean = True
    Dim xConnection2 As Connection
    Dim xEntity As dbPacket
    Dim xCommand As dbPacket
    Dim xCommand2 As dbPacket

    xValues = xPacket.SubPacket("Values", True)

    sConnection = cPacket.Value("Connection")
    sDevice = cPacket.Value("Device")
    sFromState = cPacket.Value("PreviousConnection")
    ' PreviousConnection is read and then cleared, and Event, EventNo and Entity are cleared, so
    ' none of them is merged into the stored connection.
    cPacket.Value("PreviousConnection") = ""

    ' A State of "UPDATE" is blanked instead of being stored as a call state.
    If UCase(cPacket.Value("State")) = "UPDATE" Then cPacket.Value("State") = ""
    cPacket.Value("Event") = ""
    cPacket.Value("EventNo") = ""
    cPacket.Value("Entity") = ""

    ' With ReverseTrunk on, trunk states are shown from the other side: DIALING, DIALTONE and
    ' RINGBACK become RINGING, and RINGING becomes RINGBACK.
    If ReverseTrunk Then

      If IsTrunk(sDevice) Then
        Select Case UCase(cPacket.Value("State"))
          Case "DIALING", "DIALTONE", "RINGBACK"
            cPacket.Value("State") = "RINGING"

          Case "RINGING"
            cPacket.Value("State") = "RINGBACK"
        End Select
      End If
    End If

    ' With HideConference on, a conferenced call is reported as plain CONNECTED.
    If HideConference Then
      If UCase(cPacket.Value("State")) = "CONFERENCED" Then cPacket.Value("State") = "CONNECTED"
    End If

    SyncLock Connections_Lock
      If Connections.ContainsKey(sConnection) Then
        xConnection = Connections.Item(sConnection)
        xConnection.Merge(cPacket, False)

      Else
        ' Without a PreviousConnection, an unknown connection id always makes a new connection.
        If Len(sFromState) > 0 Then
          sDevice = cPacket.Value("Device")

          ' A PreviousConnection like "#HELD" means the new id takes over whichever connection on
          ' the same device is in that state. For "#CONNECTED" a CONFERENCED connection also
          ' matches. If none matches, nothing is created and the method returns below.
          If Left(sFromState, 1) = "#" AndAlso Left(sDevice, 1) <> "#" Then
            ' From a new proposed transfer
            bCreate = False
            sFromState = UCase(Mid(sFromState, 2))
            For Each xConnection2 In Connections.Values
              If xConnection2.Value("Device") = sDevice Then
                If UCase(xConnection2.Value("State")) <> sFromState Then
                  If UCase(xConnection2.Value("State")) <> "CONFERENCED" OrElse sFromState <> "CONNECTED" Then Continue For
                End If
                sCallId = xConnection2.Value("Connection")
                ' A new id of just "#" keeps the existing key, and the packet's Connection is
                ' blanked so the merge does not overwrite it.
                If sConnection = "#" Then
                  ' Take off the # so we keep the original call Id
                  sConnection = sCallId
                  cPacket.Value("Connection") = ""
                  xConnection = xConnection2
                  xConnection2.Merge(cPacket, False)
                  Exit For
                End If
                ' Otherwise the entry moves to the new key, keeping its session Id, so the session
                ' sees the same connection carry on.
                xConnection = xConnection2
                xConnection.Merge(cPacket, False)
                Connections.Remove(sCallId)
                Connections.Add(sConnection, xConnection)
                Exit For
              End If
            Next

          Else
            ' A plain PreviousConnection names the old id directly: with previous "12" and new
            ' "13" on the same device, the entry moves from key 12 to 13 and keeps its Id.
            For Each xConnection2 In Connections.Values
              If xConnection2.Value("Device") = sDevice And xConnection2.Value("Connection") = sFromState Then
                sCallId = xConnection2.Value("Connection")
                xConnection = xConnection2
                xConnection.Merge(cPacket, False)
                Connections.Remove(sCallId)
                Connections.Add(sConnection, xConnection)
                Exit For
              End If
            Next
            ' If no entry matched the old id, a new connection is created instead.
            If xConnection IsNot Nothing Then bCreate = False
          End If
        End If

        If bCreate Then
          xConnection = New Connection(cPacket)
          ' Every new connection gets a fresh GUID as its session Id, unless a prepared call id is
          ' reused below.
          xConnection.Value("Id") = GetGuid(False)
          sCallId = cPacket.Value("Device")

          ' Finds the device by ShortName or UserId, takes its DeviceId and EquipmentId, and takes
          ' over its pending post-dial string. That string is cleared on the device, so only one
          ' connection gets it.
          For Each xEntity In Devices
            If xEntity.Value("ShortName") = sCallId OrElse xEntity.Value("UserId") = sCallId Then
              sNextCallId = xEntity.Value("_NextConnectionId", "")
              xConnection.Value("DeviceId") = xEntity.Id
              xConnection.Value("EquipmentId") = xEntity.Value("EquipmentId")
              xConnection.Value("_NextPostDial") = xEntity.Value("_NextPostDial")
              xEntity.Value("_NextPostDial") = ""
              If Len(sNextCallId) Then
                ' A prepared call id on the device is reused only if it was set less than 15
                ' seconds ago, together with its call id and custom data. It is then cleared so a
                ' later call does not reuse it.
                If DateDiff(DateInterval.Second, xEntity.Value("_NextConnectionTime", Now), Now) < 15 Then
                  ' Make connection use the existing call id
                  xEntity.Value("_NextConnectionId") = ""
                  xConnection.Value("Id") = sNextCallId
                  xPacket.Value("NewCallId") = xEntity.Value("_NextCallId")
                  xValues.Value("Custom") = xEntity.Value("_NextCustom")
                End If
              End If
              ' A pending analog dial is sent as a MakeCall 500 ms after a DIALTONE connection
              ' appears within 30 seconds of the prepared time. It is cleared whether or not it
              ' was sent.
              If Len(xEntity.Value("_AnalogDial")) > 0 Then
                If xConnection.Value("State") = "DIALTONE" Then
                  If DateDiff(DateInterval.Second, xEntity.Value("_NextConnectionTime", Now), Now) < 30 Then
                    xCommand = New dbPacket
                    xCommand.Value("Command") = "MakeCall"
                    xCommand.Value("Device") = xEntity.Value("ShortName")
                    xCommand.Value("Destination") = xEntity.Value("_AnalogDial")
                    xCommand.Value("Delay") = "500"
                    ThreadPool.QueueUserWorkItem(AddressOf DelayCommand, xCommand) ' at present this only applies to snom phones and I have a pause for anything else.
                  End If
                End If
              End If
              xEntity.Value("_AnalogDial") = ""
              ' On a device that needs a user, an outgoing call made while UserState is OFFLINE
              ' (the default) is hung up at once.
              If IsTrue(xEntity.Value("RequiresUser")) Then
                Select Case UCase(cPacket.Value("State"))
                  Case "DIALING", "DIALTONE", "NETWORK", "RINGBACK"
                    If UCase(xEntity.Value("UserState", "OFFLINE")) = "OFFLINE" Then
                      Equipment.ConnectionCommand(UCClient.UCDatabase.StringToPacket("<Packet><Command>Hangup</Command><Device>" & sDevice & "</Device><Connection>" & xConnection.Value("Connection") & "</Connection></Packet>"))
                    End If
                End Select
              End If
              Exit For
            End If
          Next
          Connections.Add(sConnection, xConnection) ' Add to Connections
        End If
      End If
    End SyncLock

    ' Reached only when a "#" transfer found no matching connection.
    If xConnection Is Nothing Then Exit Sub

    ' A post-dial string starting with ":" is dialed as a MakeCall at DIALTONE; any other string
    ' is sent as DTMF once CONNECTED. For example ":123" dials 123, and "456" sends tones 456. It
    ' stays pending until that state arrives.
    If Left(xConnection.Value("_NextPostDial") & " ", 1) = ":" Then
      If xConnection.Value("State") = "DIALTONE" Then
        xCommand = New dbPacket
        xCommand.Value("Command") = "MakeCall"
        xCommand.Value("Device") = sDevice
        xCommand.Value("Destination") = Mid(xConnection.Value("_NextPostDial"), 2)
        xCommand.Value("Connection") = xConnection.Value("Connection")
        xCommand.Value("Delay") = "500"
        ThreadPool.QueueUserWorkItem(AddressOf DelayCommand, xCommand) ' at present this only applies to snom phones and I have a pause for anything else.
        xConnection.Value("_NextPostDial") = ""
      End If
    ElseIf Len(xConnection.Value("_NextPostDial")) > 0 Then
      If xConnection.Value("State") = "CONNECTED" Then
        xCommand2 = New dbPacket
        xCommand2.Value("Command") = "SendDtmf"
        xCommand2.Value("Device") = sDevice
        xCommand2.Value("DTMF") = xConnection.Value("_NextPostDial")
        xCommand2.Value("Connection") = xConnection.Value("Connection")
        xCommand2.Value("Delay") = "500"
        ThreadPool.QueueUserWorkItem(AddressOf DelayCommand, xCommand2) ' at present this only applies to snom phones and I have a pause for anything else.
        xConnection.Value("_NextPostDial") = ""
      End If
    End If

    xPacket.Value("Event") = "Update"
    xPacket.Attribute("Type") = "Event"
    xPacket.Value("Entity") = "Connection"
    xPacket.Value("Id") = xConnection.Id
    xValues.Value("DeviceId") = xConnection.Value("DeviceId")
    xValues.Value("HostCallId") = xConnection.Value("Call")
    xValues.Value("State") = xConnection.Value("State")
    xValues.Value("Trunk") = xConnection.Value("Trunk")

    ' A caller number equal to the trunk is blanked; the "@@@" default keeps a missing trunk from
    ' matching. A caller number equal to the device itself is replaced by SubDevice, or by the
    ' device when there is none, and stored back.
    sNextCalledTel = xConnection.Value("CallerTel")
    If sNextCalledTel = xConnection.Value("Trunk", "@@@") & "" Then sNextCalledTel = ""
    If sNextCalledTel = sDevice Then
      sNextCalledTel = cPacket.Value("SubDevice", sDevice)
      xConnection.Value("CallerTel") = sNextCalledTel
    End If
    xValues.Value("Caller\Tel") = sNextCalledTel
    xValues.Value("Caller\LiteralTel") = xConnection.Value("CallerTelLiteral")
    ' Translate (CLID) from Custom Info
    sConnection = xConnection.Value("CallerName")
    ' A caller name like "ID:4711" is not a name; its text after "ID:" is sent as Custom,
    ' overriding any stored Custom.
    If UCase(Left(sConnection, 3)) = "ID:" Then
      xValues.Value("Custom") = Mid(sConnection, 4)
    ElseIf xConnection.HasValue("Custom") Then
      xValues.Value("Custom") = xConnection.Value("Custom")
    End If
    If xConnection.HasValue("AccountCode") Then xValues.Value("AccountCode") = xConnection.Value("AccountCode")
    sNextCalledTel = xConnection.Value("CalledTel")
    If sNextCalledTel = xConnection.Value("Trunk", "@@@") & "" Then sNextCalledTel = ""
    If sNextCalledTel = sDevice Then
      sNextCalledTel = cPacket.Value("SubDevice", sDevice)
      xConnection.Value("CalledTel") = sNextCalledTel
    End If
    xValues.Value("Called\Tel") = sNextCalledTel
    xValues.Value("Called\LiteralTel") = xConnection.Value("CalledTelLiteral")
    ' Names are only sent when they differ from the number, and IgnoreName blanks both.
    If xConnection.Value("CallerName") <> xConnection.Value("CallerTel") Then _
       xValues.Value("Caller\Name") = xConnection.Value("CallerName")
    If xConnection.Value("CalledName") <> xConnection.Value("CalledTel") Then _
       xValues.Value("Called\Name") = xConnection.Value("CalledName")
    If IgnoreName Then
      xValues.Value("Caller\Name") = ""
      xValues.Value("Called\Name") = ""
    End If
    xValues.Value("AcdGroup\Tel") = xConnection.Value("AcdGroupTel")
    xValues.Value("AcdGroup\Name") = xConnection.Value("AcdGroupName")
    xValues.Value("ForceDirection") = xConnection.Value("ForceDirection")
    xValues.Value("ForceUpdate") = xConnection.Value("ForceUpdate")
    xValues.Value("Reason") = xConnection.Value("Reason")
    xValues.Value("ReasonDevice") = xConnection.Value("ReasonDevice")
    xValues.Value("Filename") = xConnection.Value("Filename")
    ' With AutoDisconnect on, the driver is told to hang up a connection as soon as it reports
    ' DISCONNECTED.
    If AutoDisconnect Then
      If UCase(xConnection.Value("State")) = "DISCONNECTED" Then
        Equipment.ConnectionCommand(UCClient.UCDatabase.StringToPacket("<Packet><Command>Hangup</Command><Device>" & sDevice & "</Device><Connection>" & xConnection.Value("Connection") & "</Connection></Packet>"))
      End If
    End If

    ' Entries for finished calls stay in Connections until RemoveConnection or RemoveConnections
    ' takes them out.
    scSession.Send(xPacket)
    Exit Sub
derror:
    DealError(Err.Description & "  @  UpdateConnection")
    Resume Next
  End Sub

  ''' <summary>
  ''' Runs on the thread pool, so the wait does not hold up event handling.
  ''' </summary>
  Public Sub DelayCommand(ByVal state As Object)
    On Error GoTo derror
    Dim xData As dbPacket = CType(state, dbPacket)
    ' Delay is in milliseconds, with a default of 1.
    System.Threading.Thread.Sleep(xData.Value("Delay", 1))
    Equipment.ConnectionCommand(xData)
    Exit Sub
derror:
    DealError(Err.Description & "  @  RemoveConnection")
    Resume Next
  End Sub

  ''' <summary>
  ''' Takes the connection out of Connections by driver id and sends a Remove event with its session
  ''' Id. An unknown id sends nothing.
  ''' </summary>
  Public Sub RemoveConnection(ByVal cPacket As dbPacket)
    On Error GoTo derror
    Dim xConnection As Connection = Nothing
    Dim xPacket As New dbPacket("Packet")

    Dim sConnection As String = cPacket.Value("Connection")
    cPacket.Value("Event") = ""
    cPacket.Value("EventNo") = ""
    cPacket.Value("Entity") = ""

    SyncLock Connections_Lock
      If Connections.TryGetValue(sConnection, xConnection) Then Connections.Remove(sConnection)
    End SyncLock
    If xConnection Is Nothing Then Exit Sub
    xPacket.Value("Event") = "Remove"
    xPacket.Attribute("Type") = "Event"
    xPacket.Value("Entity") = "Connection"
    xPacket.Value("Id") = xConnection.Id
    scSession.Send(xPacket)

    Exit Sub
derror:
    DealError(Err.Description & "  @  RemoveConnection")
    Resume Next
  End Sub

  ''' <summary>
  ''' Removes from the session every stored connection on the device, and on the agent logged in on
  ''' it. It returns False for a missing device or empty Id. It also returns False when a held,
  ''' held-for-transfer or ringing call is kept because ClearHeld is off; otherwise it returns True.
  ''' </summary>
  Public Function RemoveConnections(ByVal dDevice As Entity) As Boolean
    On Error GoTo derror
    Dim xConnection As Connection
    Dim xCommand As dbPacket
    Dim sId As String, sRemove As String = ""
    Dim xDevice2 As Entity
    Dim sAgent As String

    If dDevice Is Nothing Then Return False
    sId = dDevice.Id
    If Len(sId) = 0 Then Return False

    ' The return value is set before the loop, so only a kept call or an early check can make it
    ' False.
    RemoveConnections = True

    SyncLock Connections_Lock
      ' Ids are gathered during the loop and removed afterward, because a Dictionary cannot be
      ' changed while its Values are being enumerated.
      For Each xConnection In Connections.Values
        If xConnection.Value("DeviceId") = sId Then
          If xConnection.State = "HELD" Or xConnection.State = "HELDXFER" Or xConnection.State = "RINGING" Then
            If Not ClearHeld Then
              RemoveConnections = False
              Continue For
            End If
          End If
          xCommand = New dbPacket("Packet", "Event=Remove,Entity=Connection,Id=" & xConnection.Id)
          xCommand.Attribute("Type") = "Event"
          scSession.Send(xCommand)
          sRemove &= xConnection.Value("Connection") & ","
        End If
      Next xConnection

      ' Remove called Connections
      For Each sId In sRemove.Split(","c)
        ' The trailing comma gives an empty last item from Split, which is skipped.
        If Len(sId) > 0 Then Connections.Remove(sId)
      Next
    End SyncLock

    ' The physical device's connections are repeated for its logged-in agent, so those are cleared
    ' too.
    If AgentsUsed Then
      sAgent = Agents.Value("Agent" & dDevice.Value("ShortName"))
      If Len(sAgent) > 0 Then
        xDevice2 = Devices("ShortName", sAgent)
        If xDevice2 IsNot Nothing Then
          If Not RemoveConnections(xDevice2) Then Exit Function
        End If
      End If
    End If

    Exit Function
derror:
    DealError(Err.Description & "  @  RemoveConnections")
    Resume Next
  End Function

  ''' <summary>
  ''' Queues a snapshot of the device, at most once a minute. It skips when snapshots are off or the
  ''' device is not monitored.
  ''' </summary>
  Public Sub SnapshotAdd(ByRef d As Entity)
    On Error GoTo derror

    If d Is Nothing Then Exit Sub
    If NoSnapshot Then Exit Sub
    If IsTrue(d.Value("DontMonitor")) Then Exit Sub

    ' A device never snapshotted falls back to Date.MinValue, which gives a very large span.
    Dim xSpan As TimeSpan = (Now.Subtract(d.Value("_LastSnapshot", Date.MinValue)))
    ' Only a span under one minute stops the request: after 30 seconds it is skipped, after five
    ' minutes it is queued.
    If xSpan.TotalDays >= 1 Then ' snapshot older than 1 day
    ElseIf xSpan.TotalMinutes < 1 Then ' Not enough time has elapsed
      Exit Sub
    End If
    ' The time is stamped when the request is queued, not when the driver answers.
    d.Value("_LastSnapshot") = Now

    ' Starts a worker only when the queue was empty, the same rule DirectoryAdd uses.
    SyncLock DeviceSnapshot
      DeviceSnapshot.Enqueue(d.Value("ShortName"))
      If DeviceSnapshot.Count <= 1 Then
        ThreadPool.QueueUserWorkItem(AddressOf SnapshotTimer, Nothing)
      End If
    End SyncLock

    Exit Sub
derror:
    DealError(Err.Description & "  @  SnapshotAdd")
    Resume Next
  End Sub

  ''' <summary>
  ''' Takes one short name per run and asks the driver for its snapshot. It queues itself again
  ''' while names remain, so requests go out one after another, never at once.
  ''' </summary>
  Public Sub SnapshotTimer(ByVal state As Object)
    On Error GoTo derror
    Dim i As Integer
    Dim sDevice As String

    ' With snapshots off, everything waiting is dropped.
    If NoSnapshot Then
      SyncLock DeviceSnapshot
        DeviceSnapshot.Clear()
      End SyncLock
      Exit Sub
    End If

    SyncLock DeviceSnapshot
      sDevice = DeviceSnapshot.Dequeue()
      i = DeviceSnapshot.Count
    End SyncLock
    ' The driver call happens outside the lock, so new requests can be queued meanwhile.
    If Len(sDevice & "") > 0 Then Equipment.Snapshot(sDevice)
    ' When the last name was taken, the chain stops. The next enqueue sees a count of 1 and starts
    ' a new worker.
    If i > 0 Then
      ThreadPool.QueueUserWorkItem(AddressOf SnapshotTimer, Nothing)
    End If

    Exit Sub
derror:
    DealError(Err.Description & "  @  SnapshotAdd")
    Resume Next
  End Sub


  ''' <summary>
  ''' Rewrites a packet addressed to an agent so that it targets the physical device the agent is
  ''' logged in on. It clears UserId and strips the agent prefix that EquipmentEvent added to the
  ''' connection id. For example, agent "5001" on device "201" with connection "5001:17" becomes
  ''' device "201" and connection "17".
  ''' </summary>
  Public Sub AgentCheck(ByVal Packet As dbPacket)
    On Error GoTo derror
    Dim sDevice As String
    Dim sAgent As String
    Dim sConnection As String
    If Not AgentsUsed Then Exit Sub
    sDevice = Packet.Value("Device")
    sAgent = Agents.Value("Agent" & sDevice)
    If Len(sAgent) > 0 Then
      Packet.Value("Device") = sAgent
      Packet.Value("UserId") = ""
      sConnection = Packet.Value("Connection")
      If InStr(sConnection, ":") > 0 Then Packet.Value("Connection") = Mid(sConnection, InStr(sConnection, ":") + 1)
    End If

    Exit Sub
derror:
    DealError(Err.Description & "  @  AgentCheck")
    Resume Next
  End Sub

  ''' <summary>
  ''' Looks the device up by ShortName, then by UserId, while holding the Devices lock. It returns
  ''' True only for class type DT, and False for an unknown device.
  ''' </summary>
  Public Function IsTrunk(ByVal sDevice As String) As Boolean
    On Error GoTo derror

    SyncLock Devices
      Dim d As Entity = Devices("ShortName", sDevice)
      If d Is Nothing Then d = Devices("UserId", sDevice)
      If d Is Nothing Then Return False
      Return (d.Value("ClassType") = "DT")
    End SyncLock
    Return False
derror:
    DealError(Err.Description & "  @  AgentCheck")
    Resume Next
  End Function

End Class
