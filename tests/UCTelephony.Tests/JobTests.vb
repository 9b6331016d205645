Imports UCClient

''' <summary>The telephony service's jobs, each through the server as a client drives it, with the Demo PBX.</summary>
<Collection("Service")>
Public Class JobTests
    ''' <summary>
    ''' The "Service" collection shares one fixture: one server, one service and one client. Devices
    ''' and connections left by one test are what the next one sees.
    ''' </summary>
    Private ReadOnly f As ServiceFixture

    Public Sub New(ByVal fixture As ServiceFixture)
        f = fixture
    End Sub

    ''' <summary>
    ''' The Capabilities value works as the connect signal; WaitUntil polls it every 100 ms for up
    ''' to 10 s.
    ''' </summary>
    <Fact> Public Sub ServiceLoadsTheDemoDriverAndTheEquipmentConnects()
        ' The host sets the equipment's Capabilities when its driver reports CONNECTED.
        Assert.True(f.WaitUntil(Function() f.Get("EQUIPMENT").First(Function(e) e.Id = f.EquipmentId).Value("Capabilities\BlindTransfer") = "Yes"))
    End Sub

    <Fact> Public Sub DirectoryCommandSyncsTheDriversDevices()
        Assert.True(f.WaitUntil(Function() f.Device("204") IsNot Nothing))
        ' Device reads the server afresh each time, so the deletion shows at once.
        f.Client.dbDelete("DEVICE", New dbFilter("Id", f.Device("204").Id))
        Assert.Null(f.Device("204"))
        ' Command returns only the first non-PENDING reply, so Success reflects the driver's
        ' answer.
        Assert.True(f.Command("EQUIPMENT", "Directory", "Id=" & f.EquipmentId).Success)
        Assert.True(f.WaitUntil(Function() f.Device("204") IsNot Nothing AndAlso f.Device("204").Value("Name") = "Diana Fraser"))
        ' 201 already existed from the fixture, and the sync must not add it a second time.
        Assert.Equal(1, f.Get("DEVICE").Where(Function(d) d.Value("ShortName") = "201").Count())
    End Sub

    <Fact> Public Sub DevicesAreMonitoredAndShowTheirState()
        For Each s As String In {"201", "202", "203"}
            Assert.True(f.WaitUntil(Function() f.Device(s) IsNot Nothing AndAlso f.Device(s).Value("State") = "ONHOOK"), s)
        Next
    End Sub

    <Fact> Public Sub CallIsMadeAnsweredHeldTransferredAndCleared()
        Assert.True(f.WaitUntil(Function() f.Device("203") IsNot Nothing AndAlso f.Device("203").Value("State") = "ONHOOK"))
        Assert.True(f.Command("DEVICE", "MakeCall", "Id=" & f.Device("201").Id & ",Destination=202").Success)
        ' Leg waits up to 10 s and returns Nothing on timeout, which the NotNull checks turn into
        ' failures.
        Dim a As dbPacket = f.Leg("201", "RINGBACK"), b As dbPacket = f.Leg("202", "RINGING")
        Assert.NotNull(a)
        Assert.NotNull(b)
        Assert.Equal("202", a.Value("Called\Tel"))
        Assert.True(f.Command("CONNECTION", "Answer", "Id=" & b.Id).Success)
        Assert.NotNull(f.Leg("201", "CONNECTED"))
        Assert.NotNull(f.Leg("202", "CONNECTED"))
        f.Command("CONNECTION", "Hold", "Id=" & a.Id)
        Assert.NotNull(f.Leg("201", "HELD"))
        f.Command("CONNECTION", "Unhold", "Id=" & a.Id)
        Assert.NotNull(f.Leg("201", "CONNECTED"))

        ' After the blind transfer, 202's leg b must vanish from CONNECTION while 203 rings.
        f.Command("CONNECTION", "TransferBlind", "Id=" & b.Id & ",Destination=203")
        Dim c As dbPacket = f.Leg("203", "RINGING")
        Assert.NotNull(c)
        Assert.True(f.WaitUntil(Function() f.Get("CONNECTION").All(Function(x) x.Id <> b.Id)))
        f.Command("CONNECTION", "Answer", "Id=" & c.Id)
        Assert.NotNull(f.Leg("203", "CONNECTED"))
        f.Command("CONNECTION", "Hangup", "Id=" & c.Id)
        ' The count covers every connection on the server, so any call left on another equipment
        ' would fail this.
        Assert.True(f.WaitUntil(Function() f.Get("CONNECTION").Count = 0))
        ' The caller's leg a survives as a CONNECTIONHISTORY record with the same Id.
        Assert.True(f.WaitUntil(Function() f.Get("CONNECTIONHISTORY").Any(Function(h) h.Id = a.Id)))
    End Sub

    <Fact> Public Sub FeatureAndAgentCommandsReachTheDriverAndAnswer()
        Dim s202 As String = f.Device("202").Id
        Assert.True(f.Command("DEVICE", "Feature", "Id=" & s202 & ",Feature=Forward,State=203").Success)
        Assert.True(f.WaitUntil(Function() f.Device("202").Value("ForwardState") = "203"))
        Assert.True(f.Command("DEVICE", "Feature", "Id=" & s202 & ",Feature=DND,State=ON").Success)
        Assert.True(f.WaitUntil(Function() f.Device("202").Value("DndState") = "ON"))
        ' A feature the driver does not handle is refused with an error code, not left pending.
        Assert.Equal("COMMANDNOTSUPPORTED", f.Command("DEVICE", "Feature", "Id=" & s202 & ",Feature=Callback,State=1").ErrorCode)
        ' Agent commands need the ACD licence, which this server does not grant.
        Assert.Equal("NOPERMISSION", f.Command("DEVICE", "AgentLogin", "Id=" & s202 & ",Agent=101").ErrorCode)
    End Sub

    <Fact> Public Sub UnknownPbxTypeLeavesTheEquipmentWithoutADriver()
        Dim sId As String = f.Client.dbCreate("EQUIPMENT", New dbValues("ClassType=EP,Name=Other,PbxType=Nosuch")).Value("Id")
        ' The host has 3 s to try loading a driver. Without one, no Capabilities are set, the
        ' service keeps running, and the Demo equipment still answers.
        Threading.Thread.Sleep(3000)
        Assert.False(f.Get("EQUIPMENT").Single(Function(e) e.Id = sId).HasValue("Capabilities"))
        Assert.False(f.Service.HasExited)
        Assert.True(f.Command("EQUIPMENT", "Directory", "Id=" & f.EquipmentId).Success)
    End Sub
End Class
