Imports Xunit

''' <summary>The call panel: which of its calls is the active one; the ACD bar: the device's groups.</summary>
Public Class CallPanelTests
  <Fact> Public Sub ARingingCallTakesOverFromAnEndedOne()
    Dim panel As New CallPanel
    ' No telephony device is given; the calls are put straight into the panel's Connections list.
    panel.Initialize(CType(Nothing, UCClient.Interfaces.IDeviceTelephony), New dbFilter("All"))
    Dim calls As Entities = ServerFixture.Member(panel, "Connections")
    ' The ended call started a minute before the ringing one, and after Redraw the ringing call is
    ' the active one.
    calls.Add(New dbPacket("Connection", "Id=C1,State=DISCONNECTED,Start=2026-12-01 10:00:00"))
    calls.Add(New dbPacket("Connection", "Id=C2,State=RINGING,Start=2026-12-01 10:01:00"))
    panel.Redraw()
    Assert.Equal("C2", panel.ActiveConnection.Id)
  End Sub

  <Fact> Public Sub AcdListsTheDevicesGroupByName()
    ' The ACD bar gets its device through gDevice during Initialize; the old value is put back at
    ' once for the other tests.
    Dim dev As New Device, old As Interfaces.IDevice = UCClientUi.gDevice
    Dim xGroups As New dbPacket("AcdGroups")
    ' One group node, G1 named Support, should become the first grid row.
    xGroups.Value("G1\Name") = "Support"
    dev.SetProperty("AcdGroups", xGroups)
    UCClientUi.gDevice = dev
    Dim acd As New ACD
    acd.Initialize(dev)
    UCClientUi.gDevice = old
    Dim grid As DataGridView = ServerFixture.Member(acd, "grdQueues")
    Assert.Equal("Support", grid.Rows(0).Cells("colName").Value)
  End Sub
End Class
