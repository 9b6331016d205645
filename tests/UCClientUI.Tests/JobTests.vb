Imports Xunit

''' <summary>
''' The jobs against the running server, through the library as the example joins it: the client's log-in
''' (UCClientUi.Initialize with the tray), and the controls and pickers that need only the session, logged in as
''' the admin program does (UCClientUi.AutoLogin, resource ADMINISTRATOR).
''' </summary>
<Collection("Server")>
Public Class JobTests
  ''' <summary>
  ''' The system user's password on the test server.
  ''' </summary>
  Private Const Password As String = "SYSTEM_PASSWORD_PLACEHOLDER"
  ''' <summary>
  ''' The fixture is shared across the Server collection; its Admin session creates and checks data
  ''' apart from the session under test.
  ''' </summary>
  Private ReadOnly f As ServerFixture

  Public Sub New(fixture As ServerFixture)
    f = fixture
    ' Each test starts from a session of its own; the one before is dropped unheard.
    Dim old As Session = UCClientUi.gSession
    UCClientUi.gSession = New Session
    old.Close()
  End Sub

  ''' <summary>
  ''' Initializes locally with empty settings, then logs in through AutoLogin with the ADMINISTRATOR
  ''' resource.
  ''' </summary>
  Private Shared Sub AdminLogIn()
    UCClientUi.InitializeLocal("UC Client", New dbPacket("Settings"))
    Assert.True(UCClientUi.AutoLogin(ServerFixture.Server, "UC Client", "system", Password, "ADMINISTRATOR").Success)
    ' The common device is given the logged-in session, for the controls and pickers that reach
    ' the server through it.
    UCClientUi.devCommon.SetProperty("Session", UCClientUi.Session)
  End Sub

  ''' <summary>
  ''' Balloon texts show as forms; InStr returns 0 when the text is absent, so any open form whose
  ''' title contains the text counts.
  ''' </summary>
  Private Shared Function Balloon(sText As String) As Boolean
    Return Application.OpenForms.Cast(Of Form).Any(Function(x) InStr(x.Text, sText) > 0)
  End Function

  <Fact> Public Sub ClientLogInIsRefusedForAWrongPasswordThenForWantOfTheClientLicence()
    ' The tray is set up before the client log-in, as the client starts with it.
    Dim tray As New TrayMenu
    tray.Initialize("UC Client", New dbPacket("Menu"), UCClientUi.Session.CommonDevice)
    Dim xConfig As New dbPacket("Settings")
    ' The server address and user mode come from the Machine part of the settings, and the log-in
    ' from the User part.
    xConfig.Value("Machine\Server") = ServerFixture.Server
    xConfig.Value("Machine\UserMode") = "SIMPLE"
    xConfig.Value("User\Username") = "system"
    xConfig.Value("User\Password") = "wrong"
    UCClientUi.Initialize("UC Client", "CLIENT", xConfig, True)
    ' With the wrong password nothing connects and no user is set; the balloon shows later, so the
    ' test waits for it.
    Assert.False(UCClientUi.Session.Connected)
    Assert.Null(UCClientUi.Session.User)
    Assert.True(ServerFixture.WaitUntil(Function() Balloon("The user/password specified was invalid.")))

    ' The right password logs in; the server, without a licence, refuses the CLIENT resource: the link
    ' closes and the client loads no device.
    xConfig.Value("User\Password") = Password
    UCClientUi.Initialize("UC Client", "CLIENT", xConfig, True)
    ' The user is known even though the link is already closed and the device's Id reads empty.
    Assert.Equal("SYSTEM", UCase(UCClientUi.Session.User.Value("ShortName")))
    Assert.False(UCClientUi.Session.Connected)
    Assert.Equal("", UCClientUi.Device.Id)
    ' The refusal is also reported in a balloon, waited for like the first.
    Assert.True(ServerFixture.WaitUntil(Function() Balloon("is not licensed.")))
    ' Hides the tray icon so it does not stay after the test.
    tray.HideTrayIcon()
  End Sub

  <Fact> Public Sub PresenceListFollowsTheDevicesLive()
    AdminLogIn()
    ' The list sits docked in a shown form, as it would in the client.
    Dim frm As New Form, lst As New PresenceList With {.Dock = DockStyle.Fill}
    frm.Controls.Add(lst)
    frm.Show()
    lst.Initialize("DEVICE", New dbFilter("All"))
    Dim grid As DataGridView = ServerFixture.Member(lst, "Grid")
    ' Row finds the grid row by its current number, or gives Nothing.
    Dim Row = Function(sTel As String) grid.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) CStr(r.Cells("colCurrentTel").Value) = sTel)
    ' Device 201 is expected among the server's existing devices.
    Assert.NotNull(Row("201"))

    ' A device that the server gains shows up; its state follows the server's.
    f.Admin.dbCreate("DEVICE", New dbValues("ClassType=DE,ShortName=203,Name=Carl Dahl"))
    ' On failure, the message lists every row as number/name.
    Assert.True(ServerFixture.WaitUntil(Function() Row("203") IsNot Nothing), String.Join(";", grid.Rows.Cast(Of DataGridViewRow).Select(Function(x) x.Cells("colCurrentTel").Value & "/" & x.Cells("colName").Value)))
    Assert.Equal("Carl Dahl", Row("203").Cells("colName").Value)
    ' The server state RINGING must show as Ringing.
    f.Admin.dbSet("DEVICE", New dbFilter("ShortName", "203"), New dbValues("State=RINGING"))
    Assert.True(ServerFixture.WaitUntil(Function() CStr(Row("203").Cells("colState").Value) = "Ringing"), CStr(Row("203").Cells("colState").Value))
    frm.Close()
  End Sub

  <Fact> Public Sub CallWindowShowsAnEndedCallWithItsLegs()
    AdminLogIn()
    ' One ended call with one connection leg linked by CallHistoryId; the call window's grid
    ' should show that single leg.
    Dim sCall As String = f.Admin.dbCreate("CALLHISTORY", New dbValues("CallerTel=0611000003,CalledTel=202,Direction=I,Start=2026-12-01 10:00:00,DurationTotal=65,Missed=0")).Value("Id")
    f.Admin.dbCreate("CONNECTIONHISTORY", New dbValues("CallHistoryId=" & sCall & ",ContactTel=0611000003,Direction=I,Start=2026-12-01 10:00:00,DurationTotal=65,ClassType=XC"))
    ' ShowCall opens frmCall, which the test finds among the open forms by its type name.
    UCClientUi.ShowCall(sCall, Nothing)
    Dim frm As Form = Application.OpenForms.Cast(Of Form).First(Function(x) x.GetType().Name = "frmCall")
    Assert.Equal("0611000003", CType(ServerFixture.Member(frm, "txtCaller"), TextBox).Text)
    Assert.Equal(1, CType(ServerFixture.Member(frm, "Grid"), DataGridView).Rows.Count)
    frm.Close()
  End Sub

  <Fact> Public Sub ContactFormSavesAndDeletesTheContactItOpened()
    AdminLogIn()
    ' A contact is created in an existing directory, and the form opened on it changes its name.
    Dim sId As String = f.Admin.dbCreate("CONTACT", New dbValues("DirectoryId=10000000-1000-1000-1000-100000000c03,Contact=Dora Ek")).Value("Id")
    Dim frm As frmContact_Deprecated = UCClientUi.ShowContact_Deprecated(sId, Nothing)
    CType(ServerFixture.Member(frm, "txtName"), TextBox).Text = "Dora Eklund"
    ' Save writes to the server, which the test checks through the admin session.
    ServerFixture.Click(frm, "btnSave")
    Assert.Equal("Dora Eklund", f.Admin.dbGet("CONTACT", New dbFilter("Id", sId)).FirstEntity.Value("Contact"))

    frm = UCClientUi.ShowContact_Deprecated(sId, Nothing)
    ' The delete asks for confirmation in a modal box, so its handler is set before the click; it
    ' presses the button whose text contains Yes.
    ServerFixture.OnForm("MessageBoxForm", Sub(dlg) dlg.Controls.OfType(Of Button).First(Function(x) InStr(x.Text, "Yes") > 0).PerformClick())
    ServerFixture.Click(frm, "btnDelete")
    ' Once the contact is deleted, the lookup finds no entity and reads an empty Id.
    Assert.Equal("", f.Admin.dbGet("CONTACT", New dbFilter("Id", sId)).FirstEntity.Id)
  End Sub

  <Fact> Public Sub ConnectionHistoryFillsAndFollowsTheServer()
    AdminLogIn()
    Dim sCall As String = f.Admin.dbCreate("CALLHISTORY", New dbValues("CallerTel=0611000004,CalledTel=201,Direction=I,DurationTotal=5,Missed=0")).Value("Id")
    ' The leg starts one minute ago in UTC, written as yyyy-MM-dd HH:mm:ss.
    f.Admin.dbCreate("CONNECTIONHISTORY", New dbValues("CallHistoryId=" & sCall & ",ContactTel=0611000004,Direction=I,Start=" & Format(Now.ToUniversalTime.AddMinutes(-1), "yyyy-MM-dd HH:mm:ss") & ",DurationTotal=5,ClassType=XC"))
    Dim frm As New Form, history As New CallHistory With {.Dock = DockStyle.Fill}
    frm.Controls.Add(history)
    frm.Show()
    history.Initialize("CONNECTION", New dbFilter("All"))
    Dim grid As DataGridView = ServerFixture.Member(history, "m_Grid")
    ' Shows looks for the number in any string cell of any row.
    Dim Shows = Function(sTel As String) grid.Rows.Cast(Of DataGridViewRow).Any(Function(r) r.Cells.Cast(Of DataGridViewCell).Any(Function(c) TypeOf c.Value Is String AndAlso InStr(CStr(c.Value), sTel) > 0))
    Assert.True(ServerFixture.WaitUntil(Function() Shows("0611000004")))
    ' A connection that ends later is added at the top while the first page shows.
    f.Admin.dbCreate("CONNECTIONHISTORY", New dbValues("CallHistoryId=" & sCall & ",ContactTel=0611000005,Direction=O,Start=" & Format(Now.ToUniversalTime, "yyyy-MM-dd HH:mm:ss") & ",DurationTotal=7,ClassType=XC"))
    ' The later leg, starting now, must appear without the list being reopened.
    Assert.True(ServerFixture.WaitUntil(Function() Shows("0611000005")))
    frm.Close()
  End Sub

  <Fact> Public Sub ConnectionHistoryShowsTheRecordingIcon()
    AdminLogIn()
    ' Recorded=1 marks the call as recorded.
    Dim sCall As String = f.Admin.dbCreate("CALLHISTORY", New dbValues("CallerTel=0611000006,CalledTel=201,Direction=I,DurationTotal=9,Missed=0,Recorded=1")).Value("Id")
    f.Admin.dbCreate("CONNECTIONHISTORY", New dbValues("CallHistoryId=" & sCall & ",ContactTel=0611000006,Direction=I,Start=" & Format(Now.ToUniversalTime, "yyyy-MM-dd HH:mm:ss") & ",DurationTotal=9,ClassType=XC"))
    Dim frm As New Form, history As New CallHistory With {.Dock = DockStyle.Fill}
    frm.Controls.Add(history)
    frm.Show()
    history.Initialize("CONNECTION", New dbFilter("All"))
    Dim grid As DataGridView = ServerFixture.Member(history, "m_Grid")
    ' Column 1 must turn visible once a recorded call is listed.
    Assert.True(ServerFixture.WaitUntil(Function() grid.Columns(1).Visible))
    frm.Close()
  End Sub

  <Fact> Public Sub PickersReturnTheSelection()
    AdminLogIn()
    ' Handlers are registered before the picker opens, because it is modal and blocks the call
    ' below.
    ServerFixture.OnForm("frmSelectEntity", Sub(dlg)
                                              Dim grid As DataGridView = ServerFixture.Member(dlg, "Grid")
                                              ' Selects the SYSTEM user's row; the result should
                                              ' carry its Name, System, as the first entity.
                                              grid.Rows.Cast(Of DataGridViewRow).First(Function(x) CStr(x.Cells("ShortName").Value) = "SYSTEM").Selected = True
                                              ServerFixture.Click(dlg, "OK")
                                            End Sub)
    Dim r As dbResult = UCClientUi.SelectEntity("USER", "", Nothing)
    Assert.True(r.Success, r.OuterXml)
    Assert.Equal("System", r.Packet.SubPacket("Entities\#1").Value("Name"))

    ' The peers picker searches the devices by name through the common device.
    ServerFixture.OnForm("frmSelectPeers", Sub(dlg)
                                             ' Searching for carter must leave exactly one device,
                                             ' which is then picked.
                                             CType(ServerFixture.Member(dlg, "txtName"), TextBox).Text = "carter"
                                             ServerFixture.Click(dlg, "Search")
                                             Dim grid As DataGridView = ServerFixture.Member(dlg, "Grid")
                                             Assert.Equal(1, grid.Rows.Count)
                                             grid.Rows(0).Selected = True
                                             ServerFixture.Click(dlg, "OK")
                                           End Sub)
    ' The peer comes back with its name, its current number 202 and its type.
    r = UCClientUi.SelectPeers("", Nothing, False)
    Assert.True(r.Success, r.OuterXml)
    Dim xPeer As dbPacket = r.Packet.SubPacket("Entities\#1")
    Assert.Equal("Ben Carter", xPeer.Value("Name"))
    Assert.Equal("202", xPeer.Value("CurrentTel"))
    Assert.Equal("DEVICE", xPeer.Value("Type"))
  End Sub

  <Fact> Public Sub PeersPickerListsThePeerTypeAskedFor()
    AdminLogIn()
    Dim sTypes As String = ""
    ' An empty search lists every peer the picker offers; the distinct type tags are collected
    ' before Cancel.
    ServerFixture.OnForm("frmSelectPeers", Sub(dlg)
                                             ServerFixture.Click(dlg, "Search")
                                             Dim iType As Integer = CType(ServerFixture.Member(dlg, "colType"), DataGridViewColumn).Index
                                             Dim grid As DataGridView = ServerFixture.Member(dlg, "Grid")
                                             sTypes = String.Join(",", grid.Rows.Cast(Of DataGridViewRow).Select(Function(x) CStr(x.Cells(iType).Tag)).Distinct())
                                             ServerFixture.Click(dlg, "Cancel")
                                           End Sub)
    ' When asked for DEVICE, the picker should list devices only.
    UCClientUi.SelectPeers("DEVICE", Nothing, False)
    Assert.Equal("DEVICE", sTypes)
  End Sub

  <Fact> Public Sub EntityPickerWithoutStateSearchesItsFirstColumn()
    AdminLogIn()
    Dim iShown As Integer = -1
    ServerFixture.OnForm("frmSelectEntity", Sub(dlg)
                                              Dim search As TextBox = ServerFixture.Member(dlg, "tsSearch")
                                              search.ForeColor = Drawing.Color.Black
                                              search.Text = "carter"
                                              Dim grid As DataGridView = ServerFixture.Member(dlg, "Grid")
                                              ' Rows that do not match are hidden, not removed, so
                                              ' the test counts the visible rows.
                                              iShown = grid.Rows.Cast(Of DataGridViewRow).Count(Function(x) x.Visible)
                                              ServerFixture.Click(dlg, "Cancel")
                                            End Sub)
    ' Only Id and Name are asked for, so Name is the first column searched, and one device matches
    ' carter.
    UCClientUi.SelectEntity("DEVICE", "", Nothing, New dbFields("Id,Name"), False, False)
    Assert.Equal(1, iShown)
  End Sub

  <Fact> Public Sub GroupPickerSavesTheMembersAdded()
    AdminLogIn()
    ' A group owned by the logged-in user, stored as EXTRADATA of Type Group.
    f.Admin.dbCreate("EXTRADATA", New dbValues("Name=Sales,Type=Group,EntityType=US,EntityId=" & UCClientUi.Session.User.Id))
    ' When the group picker opens, the test registers the entry handler before clicking Add,
    ' because the entry dialog is modal and the click returns only after it closes.
    ServerFixture.OnForm("frmSelectGroup", Sub(dlg)
                                             ' Fills the new member (txtUser takes the number,
                                             ' txtPassword the name), confirms it, then presses OK
                                             ' on the group picker.
                                             ServerFixture.OnForm("frmGroupEntry", Sub(entry)
                                                                                     CType(ServerFixture.Member(entry, "txtUser"), TextBox).Text = "202"
                                                                                     CType(ServerFixture.Member(entry, "txtPassword"), TextBox).Text = "Ben Carter"
                                                                                     ServerFixture.Click(entry, "OK")
                                                                                     ServerFixture.Click(dlg, "OK")
                                                                                   End Sub)
                                             ServerFixture.Click(dlg, "btnMemberAdd")
                                           End Sub)
    ' The saved group is read back through the admin session: it should hold one entry with the
    ' number and name given.
    Dim r As dbResult = UCClientUi.SelectGroup("")
    Assert.True(r.Success, r.OuterXml)
    Assert.Equal("Sales", r.Packet.Value("Name"))
    Dim xGroup As dbPacket = f.Admin.dbGet("EXTRADATA", New dbFilter("Id", r.Packet.Id)).FirstEntity
    Assert.Equal("1", xGroup.Value("Entries"))
    Assert.Equal("202", xGroup.Value("Entry1\ShortName"))
    Assert.Equal("Ben Carter", xGroup.Value("Entry1\Name"))
  End Sub

  <Fact> Public Sub GroupPickerEditsAMemberItLoaded()
    AdminLogIn()
    ' Dotted names store the member as Entry1\ShortName and Entry1\Name, with Entries counting
    ' one.
    Dim sId As String = f.Admin.dbCreate("EXTRADATA", New dbValues("Name=Support,Type=Group,EntityType=US,EntityId=" & UCClientUi.Session.User.Id & ",Entries=1,Entry1.ShortName=201,Entry1.Name=Anna")).Value("Id")
    ServerFixture.OnForm("frmSelectGroup", Sub(dlg)
                                             ' Picks the group by Id in the list and selects its
                                             ' only member row.
                                             Dim cmb As ComboBox = ServerFixture.Member(dlg, "cmbGroup")
                                             cmb.SelectedItem = cmb.Items.Cast(Of dbPacket).First(Function(x) x.Id = sId)
                                             CType(ServerFixture.Member(dlg, "Grid"), DataGridView).Rows(0).Selected = True
                                             ' Should the entry not show, the handler left waiting does nothing in a later test.
                                             Dim bEditing As Boolean = True
                                             ServerFixture.OnForm("frmGroupEntry", Sub(entry)
                                                                                     If Not bEditing Then Exit Sub
                                                                                     CType(ServerFixture.Member(entry, "txtPassword"), TextBox).Text = "Anna Berg"
                                                                                     ServerFixture.Click(entry, "OK")
                                                                                   End Sub)
                                             ' btnMemberEdit opens the entry modally and returns
                                             ' once the entry is confirmed; the flag is cleared
                                             ' after that.
                                             ServerFixture.Click(dlg, "btnMemberEdit")
                                             bEditing = False
                                             ServerFixture.Click(dlg, "OK")
                                           End Sub)
    UCClientUi.SelectGroup("")
    ' The group is read before it is deleted, and the checks run on that copy.
    Dim xGroup As dbPacket = f.Admin.dbGet("EXTRADATA", New dbFilter("Id", sId)).FirstEntity
    ' The group goes again, as the other group test picks the first group.
    f.Admin.dbDelete("EXTRADATA", New dbFilter("Id", sId))
    Assert.Equal("1", xGroup.Value("Entries"))
    Assert.Equal("Anna Berg", xGroup.Value("Entry1\Name"))
  End Sub
End Class
