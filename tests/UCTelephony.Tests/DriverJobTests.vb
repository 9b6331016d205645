Imports UCClient

''' <summary>Jobs of the drivers beside the Demo PBX, through the service and the server, where only the host shows the fault.</summary>
<Collection("Service")>
Public Class DriverJobTests
    Private ReadOnly f As ServiceFixture

    Public Sub New(ByVal fixture As ServiceFixture)
        f = fixture
    End Sub

    ''' <summary>The host loads the driver so that Mono reads its .dll.config: the lines open on the stand-in TAPI provider.</summary>
    <Fact> Public Sub CiscoLinesOpenOnTheirProviderAndShowTheirState()
        Assert.True(f.Cisco())
    End Sub

    ''' <summary>A blind transfer goes through a consultation whose dial tone dials the destination, then completes.</summary>
    <Fact> Public Sub CiscoBlindTransferRingsTheDestination()
        Assert.True(f.Cisco())
        Assert.True(f.Command("DEVICE", "MakeCall", "Id=" & f.Device("301").Id & ",Destination=302").Success)
        Dim b As dbPacket = f.Leg("302", "RINGING")
        f.Command("CONNECTION", "Answer", "Id=" & b.Id)
        Assert.NotNull(f.Leg("302", "CONNECTED"))
        f.Command("CONNECTION", "TransferBlind", "Id=" & b.Id & ",Destination=303")
        Dim c As dbPacket = f.Leg("303", "RINGING")
        Assert.NotNull(c)
        f.Command("CONNECTION", "Answer", "Id=" & c.Id)
        Assert.NotNull(f.Leg("303", "CONNECTED"))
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

    ''' <summary>An equipment changed to a PbxType that has a driver gets it: the host reads the change list of the server's update.</summary>
    <Fact> Public Sub EquipmentChangedToADriversPbxTypeLoadsIt()
        Assert.True(f.DemoConnected())
        Dim sId As String = f.Client.dbCreate("EQUIPMENT", New dbValues("ClassType=EP,Name=Later,PbxType=Nosuch")).Value("Id")
        Threading.Thread.Sleep(2000)
        f.Client.dbSet("EQUIPMENT", New dbFilter("Id", sId), New dbValues("PbxType=Demo"))
        Assert.True(f.WaitUntil(Function() f.Get("EQUIPMENT").Single(Function(e) e.Id = sId).Value("Capabilities\BlindTransfer") = "Yes"))
        f.Client.dbDelete("EQUIPMENT", New dbFilter("Id", sId))
    End Sub
End Class
