Imports System.Net
Imports System.Net.Sockets
Imports SamsungStandIn

''' <summary>027 through its IEquipment, as 038 drives it, against the Samsung stand-in.</summary>
Public Class SamsungTests
  Implements IDisposable
  ''' <summary>
  ''' xUnit creates a new instance of the class for every test, so each test gets a fresh driver,
  ''' event log and PBX.
  ''' </summary>
  Private ReadOnly m_Eq As New dorvaRo2.Equipment
  Private ReadOnly m_Log As New EventLog
  Private m_Pbx As SamsungPbx

  Public Sub New()
    ' Attached before any Connect, so the events raised while connecting are recorded too.
    AddHandler m_Eq.EquipmentEvent, AddressOf m_Log.Add
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' The driver is disconnected before the PBX stops; m_Pbx is Nothing in
    ' FramesAreCutByTheirLengthAcrossReads, which plays the PBX itself.
    m_Eq.Disconnect()
    If m_Pbx IsNot Nothing Then m_Pbx.Stop()
  End Sub

  ' Only the renaming test needs the programming port, which the driver always seeks on 5090.
  Private Sub Connect(Optional iProgramPort As Integer = 0)
    ' The link port is given as 0 and the actual port is read back through LinkPort for the
    ' config; most tests pass 0 for the programming port as well.
    m_Pbx = New SamsungPbx(0, iProgramPort, Program.DefaultExtensions())
    m_Pbx.Start()
    m_Eq.Initialize(New dbPacket("Config", "Ip=127.0.0.1,SamsPort=" & m_Pbx.LinkPort))
    ' Connect only returns PENDING; the CONNECTED event comes afterwards and must be in the log.
    Assert.Equal("PENDING", m_Eq.Connect().Value("Result"))
    Assert.NotNull(m_Log.Equipment("CONNECTED"))
  End Sub

  Private Function Command(sValues As String) As dbResult
    ' The values are a comma-separated Key=Value string, such as
    ' "Command=Answer,Device=202,Connection=202-201".
    Return m_Eq.ConnectionCommand(New dbPacket("Command", sValues))
  End Function

  Private Shared Function Eventually(bDone As Func(Of Boolean)) As Boolean
    Dim dEnd As Date = Now.AddSeconds(10)
    ' Checks every 50 ms for up to 10 seconds, then once more after the deadline, so a condition
    ' that becomes true right at the end still counts.
    Do Until bDone() OrElse Now > dEnd
      Threading.Thread.Sleep(50)
    Loop
    Return bDone()
  End Function

  Private Shared Function Names(p As dbPacket, sList As String) As String
    ' Joins the ShortName of each entry in that list; an empty list gives "".
    Return String.Join(",", p.SubPacket(sList).SubPackets.Cast(Of dbPacket).Select(Function(x) CStr(x.Value("ShortName"))))
  End Function

  <Fact> Public Sub ConnectsOnceTheDirectoryRecordsHaveCome()
    Connect()
    ' Seven devices: the four extensions, two trunks and one group that
    ' DirectorySortsDevicesByTheirTypeByte lists.
    Assert.NotNull(m_Log.WaitFor(Function(p) p.Value("Values\Text") = "Directory downloaded: 7 devices"))
  End Sub

  <Fact> Public Sub DirectorySortsDevicesByTheirTypeByte()
    Connect()
    Dim d As dbPacket = m_Eq.GetDirectory().Packet
    Assert.Equal("201,202,203,209", Names(d, "Extensions"))
    Assert.Equal("701,702", Names(d, "Trunks"))
    Assert.Equal("500", Names(d, "Groups"))
  End Sub

  <Fact> Public Sub MonitorAndSnapshotGiveStateNameDndAndForward()
    Connect()
    ' Set on the PBX before monitoring, so the first device report already carries DND and the
    ' forward.
    m_Pbx.Find("202").Dnd = True
    m_Pbx.Find("202").Forward = "203"
    Assert.Equal("SUCCESS", m_Eq.Monitor("201", "DE", "").Value("Result"))
    Assert.Equal("SUCCESS", m_Eq.Monitor("202", "DE", "").Value("Result"))
    Assert.NotNull(m_Log.Device("201", "State", "ONHOOK"))
    Dim p As dbPacket = m_Log.Device("202", "Name")
    Assert.Equal("Bob", p.Value("Name"))
    Assert.Equal("ON", p.Value("DndState"))
    Assert.NotNull(m_Log.Device("202", "ForwardState", "203"))
    ' An extension the PBX does not have gives NOENTITY.
    Assert.Equal("NOENTITY", m_Eq.Monitor("299", "DE", "").ErrorCode)
  End Sub

  <Fact> Public Sub CallIsMadeAnsweredHeldTransferredAndCleared()
    Connect()
    ' All three are monitored so that connection events come for every party.
    For Each s As String In {"201", "202", "203"}
      m_Eq.Monitor(s, "DE", "")
    Next
    Command("Command=MakeCall,Device=201,Destination=202")
    Assert.NotNull(m_Log.Connection("201", "DIALTONE"))
    Dim p As dbPacket = m_Log.Connection("201", "RINGBACK")
    ' Connection Ids read "own-other": 201 calling 202 gives 201-202 at 201 and 202-201 at 202.
    Assert.Equal("201-202", p.Value("Connection"))
    Assert.Equal("BOB", p.Value("CalledName"))
    Assert.Equal("202-201", m_Log.Connection("202", "RINGING").Value("Connection"))
    Command("Command=Answer,Device=202,Connection=202-201")
    Assert.NotNull(m_Log.Connection("201", "CONNECTED"))
    Assert.NotNull(m_Log.Connection("202", "CONNECTED"))
    Command("Command=Hold,Device=201,Connection=201-202")
    Assert.NotNull(m_Log.Connection("201", "HELD"))
    Command("Command=Unhold,Device=201,Connection=201-202")
    Assert.NotNull(m_Log.Connection("201", "CONNECTED"))

    ' 201 consults 203, then hands 202 over to it.
    Command("Command=SetupTransfer,Device=201,Connection=201-202,Destination=203")
    Assert.NotNull(m_Log.Connection("201", "HELDXFER"))
    Assert.Equal("203-201", m_Log.Connection("203", "RINGING").Value("Connection"))
    Command("Command=Answer,Device=203,Connection=203-201")
    Assert.NotNull(m_Log.Connection("203", "CONNECTED"))
    ' After the transfer 201 drops out, and 202 and 203 hold connections named after each other.
    Command("Command=TransferComplete,Device=201,Connection=201-202,Consultation=201-203")
    Assert.Equal("202-203", m_Log.Connection("202", "CONNECTED").Value("Connection"))
    Assert.Equal("203-202", m_Log.Connection("203", "CONNECTED").Value("Connection"))

    Command("Command=Hangup,Device=203,Connection=203-202")
    ' The third argument also matches the connection Id.
    Assert.NotNull(m_Log.Connection("203", "CLEARED", "203-202"))
    Assert.NotNull(m_Log.Connection("202", "CLEARED", "202-203"))
  End Sub

  <Fact> Public Sub DndAndForwardAreSet()
    Connect()
    m_Eq.Monitor("201", "DE", "")
    ' State=1 turns DND on, and the PBX shows the change later, which is why Eventually is used.
    m_Eq.FeatureCommand(New dbPacket("Command", "Feature=DND,Device=201,State=1"))
    Assert.NotNull(m_Log.Device("201", "DndState", "ON"))
    Assert.True(Eventually(Function() m_Pbx.Find("201").Dnd))
    m_Eq.FeatureCommand(New dbPacket("Command", "Feature=Forward,Device=201,State=203"))
    Assert.NotNull(m_Log.Device("201", "ForwardState", "203"))
    ' State=OFF clears the forward on the PBX to "".
    m_Eq.FeatureCommand(New dbPacket("Command", "Feature=Forward,Device=201,State=OFF"))
    Assert.True(Eventually(Function() m_Pbx.Find("201").Forward = ""))
  End Sub

  <Fact> Public Sub ChangeNameRenamesTheExtensionOnThePbx()
    Connect(5090)
    m_Eq.Monitor("202", "DE", "")
    Assert.Equal("Bob", m_Log.Device("202", "Name").Value("Name"))
    m_Eq.FeatureCommand(New dbPacket("Command", "Feature=ChangeName,Device=202,Name=ROBERT"))
    Assert.True(Eventually(Function() m_Pbx.Find("202").Name = "ROBERT"))
    m_Eq.Snapshot("202")
    ' The PBX holds "ROBERT", yet the Name read by the new snapshot is "Robert".
    Assert.Equal("Robert", m_Log.Device("202", "Name").Value("Name"))
  End Sub

  <Fact> Public Sub ChangeNameKeepsTheFirstTwelveCharactersOfALongName()
    Connect(5090)
    m_Eq.FeatureCommand(New dbPacket("Command", "Feature=ChangeName,Device=203,Name=MAIN RECEPTION FRONT DESK"))
    ' Of "MAIN RECEPTION FRONT DESK" only the first 12 characters remain: "MAIN RECEPTI".
    Assert.True(Eventually(Function() m_Pbx.Find("203").Name = "MAIN RECEPTI"))
  End Sub

  <Fact> Public Sub FramesAreCutByTheirLengthAcrossReads()
    ' Port 0 lets the system choose a free port; the test then answers the driver byte by byte in
    ' place of a PBX.
    Dim l As New TcpListener(IPAddress.Loopback, 0)
    l.Start()
    ' Here the port comes after the Ip, with no SamsPort item.
    m_Eq.Initialize(New dbPacket("Config", "Ip=127.0.0.1:" & CType(l.LocalEndpoint, IPEndPoint).Port))
    m_Eq.Connect()
    Dim s As NetworkStream = l.AcceptTcpClient().GetStream()
    Dim b(14) As Byte
    ' A 5-second timeout makes a silent driver fail the test instead of hanging it.
    s.ReadTimeout = 5000
    Assert.Equal(15, s.Read(b, 0, 15))
    Assert.Equal({0, 15, 2, Asc("a")}, b.Take(4).Select(Function(x) CInt(x)))
    ' Two records in one read, the third cut in two, then the closing record.
    Dim rec = Function(sDev As String, iType As Byte, iCount As Integer) New Byte() {0, 10, Asc("A"), 0, CByte(iCount), CByte(Val(sDev(0))), CByte(Val(sDev(1))), CByte(Val(sDev(2))), &HFF, 0, iType, 0}
    Dim all As Byte() = rec("201", 2, 0).Concat(rec("701", 5, 1)).Concat(rec("500", 6, 2)).ToArray()
    ' Three records are 36 bytes: the first write sends 30 of them, two whole records plus 6 bytes
    ' of the third, and after a 100 ms pause the other 6 follow, so the driver has to join the
    ' third record across two reads.
    s.Write(all, 0, 30)
    Threading.Thread.Sleep(100)
    s.Write(all, 30, 6)
    Dim last As Byte() = {0, 10, Asc("A"), &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, 0, 0, 0}
    s.Write(last, 0, last.Length)
    ' The driver connects only once the closing record has arrived.
    Assert.NotNull(m_Log.Equipment("CONNECTED"))
    Dim d As dbPacket = m_Eq.GetDirectory().Packet
    ' Type 2 puts 201 among the extensions, 5 puts 701 among the trunks and 6 puts 500 among the
    ' groups.
    Assert.Equal("201", Names(d, "Extensions"))
    Assert.Equal("701", Names(d, "Trunks"))
    Assert.Equal("500", Names(d, "Groups"))
    l.Stop()
  End Sub
End Class
