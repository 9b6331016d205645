Imports SamsungStandIn
Imports Xunit.Abstractions

Public Class SamsungTests
  Implements IDisposable
  Private ReadOnly m_Out As ITestOutputHelper
  Private ReadOnly m_Pbx As New SamsungPbx(0, 5090, Program.DefaultExtensions())
  Private ReadOnly m_Eq As New dorvaRo2.Equipment
  Private ReadOnly m_Log As New EventLog

  Public Sub New(o As ITestOutputHelper)
    m_Out = o
    m_Pbx.Start()
    AddHandler m_Eq.EquipmentEvent, AddressOf m_Log.Add
    m_Eq.Initialize(New dbPacket("Config", "Ip=127.0.0.1,SamsPort=" & m_Pbx.LinkPort))
    m_Eq.Connect()
  End Sub

  <Fact> Public Sub Explore()
    Assert.NotNull(m_Log.Equipment("CONNECTED"))
    m_Out.WriteLine(m_Eq.GetDirectory().OuterXml)
    m_Eq.Monitor("201", "DE", "")
    m_Eq.Monitor("202", "DE", "")
    Threading.Thread.Sleep(300)
    m_Eq.ConnectionCommand(New dbPacket("Command", "Command=MakeCall,Device=201,Destination=202"))
    Dim c As String = m_Log.Connection("202", "RINGING").Value("Connection")
    m_Eq.ConnectionCommand(New dbPacket("Command", "Command=Answer,Device=202,Connection=" & c))
    Assert.NotNull(m_Log.Connection("201", "CONNECTED"))
    m_Eq.ConnectionCommand(New dbPacket("Command", "Command=Hold,Device=201,Connection=201-202"))
    Assert.NotNull(m_Log.Connection("201", "HELD"))
    m_Eq.ConnectionCommand(New dbPacket("Command", "Command=Unhold,Device=201,Connection=201-202"))
    Assert.NotNull(m_Log.Connection("201", "CONNECTED"))
    m_Eq.ConnectionCommand(New dbPacket("Command", "Command=Hangup,Device=201,Connection=201-202"))
    Assert.NotNull(m_Log.Connection("202", "CLEARED"))
    m_Eq.FeatureCommand(New dbPacket("Command", "Feature=ChangeName,Device=202,Name=Robert"))
    Threading.Thread.Sleep(2500)
    m_Eq.Snapshot("202")
    Threading.Thread.Sleep(500)
    m_Out.WriteLine(m_Log.ToString)
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    m_Eq.Disconnect()
    m_Pbx.Stop()
  End Sub
End Class
