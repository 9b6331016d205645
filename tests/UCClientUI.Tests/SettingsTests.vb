Imports Xunit

''' <summary>The settings dialog (UCClientUi.Configure, frmConfig) hands back the settings it was given, changed.</summary>
Public Class SettingsTests
  <Fact> Public Sub AnEventRuleAddedIsInTheSettingsReturned()
    ' Server and user name are set so the result can show that values the dialog never touched
    ' come back unchanged.
    Dim xConfig As New dbPacket("Settings")
    xConfig.Value("Machine\Server") = "uc.example.test"
    xConfig.Value("User\Username") = "anna"
    Dim sRow As String = ""
    ' Configure shows frmConfig modally and blocks, so the steps are queued on timers before the
    ' call. Once frmConfig shows, a second timer is armed for frmEvent, which opens from the add
    ' button.
    ServerFixture.OnForm("frmConfig", Sub(dlg)
                                        ServerFixture.OnForm("frmEvent", Sub(ev)
                                                                           CType(ServerFixture.Member(ev, "txtParams"), TextBox).Text = "http://crm.test/?tel=%Call\CallerContact\Tel%"
                                                                           ServerFixture.Click(ev, "OK")
                                                                         End Sub)
                                        ' The add click opens frmEvent modally. The handler armed
                                        ' just above types the parameters and presses OK, then the
                                        ' click returns with the new row in the grid.
                                        ServerFixture.Click(dlg, "setEventAdd")
                                        Dim grid As DataGridView = ServerFixture.Member(dlg, "grdEvents")
                                        ' Column 1 of the first row holds the rule's caption, and
                                        ' it is read before Save closes the dialog.
                                        sRow = grid.Rows(0).Cells(1).Value
                                        ServerFixture.Click(dlg, "btnSave")
                                      End Sub)
    Dim r As dbResult = UCClientUi.Configure("UC Client", xConfig)
    Assert.True(r.Success, r.OuterXml)
    Assert.Equal("Call: Ringing", sRow)
    ' The added rule comes back as Event1 under the applications path, with Id naming the event
    ' and Parameters keeping the placeholders as typed.
    Dim xEvent As dbPacket = r.Packet.SubPacket("User\Events\Applications\Event1")
    Assert.Equal("Ringing", xEvent.Value("Id"))
    Assert.Equal("http://crm.test/?tel=%Call\CallerContact\Tel%", xEvent.Value("Parameters"))
    Assert.Equal("uc.example.test", r.Packet.Value("Machine\Server"))
  End Sub

  <Fact> Public Sub AvailabilityActionKeepsItsSoftphone()
    ' ShowAvailabilityAction waits for the dialog, so OK is pressed from a timer once frmEdit
    ' shows.
    ServerFixture.OnForm("frmEdit", Sub(dlg) ServerFixture.Click(dlg, "OK_Button"))
    Dim xAction As dbPacket = New frmEdit().ShowAvailabilityAction(New dbPacket("Action1", "Action=FORWARD,Device=SOFTPHONE,Destination=0611000001"))
    ' The Device value passed in must come back as it was.
    Assert.Equal("SOFTPHONE", xAction.Value("Device"))
  End Sub
End Class
