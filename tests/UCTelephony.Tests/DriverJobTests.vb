Imports UCClient

''' <summary>
''' Drivers of other PbxTypes through the same host and server, each on an equipment of its own against its stand-in
''' (stubs/PbxApi with this folder's pbx-standin.conf, stubs/AmiStandIn, stubs/Tapi, stubs/CstaPbx); the equipment and its devices go after.
''' </summary>
<Collection("Service")>
Public Class DriverJobTests
    Private ReadOnly f As ServiceFixture

    Public Sub New(ByVal fixture As ServiceFixture)
        f = fixture
    End Sub

    Private Function Equipment(ByVal sValues As String) As String
        Return f.Client.dbCreate("EQUIPMENT", New dbValues("ClassType=EP,AutoCreate=1," & sValues)).Value("Id")
    End Function

    Private Function Devices(ByVal sEquipment As String) As List(Of dbPacket)
        Return f.Get("DEVICE").Where(Function(d) d.Value("EquipmentId") = sEquipment).ToList()
    End Function

    Private Function Legs(ByVal sShortName As String) As List(Of dbPacket)
        Dim sDevice As String = f.Device(sShortName).Id
        Return f.Get("CONNECTION").Where(Function(c) c.Value("DeviceId") = sDevice).ToList()
    End Function

    ''' <summary>A command as the client sends it; these drivers answer PENDING and their events follow.</summary>
    Private Sub Send(ByVal sEntity As String, ByVal sCommand As String, ByVal sValues As String)
        f.Client.dbCommand(sEntity, sCommand, New dbValues(sValues), "D" & GetGuid(True))
    End Sub

    ''' <summary>Clears the calls of the devices, then removes the equipment and its devices.</summary>
    Private Sub Remove(ByVal sEquipment As String, ByVal aDevices() As String)
        For Each s As String In aDevices
            If f.Device(s) IsNot Nothing Then Legs(s).ForEach(Sub(c) Send("CONNECTION", "Hangup", "Id=" & c.Id))
        Next
        f.WaitUntil(Function() aDevices.All(Function(s) f.Device(s) Is Nothing OrElse Legs(s).Count = 0))
        f.Client.dbDelete("DEVICE", New dbFilter("EquipmentId", sEquipment))
        f.Client.dbDelete("EQUIPMENT", New dbFilter("Id", sEquipment))
    End Sub

    ''' <summary>
    ''' 012 reaches its TSAPI stand-in through the dllmap beside it, the host's snapshot shows the stations on hook, and a
    ''' consultation conferenced in leaves each party one connection.
    ''' </summary>
    <Fact> Public Sub AvayaStationsShowOnHookAndAConferenceLeavesOneConnectionAParty()
        Dim aDevices() As String = {"301", "302", "303"}
        Dim sEquipment As String = Equipment("Name=Avaya,PbxType=Avaya,TsapiServer=AES,TsapiUser=ctiuser,TsapiPassword=secret")
        Try
            For Each s As String In aDevices
                Assert.True(f.WaitUntil(Function() Devices(sEquipment).Any(Function(d) d.Value("ShortName") = s AndAlso d.Value("State") = "ONHOOK")), s)
            Next
            Send("DEVICE", "MakeCall", "Id=" & f.Device("301").Id & ",Destination=302")
            Send("CONNECTION", "Answer", "Id=" & f.Leg("302", "RINGING").Id)
            Dim sHeld As String = f.Leg("301", "CONNECTED").Id
            Send("CONNECTION", "SetupTransfer", "Id=" & sHeld & ",Destination=303")
            Send("CONNECTION", "Answer", "Id=" & f.Leg("303", "RINGING").Id)
            Send("CONNECTION", "ConferenceComplete", "Id=" & sHeld & ",ConsultId=" & f.Leg("301", "CONNECTED").Id)
            For Each s As String In aDevices
                Assert.True(f.WaitUntil(Function() Legs(s).Count = 1 AndAlso Legs(s)(0).Value("State") = "CONFERENCED"), s)
            Next
        Finally
            Remove(sEquipment, aDevices)
        End Try
    End Sub

    ''' <summary>037's directory, asked by the host for AutoCreate, makes the CTE stations devices.</summary>
    <Fact> Public Sub NortelDirectoryMakesTheStationsDevices()
        Dim sEquipment As String = Equipment("Name=Nortel,PbxType=Nortel,Ip=127.0.0.1")
        Try
            Assert.True(f.WaitUntil(Function() Devices(sEquipment).Count >= 3))
            Assert.Equal({"301", "302", "303"}, Devices(sEquipment).Select(Function(d) CStr(d.Value("ShortName"))).OrderBy(Function(s) s).ToArray())
        Finally
            Remove(sEquipment, {"301", "302", "303"})
        End Try
    End Sub

    ''' <summary>035 gives no call id of its own: the caller's and the called party's legs join one Call.</summary>
    <Fact> Public Sub AsteriskCallLegsJoinOneCall()
        Dim Pbx As Process = ServiceFixture.Start("AmiStandIn.exe", "22890 admin amp111 311=Ann 312=Ben")
        Threading.Thread.Sleep(2000)
        Dim sEquipment As String = Equipment("Name=Asterisk,PbxType=Asterisk,Ip=127.0.0.1:22890,User=admin,Password=amp111")
        Try
            Assert.True(f.WaitUntil(Function() Devices(sEquipment).Any(Function(d) d.Value("ShortName") = "312" AndAlso d.Value("State") = "ONHOOK")))
            Send("DEVICE", "MakeCall", "Id=" & f.Device("311").Id & ",Destination=312")
            Dim sCall As String = f.Leg("312", "RINGING").Value("CallId")
            Assert.Equal(sCall, Legs("311").Single().Value("CallId"))
        Finally
            Remove(sEquipment, {"311", "312"})
            Pbx.Kill()
        End Try
    End Sub

    ''' <summary>The host loads the driver so that Mono reads its .dll.config: the lines open on the stand-in TAPI provider.</summary>
    <Fact> Public Sub CiscoLinesOpenOnTheirProviderAndShowTheirState()
        Assert.True(f.Cisco())
    End Sub

    ''' <summary>A blind transfer goes through a consultation whose dial tone dials the destination, then completes.</summary>
    <Fact> Public Sub CiscoBlindTransferRingsTheDestination()
        Assert.True(f.Cisco())
        Assert.True(f.Command("DEVICE", "MakeCall", "Id=" & f.Device("501").Id & ",Destination=502").Success)
        Dim b As dbPacket = f.Leg("502", "RINGING")
        f.Command("CONNECTION", "Answer", "Id=" & b.Id)
        Assert.NotNull(f.Leg("502", "CONNECTED"))
        f.Command("CONNECTION", "TransferBlind", "Id=" & b.Id & ",Destination=503")
        Dim c As dbPacket = f.Leg("503", "RINGING")
        Assert.NotNull(c)
        f.Command("CONNECTION", "Answer", "Id=" & c.Id)
        Assert.NotNull(f.Leg("503", "CONNECTED"))
        f.Command("CONNECTION", "Hangup", "Id=" & c.Id)
        Assert.True(f.WaitUntil(Function() f.Get("CONNECTION").Count = 0))
    End Sub

    ''' <summary>The Intelbras directory answers its escape request; when the link goes, the host marks the devices OFFLINE.</summary>
    <Fact> Public Sub IntelbrasDirectoryMakesTheDevicesAndALostLinkTakesThemOffline()
        For Each s As String In {"401", "402"}
            Assert.True(f.WaitUntil(Function() f.Device(s) IsNot Nothing AndAlso f.Device(s).Value("State") = "ONHOOK", 30), s)
        Next
        f.Csta.Stop()
        Try
            Assert.True(f.WaitUntil(Function() f.Device("401").Value("State") = "OFFLINE" AndAlso f.Device("402").Value("State") = "OFFLINE"))
        Finally
            ' The host's retry timer takes the link up again.
            f.Csta.Start("127.0.0.1", ServiceFixture.CstaPort)
        End Try
    End Sub

    ''' <summary>The IP Office directory's SNMP answer gives the row's short name, also for row 200, whose index takes two bytes in the OID.</summary>
    <Fact> Public Sub IpOfficeDirectoryRowsGiveTheirNames()
        Dim t As Type = Reflection.Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "torviniaIPOffice1.dll")).GetType("torviniaIPOffice1.SnmpQuery")
        Dim q As IDisposable = CType(Activator.CreateInstance(t, "127.0.0.1", 161), IDisposable)
        For Each sIndex As String In {ChrW(5), ChrW(&H81) & ChrW(&H48)}
            Dim sOid As String = String.Concat(New Integer() {&H2B, 6, 1, 4, 1, &HB5, &H69, 2, 2, 1, 1, 1, 1, 1, 2, 1, 3}.Select(Function(b) ChrW(b))) & sIndex
            Dim sPdu As String = CstaPbx.Tlv(&H30, CstaPbx.Tlv(2, ChrW(0)) & CstaPbx.Tlv(4, "public") & CstaPbx.Tlv(&HA2, CstaPbx.Tlv(2, ChrW(0)) & CstaPbx.Tlv(2, ChrW(0)) & CstaPbx.Tlv(2, ChrW(0)) & CstaPbx.Tlv(&H30, CstaPbx.Tlv(&H30, CstaPbx.Tlv(6, sOid) & CstaPbx.Tlv(4, "Anna")))))
            Assert.Equal("Anna", t.GetMethod("ProcessResponse").Invoke(q, {sPdu.Select(Function(c) CByte(AscW(c))).ToArray()}))
        Next
        q.Dispose()
    End Sub

    ''' <summary>An equipment changed to a PbxType that has a driver gets it: the host reads the change list of the server's update.</summary>
    <Fact> Public Sub EquipmentChangedToADriversPbxTypeLoadsIt()
        Assert.True(f.DemoConnected())
        Dim sId As String = f.Client.dbCreate("EQUIPMENT", New dbValues("ClassType=EP,Name=Later,PbxType=Nosuch")).Value("Id")
        Threading.Thread.Sleep(2000)
        f.Client.dbSet("EQUIPMENT", New dbFilter("Id", sId), New dbValues("PbxType=Demo"))
        Assert.True(f.WaitUntil(Function() f.Get("EQUIPMENT").Single(Function(e) e.Id = sId).Value("Capabilities\BlindTransfer") = "Yes"))
        f.Client.dbDelete("EQUIPMENT", New dbFilter("Id", sId))
    End Sub

    ''' <summary>A removed equipment's link to its PBX is closed by the host.</summary>
    <Fact> Public Sub RemovedEquipmentClosesItsPbxLink()
        Dim x As New CstaPbx.Pbx("csta2", "411:Ada Moss") With {.Password = "secret"}
        x.Start("127.0.0.1", ServiceFixture.CstaPort + 1)
        Try
            Dim sEquipment As String = Equipment("Name=Intelbras 2,PbxType=CSTA2,Ip=127.0.0.1,CstaPort=" & (ServiceFixture.CstaPort + 1) & ",PbxFullType=Intelbras Impacta,User=cti,Password=secret")
            Assert.True(f.WaitUntil(Function() Devices(sEquipment).Any(Function(d) d.Value("ShortName") = "411" AndAlso d.Value("State") = "ONHOOK"), 30))
            Remove(sEquipment, {"411"})
            Assert.True(f.WaitUntil(Function() x.Switch.Links.Count = 0))
        Finally
            x.Stop()
        End Try
    End Sub
End Class
