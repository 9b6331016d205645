Imports AmiStandIn

''' <summary>035 through its IEquipment, as 038 drives it, against the AMI stand-in.</summary>
Public Class AsteriskTests
  Implements IDisposable
  ''' <summary>
  ''' The port is read back from m_Pbx.Port after Start, not fixed by the test.
  ''' </summary>
  Private ReadOnly m_Pbx As New AmiServer(0, "admin", "secret", Program.DefaultPeers())
  Private ReadOnly m_Eq As New torviniaAsterisk.Equipment
  Private ReadOnly m_Log As New EventLog

  Public Sub New()
    ' Started in the constructor, so every test can log in at once. Dispose stops it after the
    ' driver disconnects.
    m_Pbx.Start()
    AddHandler m_Eq.EquipmentEvent, AddressOf m_Log.Add
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    m_Eq.Disconnect()
    m_Pbx.Stop()
  End Sub

  Private Shared Function Start(eq As torviniaAsterisk.Equipment, iPort As Integer, sConfig As String) As torviniaAsterisk.Equipment
    ' User is always admin. sConfig adds the password and any further options.
    eq.Initialize(New dbPacket("Config", "Ip=127.0.0.1:" & iPort & ",User=admin," & sConfig))
    Dim Devices As New Entities
    For Each s As String In {"201", "202", "203", "provider"}
      ' provider is configured as DT and the three extensions as DE. The directory tests expect
      ' provider under Trunks.
      Devices.Add(New dbPacket("Device", "Id=" & s & ",ShortName=" & s & ",ClassType=" & If(s = "provider", "DT", "DE")))
    Next
    eq.SetProperty("Devices", Devices)
    ' Connect's result is not checked. Tests wait for the CONNECTED event instead.
    eq.Connect()
    Return eq
  End Function

  Private Function Command(sValues As String) As dbResult
    Return m_Eq.ConnectionCommand(New dbPacket("Command", sValues))
  End Function

  <Fact> Public Sub LogsInWithTheSecretAndReportsAWrongOne()
    Start(m_Eq, m_Pbx.Port, "Password=secret")
    Assert.NotNull(m_Log.Equipment("CONNECTED"))

    ' A second driver with its own log, so the wrong login's events stay apart from the first
    ' driver's.
    Dim wrong As New torviniaAsterisk.Equipment, log As New EventLog
    AddHandler wrong.EquipmentEvent, AddressOf log.Add
    Start(wrong, m_Pbx.Port, "Password=guess")
    Assert.NotNull(log.WaitFor(Function(p) p.Value("Values\Text") = "Login error: Authentication failed"))
    Assert.NotNull(log.Equipment("DISCONNECTED"))
    ' After the error comes DISCONNECTED, and no CONNECTED may follow within half a second.
    Assert.Null(log.Equipment("CONNECTED", 500))
  End Sub

  <Fact> Public Sub DirectoryListsThePeersOrTheVoicemailUsers()
    Start(m_Eq, m_Pbx.Port, "Password=secret")
    m_Log.Equipment("CONNECTED")
    m_Eq.GetDirectory()
    ' Only a Directory event that carries a trunk device is accepted.
    Dim d As dbPacket = m_Log.WaitFor(Function(p) p.Value("Event") = "Directory" AndAlso p.HasSubPacket("Trunks\Device"))
    ' 204 is listed though the configuration holds only 201 to 203, so the list comes from the
    ' PBX's peers, not from Devices.
    Assert.Equal({"201", "202", "203", "204"}, d.SubPacket("Extensions").SubPackets.Cast(Of dbPacket).Select(Function(x) CStr(x.Value("ShortName"))))
    Assert.Equal("provider", d.Value("Trunks\Device\ShortName"))

    ' MyPBX keeps its extensions as voicemail users, and answers the PJSIP probe.
    Dim vm As New torviniaAsterisk.Equipment, log As New EventLog
    AddHandler vm.EquipmentEvent, AddressOf log.Add
    Start(vm, m_Pbx.Port, "Password=secret,PbxFullType=MyPBX")
    Assert.NotNull(log.Equipment("CONNECTED"))
    vm.GetDirectory()
    d = log.WaitFor(Function(p) p.Value("Event") = "Directory")
    ' Extensions are keyed Ext plus the number, so 202 is found under Ext202.
    Assert.Equal("Bob", d.Value("Extensions\Ext202\Name"))
    Assert.Equal(4, d.SubPacket("Extensions").Count)
    vm.Disconnect()
  End Sub

  <Fact> Public Sub MonitorReportsOnhookAndThePeer()
    Start(m_Eq, m_Pbx.Port, "Password=secret")
    m_Log.Equipment("CONNECTED")
    m_Eq.Monitor("201", "DE", "")
    ' Monitor answers at once. ONHOOK and the peer's handset data arrive as separate device
    ' events.
    Assert.Equal("ONHOOK", m_Log.Device("201", "State").Value("State"))
    Dim p As dbPacket = m_Log.Device("201", "Handset")
    Assert.Equal("Alice", p.Value("Name"))
    Assert.Equal("from-internal", p.Value("Context"))
  End Sub

  <Fact> Public Sub CallIsMadeAnsweredHeldTransferredAndCleared()
    Start(m_Eq, m_Pbx.Port, "Password=secret")
    m_Log.Equipment("CONNECTED")
    For Each s As String In {"201", "202", "203"}
      m_Eq.Monitor(s, "DE", "")
    Next
    Command("Command=MakeCall,Device=201,Destination=202")
    Assert.NotNull(m_Log.Connection("201", "DIALING"))
    Dim c202 As dbPacket = m_Log.Connection("202", "RINGING")
    Assert.Equal("201", c202.Value("CallerTel"))
    Assert.Equal("202", c202.Value("CalledTel"))
    ' 202's connection id serves the Answer, Hold, Unhold and transfer below.
    Dim sConn As String = c202.Value("Connection")

    Command("Command=Answer,Device=202,Connection=" & sConn)
    Assert.NotNull(m_Log.Connection("202", "CONNECTED"))
    ' 201 has its own id, used to hang up at the end.
    Dim sConn201 As String = m_Log.Connection("201", "CONNECTED").Value("Connection")
    Command("Command=Hold,Device=202,Connection=" & sConn)
    Assert.NotNull(m_Log.Connection("202", "HELD"))
    Command("Command=Unhold,Device=202,Connection=" & sConn)
    Assert.NotNull(m_Log.Connection("202", "CONNECTED"))

    ' 202 hands its caller on to 203: 202 drops out and 203 rings.
    Command("Command=TransferBlind,Device=202,Connection=" & sConn & ",Destination=203")
    ' TransferBlind removes 202's connection, logged as a Remove on the same id.
    Assert.Equal(sConn, m_Log.Connection("202", "CLEARED").Value("Connection"))
    Dim c203 As dbPacket = m_Log.Connection("203", "RINGING")
    Command("Command=Answer,Device=203,Connection=" & c203.Value("Connection"))
    Assert.NotNull(m_Log.Connection("203", "CONNECTED"))

    Command("Command=Hangup,Device=201,Connection=" & sConn201)
    Assert.Equal(sConn201, m_Log.Connection("201", "CLEARED").Value("Connection"))
    ' Hanging up 201 also clears 203, which took over the call.
    Assert.NotNull(m_Log.Connection("203", "CLEARED"))
  End Sub

  <Fact> Public Sub DndAndForwardComeBackAsUserEvents()
    Start(m_Eq, m_Pbx.Port, "Password=secret")
    m_Log.Equipment("CONNECTED")
    ' State 1 switches DND on. The driver answers PENDING, and ON comes back as a device event.
    Assert.Equal("PENDING", m_Eq.FeatureCommand(New dbPacket("Command", "Feature=DND,Device=201,State=1")).Value("Result"))
    Assert.Equal("ON", m_Log.Device("201", "DndState").Value("DndState"))
    m_Eq.FeatureCommand(New dbPacket("Command", "Feature=Forward,Device=201,State=203"))
    Assert.Equal("203", m_Log.Device("201", "ForwardState").Value("ForwardState"))
    ' The Message feature is refused with COMMANDNOTSUPPORTED.
    Assert.Equal("COMMANDNOTSUPPORTED", m_Eq.FeatureCommand(New dbPacket("Command", "Feature=Message,Device=201")).ErrorCode)
  End Sub

  <Fact> Public Sub MessagesAreCutAtTheBlankLineAcrossReads()
    ' Initialized without Connect. The text handler is fed directly, as if reads had arrived.
    m_Eq.Initialize(New dbPacket("Config"))
    ' Ends mid-line in "Exten: 2", so nothing may be reported until the rest and the blank line
    ' arrive.
    m_Eq.m_Session_AsyncText("Event: UserEvent" & vbCrLf & "UserEvent: SetDND" & vbCrLf & "Exten: 2")
    Assert.Null(m_Log.Device("201", "DndState", iMs:=300))
    ' Completes "Exten: 201" and ends that message with a blank line. Then comes a whole SetCF
    ' message for 202, and a third message that stops inside its UserEvent header.
    m_Eq.m_Session_AsyncText("01" & vbCrLf & "DNDStatus: 1" & vbCrLf & vbCrLf & "Event: UserEvent" & vbCrLf & "UserEvent: SetCF" & vbCrLf &
                             "Exten: 202" & vbCrLf & "CFStatus: 204" & vbCrLf & vbCrLf & "Event: UserEvent" & vbCrLf & "UserEv")
    Assert.Equal("ON", m_Log.Device("201", "DndState").Value("DndState"))
    Assert.Equal("204", m_Log.Device("202", "ForwardState").Value("ForwardState"))
    ' Completes "UserEvent: DelDND" across the cut. DelDND for 201 reports DND OFF.
    m_Eq.m_Session_AsyncText("ent: DelDND" & vbCrLf & "Exten: 201" & vbCrLf & vbCrLf)
    Assert.Equal("OFF", m_Log.Device("201", "DndState").Value("DndState"))
  End Sub

  <Fact> Public Sub FastCallWithOneDeviceHandsOutThatDeviceEveryTime()
    Start(m_Eq, m_Pbx.Port, "Password=secret,TrunkAccess=9,FastCallDevices=203")
    m_Log.Equipment("CONNECTED")
    For i As Integer = 1 To 3
      ' Each of three calls gives ",,203", so the single device is handed out again rather than
      ' used up.
      Assert.Equal(",,203", Command("Command=FastCall,Device=201,Destination=90612345").Packet.Value("NewDestination"))
    Next
  End Sub

  <Fact> Public Sub ACommandThatCannotBeSentFails()
    Start(m_Eq, m_Pbx.Port, "Password=secret")
    m_Log.Equipment("CONNECTED")
    m_Eq.Monitor("202", "DE", "")
    ' Answer is sent without a Connection and must give FAILURE.
    Assert.Equal("FAILURE", Command("Command=Answer,Device=202").Value("Result"))
  End Sub

  <Fact> Public Sub AConfiguredContextStillListsTheTrunks()
    ' With Ip2 set to from-internal, the directory must still hold the provider trunk.
    Start(m_Eq, m_Pbx.Port, "Password=secret,Ip2=from-internal")
    m_Log.Equipment("CONNECTED")
    m_Eq.GetDirectory()
    Dim d As dbPacket = m_Log.WaitFor(Function(p) p.Value("Event") = "Directory" AndAlso p.HasSubPacket("Trunks\Device"))
    Assert.NotNull(d)
    Assert.Equal("provider", d.Value("Trunks\Device\ShortName"))
  End Sub

  <Fact> Public Sub AnUnreachableWebDirectoryFails()
    ' The web directory is read from the address's port 80, where nothing listens here.
    Start(m_Eq, m_Pbx.Port, "Password=secret,PbxFullType=IQPBX")
    ' The failure comes back in GetDirectory's own answer, not in a later event.
    Assert.Equal("FAILURE", m_Eq.GetDirectory().Value("Result"))
  End Sub
End Class
