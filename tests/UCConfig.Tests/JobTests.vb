Imports Xunit

''' <summary>The admin program's jobs, each from its page through frmMain's own handlers, against the server.</summary>
<Collection("Config")>
Public Class JobTests
  ''' <summary>
  ''' The shared fixture. Its program thread runs frmMain and answers the dialogs.
  ''' </summary>
  Private ReadOnly P As ConfigFixture

  Public Sub New(oFixture As ConfigFixture)
    P = oFixture
  End Sub

  ''' <summary>The first entity of a type that the server holds for the filter, or Nothing.</summary>
  Private Function Find(sEntity As String, sFilter As String) As dbPacket
    ' Polls for up to five seconds, because the program's saves reach the server asynchronously.
    ' FirstEntity gives an empty Id when nothing matches, and Nothing is returned then.
    Dim x As dbPacket = Nothing
    P.WaitFor(Function()
                ' The whole filter string goes to dbFilter, for example "ShortName=jdoe" or
                ' several comma-separated conditions such as "EquipmentId=…,ShortName=205".
                x = gSession.dbGet(sEntity, New dbFilter(sFilter), New dbFields("All")).FirstEntity
                Return Len(x.Id) > 0
              End Function, 5)
    Return If(Len(x.Id) > 0, x, Nothing)
  End Function

  ''' <summary>The entity of the type with the name (the name may be kept in the entity's settings).</summary>
  Private Function Named(sEntity As String, sName As String) As dbPacket
    Dim x As dbPacket = Nothing
    P.WaitFor(Function()
                ' Fetches every entity of the type and compares Name here, not through a server
                ' filter. The result is Nothing if none matches within five seconds.
                x = gSession.dbGet(sEntity, Nothing, New dbFields("All")).Entities.Cast(Of dbPacket).FirstOrDefault(Function(e) CStr(e.Value("Name")) = sName)
                Return x IsNot Nothing
              End Function, 5)
    Return x
  End Function

  ''' <summary>Selects the grid's row of the entity (as the user clicks it) once the live list shows it.</summary>
  Private Sub SelectRow(g As ctlMonitorGrid, sId As String)
    ' The grid fills from live updates, so the row is waited for first. Each row's Tag holds its
    ' entity's id.
    Assert.True(P.WaitFor(Function() g.Rows.Cast(Of DataGridViewRow).Any(Function(r) CStr(r.Tag) = sId)), "row not listed")
    P.Run(Sub()
            ' The selection is cleared first, so only this row is selected and the toolbar's Edit
            ' and Remove act on it alone.
            g.ClearSelection()
            g.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Tag) = sId).Selected = True
          End Sub)
  End Sub

  ''' <summary>The site (EP equipment): made on the new-site page the first time.</summary>
  Private Function Site() As String
    ' Any EP equipment already there is reused, so all tests share one site, whatever order they
    ' run in.
    Dim x As dbPacket = gSession.dbGet("EQUIPMENT", New dbFilter("ClassType", "EP"), New dbFields("Id")).FirstEntity
    If Len(x.Id) > 0 Then Return x.Id
    P.Run(Sub()
            ' Saving the new-site page creates the site, then Find polls until it appears under
            ' that name.
            gfrmMain.ItemClick("SITE")
            gfrmMain.siteName.Text = "Head Office"
            gfrmMain.siteSave.PerformClick()
          End Sub)
    ' If the site never shows within five seconds, Find gives Nothing and reading Id throws.
    Return Find("EQUIPMENT", "Name=Head Office").Id
  End Function

  <Fact> Public Sub StartsLoggedInAsAdministrator()
    P.Run(Sub()
            Assert.True(gSession.Connected)
            ' The log-in done by the fixture's dialog answers is that of SYSTEM, whose policy has
            ' Administrator set to "1".
            Assert.Equal("SYSTEM", gSession.User.Value("ShortName"))
            Assert.Equal("1", gSession.Policy.Value("Administrator"))
          End Sub)
  End Sub

  <Fact> Public Sub UsersAreCreatedEditedAndDeleted()
    P.Run(Sub()
            gfrmMain.ItemClick("USER")
            ' The Add click returns before the editor is filled in, so the editor is picked up
            ' afterwards with OpenForm.
            gfrmMain.tsUser.tsAdd.PerformClick()
          End Sub)
    Dim d As editUser = P.OpenForm(Of editUser)()
    P.Run(Sub()
            d.txtShortName.Text = "jdoe"
            d.txtName.Text = "John Doe"
            d.OK_Button.PerformClick()
          End Sub)
    ' Find polls until the saved user appears on the server.
    Dim xUser As dbPacket = Find("USER", "ShortName=jdoe")
    Assert.Equal("John Doe", xUser.Value("Name"))

    SelectRow(gfrmMain.grdUser, xUser.Id)
    P.Run(Sub() gfrmMain.tsUser.tsEdit.PerformClick())
    ' Edit opens a new editor, filled from the selected row's user.
    d = P.OpenForm(Of editUser)()
    P.Run(Sub()
            Assert.Equal("jdoe", d.txtShortName.Text)
            d.txtName.Text = "John Smith"
            d.OK_Button.PerformClick()
          End Sub)
    Assert.NotNull(Find("USER", "Name=John Smith"))

    ' Remove acts on the row that is still selected. Deletion is polled until a lookup by id gives
    ' an empty Id.
    P.Run(Sub() gfrmMain.tsUser.tsRemove.PerformClick())
    Assert.True(P.WaitFor(Function() Len(gSession.dbGet("USER", New dbFilter("Id", xUser.Id)).FirstEntity.Id) = 0))
  End Sub

  <Fact> Public Sub ClassicPagesKeepTheirButtonsInTheWindow()
    ' The classic menu came after the wizard: a page's Save button is where the user can click it.
    P.Run(Sub()
            gfrmMain.ItemClick("SITE")
            ' Save's bounds go to screen coordinates and back into frmMain's client coordinates,
            ' so both rectangles are compared in one space. Contains needs the whole button
            ' inside.
            Dim r As Drawing.Rectangle = gfrmMain.RectangleToClient(gfrmMain.siteSave.RectangleToScreen(gfrmMain.siteSave.ClientRectangle))
            Assert.True(gfrmMain.ClientRectangle.Contains(r), r.ToString & " outside " & gfrmMain.ClientRectangle.ToString)
          End Sub)
  End Sub

  <Fact> Public Sub SiteAndDemoPbxAreSaved()
    ' The first site is created or reused; a second one is refused below.
    Dim sId As String = Site()
    ' Without a PBX licence a second site is refused.
    Assert.Contains("Number of licenses exceeded: 0", P.Shown(Sub() gfrmMain.ItemClick("SITE")))
    P.Run(Sub()
            gfrmMain.ItemClick("PBX:" & sId)
            ' A demonstration PBX with extensions 201 to 205 and a duration of 30.
            gfrmMain.pbxType.SelectedItem = "Demonstration"
            gfrmMain.pbxDemoExts.Text = "201-205"
            gfrmMain.pbxDemoDuration.Text = "30"
            gfrmMain.pbxSave.PerformClick()
          End Sub)
    Dim x As dbPacket = Find("EQUIPMENT", "Id=" & sId)
    ' The page stores its choices on the site's equipment as PBXName and DemoExts.
    Assert.Equal("Demonstration", x.Value("PBXName"))
    Assert.Equal("201-205", x.Value("DemoExts"))
    ' The telephony service hosts the site's demo PBX: the page shows it online, the directory it is asked for
    ' makes the extensions, and its monitor shows the PBX going offline when the service stops.
    Dim oStart As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UCTelephony.exe") & """ -exe -Server=127.0.0.1 -Port=21990") With {.UseShellExecute = False}
    oStart.EnvironmentVariables("MONO_IOMAP") = "all"
    ' The telephony service is started against this server's port. Finally kills it, so it never
    ' outlives the test.
    Dim oTel As Process = Process.Start(oStart)
    Try
      ' ItemClick inside the condition reloads the page on every poll, so the status read is
      ' current. The wait is up to 30 seconds.
      Assert.True(P.WaitFor(Function()
                              gfrmMain.ItemClick("PBX:" & sId)
                              Return gfrmMain.pbxStatus.Text = "ONLINE" AndAlso gfrmMain.pbxBtnForceDir.Enabled
                            End Function, 30))
      ' Extension 204 of the site, one of the demo range 201-205.
      Dim oExt = Function() gSession.dbGet("DEVICE", New dbFilter("EquipmentId=" & sId & ",ShortName=204")).FirstEntity
      Assert.True(P.WaitFor(Function() Len(oExt().Id) > 0, 30))
      ' Deleting 204 and then forcing the directory must make it again, this time with the name
      ' the demo directory gives it.
      gSession.dbDelete("DEVICE", New dbFilter("Id", oExt().Id))
      P.Run(Sub() gfrmMain.pbxBtnForceDir.PerformClick())
      Assert.True(P.WaitFor(Function() oExt().Value("Name") = "Diana Fraser", 30))
    Finally
      oTel.Kill()
    End Try
    ' After the kill, the page must turn OFFLINE and disable the directory button.
    Assert.True(P.WaitFor(Function() gfrmMain.pbxStatus.Text = "OFFLINE" AndAlso Not gfrmMain.pbxBtnForceDir.Enabled, 30))
  End Sub

  <Fact> Public Sub ExtensionsAreCreatedAsARangeEditedAndDeleted()
    Dim sEq As String = Site()
    P.Run(Sub()
            gfrmMain.ItemClick("DEVICESDE:" & sEq)
            ' The DE page's Add opens the extension editor.
            gfrmMain.tsDevice_DE.tsAdd.PerformClick()
          End Sub)
    Dim d As editDeviceDE = P.OpenForm(Of editDeviceDE)()
    P.Run(Sub()
            ' A range in the short name: 201-205 makes five extensions.
            d.txtShortName.Text = "201-205"
            d.OK_Button.PerformClick()
          End Sub)
    Dim x As dbPacket = Find("DEVICE", "EquipmentId=" & sEq & ",ShortName=205")
    ' Each extension is named "Ext" plus its number, and the site holds exactly five DE devices.
    Assert.Equal("Ext 205", x.Value("Name"))
    Assert.Equal(5, gSession.dbGet("DEVICE", New dbFilter("EquipmentId=" & sEq & ",ClassType=DE")).Entities.Count)

    ' Extension 205 is renamed and then removed through the grid.
    SelectRow(gfrmMain.grdDevice_DE, x.Id)
    P.Run(Sub() gfrmMain.tsDevice_DE.tsEdit.PerformClick())
    d = P.OpenForm(Of editDeviceDE)()
    P.Run(Sub()
            d.txtName.Text = "Reception"
            d.OK_Button.PerformClick()
          End Sub)
    Assert.NotNull(Find("DEVICE", "Name=Reception"))
    P.Run(Sub() gfrmMain.tsDevice_DE.tsRemove.PerformClick())
    Assert.True(P.WaitFor(Function() Len(gSession.dbGet("DEVICE", New dbFilter("Id", x.Id)).FirstEntity.Id) = 0))
  End Sub

  <Fact> Public Sub EachDeviceClassOpensItsEditorAndVirtualDevicesNeedALicence()
    Dim sEq As String = Site()
    ' Each pair is a device class code and the editor type its page's Add must open. The toolbar
    ' is found by the name tsDevice_ plus the code.
    For Each o In {({"DA", GetType(editDeviceDA)}), ({"DT", GetType(editDeviceDT)}), ({"DP", GetType(editDeviceDP)}),
                   ({"DG", GetType(editDeviceDG)}), ({"DS", GetType(editDeviceDS)})}
      Dim d As frmEdit = Nothing
      P.Run(Sub()
              gfrmMain.ItemClick("DEVICES" & o(0) & ":" & sEq)
              CType(gfrmMain.Controls.Find("tsDevice_" & o(0), True)(0), ctlToolbar).tsAdd.PerformClick()
            End Sub)
      Assert.True(P.WaitFor(Function()
                              ' Any open frmEdit counts here. Cancel closes it before the next
                              ' class, so each pass sees only its own.
                              d = Application.OpenForms.OfType(Of frmEdit).FirstOrDefault
                              Return d IsNot Nothing
                            End Function), o(0))
      P.Run(Sub() d.Cancel_Button.PerformClick())
      ' The type is compared after Cancel; the closed form object is still there to ask.
      Assert.Equal(o(1), d.GetType)
    Next
    ' On the DV page, Add shows the licence message instead of opening an editor.
    Assert.Contains("Number of licenses exceeded: 0", P.Shown(Sub()
                                                                  gfrmMain.ItemClick("DEVICESDV")
                                                                  gfrmMain.tsDevice_DV.tsAdd.PerformClick()
                                                                End Sub))
    ' No editor may be left open after the refusal.
    Assert.Empty(Application.OpenForms.OfType(Of frmEdit))
  End Sub

  <Fact> Public Sub DeviceRangesAreParsedAndBounded()
    Dim sEq As String = Site()
    P.Run(Sub()
            gfrmMain.ItemClick("DEVICESDT:" & sEq)
            gfrmMain.tsDevice_DT.tsAdd.PerformClick()
          End Sub)
    Dim d As editDeviceDT = P.OpenForm(Of editDeviceDT)()
    ' A start above the end is refused with a message, and the editor stays open for the next try.
    Assert.Contains("The range 9-3 is invalid", P.Shown(Sub()
                                                          d.txtShortName.Text = "9-3"
                                                          d.OK_Button.PerformClick()
                                                        End Sub))
    ' 100-700 (601 numbers) and 1000-1500 (501) are both refused for their size, each with its own
    ' message.
    Assert.Contains("The range 100-700 is to large", P.Shown(Sub()
                                                               d.txtShortName.Text = "100-700"
                                                               d.OK_Button.PerformClick()
                                                             End Sub))
    Assert.Contains("The range 1000-1500 is to large", P.Shown(Sub()
                                                                 d.txtShortName.Text = "1000-1500"
                                                                 d.OK_Button.PerformClick()
                                                               End Sub))
    ' A prefix letter stays on each short name; a single number is a range of one.
    P.Run(Sub()
            ' Parts are comma-separated. The L prefix is kept on each number, and 305 alone makes
            ' a range of one.
            d.txtShortName.Text = "L301-302,305"
            d.OK_Button.PerformClick()
          End Sub)
    Dim x As dbPacket = Find("DEVICE", "EquipmentId=" & sEq & ",ShortName=L305")
    ' The name is "Trunk" plus the number, without the prefix.
    Assert.Equal("Trunk 305", x.Value("Name"))
    ' Only short names starting "L3" are compared, sorted, so other trunks on the site make no
    ' difference.
    Assert.Equal({"L301", "L302", "L305"}, gSession.dbGet("DEVICE", New dbFilter("EquipmentId=" & sEq & ",ClassType=DT")).Entities.Cast(Of dbPacket).Select(Function(e) CStr(e.Value("ShortName"))).Where(Function(n) n.StartsWith("L3")).OrderBy(Function(n) n))
  End Sub

  <Fact> Public Sub TenantsNeedALicenceAndPoliciesAreCreatedAndEdited()
    ' The tenant page's Add is refused by the licence check, with no editor.
    Assert.Contains("Number of licenses exceeded: 0", P.Shown(Sub()
                                                                  gfrmMain.ItemClick("TENANT")
                                                                  gfrmMain.tsTenant.tsAdd.PerformClick()
                                                                End Sub))
    P.Run(Sub()
            gfrmMain.ItemClick("POLICY")
            gfrmMain.tsPolicy.tsAdd.PerformClick()
          End Sub)
    Dim d As editPolicy = P.OpenForm(Of editPolicy)()
    P.Run(Sub()
            d.txtName.Text = "Supervisors"
            ' CheckState is set as a click sets it.
            d.chkAdministrator.CheckState = CheckState.Checked
            d.OK_Button.PerformClick()
          End Sub)
    Dim x As dbPacket = Find("POLICY", "Name=Supervisors")
    Assert.Equal("1", x.Value("Administrator"))
    SelectRow(gfrmMain.grdPolicy, x.Id)
    P.Run(Sub() gfrmMain.tsPolicy.tsEdit.PerformClick())
    d = P.OpenForm(Of editPolicy)()
    P.Run(Sub()
            Assert.True(d.chkAdministrator.Checked)
            d.chkAdministrator.CheckState = CheckState.Unchecked
            d.OK_Button.PerformClick()
          End Sub)
    ' Unticking stores Administrator as "0".
    Assert.NotNull(Find("POLICY", "Name=Supervisors,Administrator=0"))
  End Sub

  <Fact> Public Sub LicensingReadsTheLicencesAndRefusesABadCodeAndOnlineRegistration()
    P.Run(Sub()
            gfrmMain.ItemClick("LICENSING")
            ' The first row of the licence grid is the number of clients.
            Assert.Equal("Number of clients", gfrmMain.grdLicenses.Rows(0).Cells(0).Value)
            gfrmMain.licCustomer.Text = "Acme Ltd"
            gfrmMain.licAddress.Text = "1 High Street"
            gfrmMain.licTown.Text = "London"
            gfrmMain.licContact.Text = "Jane Roe"
            gfrmMain.licCountry.Text = "United Kingdom"
            gfrmMain.licEmail.Text = "jane@acme.example"
            gfrmMain.licTelephone.Text = "020 7946 0000"
            gfrmMain.licSerial.Text = "1111111E"
          End Sub)
    ' Any modal dialog other than the log-in form and message boxes is cast to frmLicense here.
    ' The unlock code typed is refused.
    P.Dialog = Sub(f)
                 CType(f, frmLicense).txtUnlock.Text = "0123456789ABCDEF"
                 CType(f, frmLicense).btnOk.PerformClick()
               End Sub
    Assert.Contains("An invalid unlock code was entered", P.Shown(Sub() gfrmMain.licRegisterPhone.PerformClick()))
    ' The web registration's reply arrives later, so its message is polled for among all the
    ' messages rather than taken from Shown.
    P.Shown(Sub() gfrmMain.licRegisterWeb.PerformClick())
    Assert.True(P.WaitFor(Function() P.Messages.Any(Function(m) m.Contains("This registration service accepts no registrations."))), String.Join("|", P.Messages))
    ' No client licence was stored: the value falls back to the empty default.
    Assert.Equal("", gSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "LICENSE"), New dbFields("All")).FirstEntity.Value("Licenses\CLIENT\Value", ""))
  End Sub

  <Fact> Public Sub ServicePagesSaveTheirSettingsAndShowTheServiceState()
    P.Run(Sub()
            gfrmMain.ItemClick("CALENDAR")
            ' The calendar and partner pages are saved. The AD page is typed into and then
            ' cancelled, all in one run.
            gfrmMain.excActivate.Checked = True
            gfrmMain.excServer.Text = "https://mail.example/EWS/Exchange.asmx"
            gfrmMain.calSave.PerformClick()
            gfrmMain.ItemClick("PARTNER")
            gfrmMain.parUserIdMatch.Text = "^9"
            gfrmMain.parSave.PerformClick()
            gfrmMain.ItemClick("AD")
            gfrmMain.adDomain.Text = "typed.example"
            ' Cancel on the AD page drops the typed domain and keeps its panel shown.
            gfrmMain.adsCancel.PerformClick()
            Assert.True(gfrmMain.pnlAD.Visible)
            Assert.Equal("", gfrmMain.adDomain.Text)
            gfrmMain.ItemClick("PARTNER")
          End Sub)
    ' Saved values land on SYSTEMPAGE entities named after the page, CALENDAR and PARTNERGATEWAY.
    Assert.Equal("https://mail.example/EWS/Exchange.asmx", Find("SYSTEMPAGE", "Id=CALENDAR").Value("EWSURL"))
    Assert.Equal("^9", Find("SYSTEMPAGE", "Id=PARTNERGATEWAY").Value("UserIdMatch"))
    ' The partner gateway service reports its state on its page: the page's monitor shows it.
    Dim oService As New Session
    ' A second session, logged in under the service's name, reports the state as the service
    ' would.
    oService.AutoConnect(ConfigFixture.Server, "Partner gateway", "SYSTEM", ConfigFixture.Password, "")
    oService.dbSet("SYSTEMPAGE", New dbFilter("Id", "PARTNERGATEWAY"), New dbValues("State=RUNNING,Text=Connected to the partner"))
    ' The page's monitor shows the new state without the page being reloaded.
    Assert.True(P.WaitFor(Function() gfrmMain.parStatus.Text = "RUNNING"))
    ' The last log line must end with the reported text.
    P.Run(Sub() Assert.EndsWith("Connected to the partner", CStr(gfrmMain.parLog.Items(gfrmMain.parLog.Items.Count - 1))))
  End Sub

  <Fact> Public Sub OnlinePageSavesActiveAndRemote()
    ' Ticked as a click ticks them (CheckState): Active's change enables Save.
    P.Run(Sub()
            gfrmMain.ItemClick("ONLINE")
            gfrmMain.onlineActivate.CheckState = CheckState.Checked
            gfrmMain.remoteActivate.CheckState = CheckState.Checked
            gfrmMain.onlineSave.PerformClick()
          End Sub)
    ' Both flags are saved as "1" on the ONLINE page's entity.
    Assert.NotNull(Find("SYSTEMPAGE", "Id=ONLINE,Active=1,RemoteActive=1"))
    P.Run(Sub()
            ' Leaving and coming back reloads the page from the server, so the ticks shown are the
            ' stored ones.
            gfrmMain.ItemClick("ARCHIVE")
            gfrmMain.ItemClick("ONLINE")
            Assert.True(gfrmMain.onlineActivate.Checked)
            Assert.True(gfrmMain.remoteActivate.Checked)
            gfrmMain.onlineActivate.CheckState = CheckState.Unchecked
            gfrmMain.onlineSave.PerformClick()
          End Sub)
    ' Unticking Active stores "0".
    Assert.NotNull(Find("SYSTEMPAGE", "Id=ONLINE,Active=0"))
  End Sub

  <Fact> Public Sub ListsAreCreatedEditedAndDeletedInTheirEditors()
    Dim sSite As String = Site()
    ' Each triple holds the page name, the suffix of its toolbar and grid control names (ts…,
    ' grd…) and the entity type on the server.
    For Each o In {({"RULES", "Rule", "RULE"}), ({"GEOLOCATION", "GeoLocation", "GEOLOCATION"}), ({"GROUP", "Group", "GROUP"}),
                   ({"COMPUTERS", "Computer_PC", "COMPUTER"}), ({"PACKAGES", "Package_PC", "PACKAGE"}),
                   ({"USERPROFILES", "UserProfile", "USERPROFILE"}), ({"AB", "AddressBook", "ADDRESSBOOK"})}
      Dim ts As ctlToolbar = Nothing, g As ctlMonitorGrid = Nothing, d As frmEdit = Nothing
      ' oEdit waits for the editor, types the name and presses OK. It serves both Add and Edit.
      Dim oEdit = Sub(sName As String)
                    Assert.True(P.WaitFor(Function()
                                            d = Application.OpenForms.OfType(Of frmEdit).FirstOrDefault
                                            Return d IsNot Nothing
                                          End Function), o(0))
                    P.Run(Sub()
                            d.Controls.Find("txtName", True)(0).Text = sName
                            d.OK_Button.PerformClick()
                          End Sub)
                  End Sub
      P.Run(Sub()
              gfrmMain.ItemClick(o(0))
              ts = CType(gfrmMain.Controls.Find("ts" & o(1), True)(0), ctlToolbar)
              g = CType(gfrmMain.Controls.Find("grd" & o(1), True)(0), ctlMonitorGrid)
              ts.tsAdd.PerformClick()
            End Sub)
      ' The new entity is named "New " plus the suffix, for example "New Rule". Named then finds
      ' it by that name.
      oEdit("New " & o(1))
      Dim x As dbPacket = Named(o(2), "New " & o(1))
      Assert.True(x IsNot Nothing, o(0))
      ' The grid row is selected by id, so Edit and Remove act on this entity.
      SelectRow(g, x.Id)
      P.Run(Sub() ts.tsEdit.PerformClick())
      oEdit("Renamed " & o(1))
      Assert.True(Named(o(2), "Renamed " & o(1)) IsNot Nothing, o(0))
      P.Run(Sub() ts.tsRemove.PerformClick())
      ' Deletion is polled by id. The page name labels any assert that fails.
      Assert.True(P.WaitFor(Function() Len(gSession.dbGet(o(2), New dbFilter("Id", x.Id)).FirstEntity.Id) = 0), o(0))
    Next
    ' A rule's or a location's own equipment goes with it (none here): the site stays.
    Assert.Equal(sSite, gSession.dbGet("EQUIPMENT", New dbFilter("Id", sSite)).FirstEntity.Id)
  End Sub

  <Fact> Public Sub CallHistoryShowsTheEndedCallsWithTheirNumbers()
    ' Extension 292 on the site; its id ties the events below to it.
    Dim sDev As String = gSession.dbCreate("DEVICE", New dbValues("ShortName=292,ClassType=DE,EquipmentId=" & Site())).Value("Id")
    Using oHost As New Session
      ' A service session acting as the telephony service hosts 292 under host id H292.
      Assert.True(oHost.AutoConnectService(ConfigFixture.Server, "Telephony", "SVC", "").Success)
      oHost.Send("<Packet><Command>Host</Command><Entity>Device</Entity><Hosts><Host><ShortName>292</ShortName><HostId>H292</HostId></Host></Hosts></Packet>")
      ' A call that only rings, then one that is answered, as the telephony service reports them
      For Each s In {"HM1,0201,RINGING", "HM2,0202,RINGING", "HM2,0202,CONNECTED", "HM1,,", "HM2,,"}
        Dim v() As String = s.Split(","c)
        ' IIf picks Update while a number is present, Remove otherwise. Every event still carries
        ' the device id and the called number 292.
        oHost.Send("<Packet Type=""Event""><Event>" & IIf(Len(v(1)) > 0, "Update", "Remove") & "</Event><Entity>Connection</Entity><Id>" & v(0) & "</Id><Values><DeviceId>" & sDev &
                   "</DeviceId><State>" & v(2) & "</State><Caller><Tel>" & v(1) & "</Tel></Caller><Called><Tel>292</Tel></Called></Values></Packet>")
        ' A short pause between events keeps them in the order sent.
        Threading.Thread.Sleep(200)
      Next
    End Using
    ' A row matches when its caller column (3) starts with the number: InStr gives 1 for a match
    ' at the start.
    Dim oRow = Function(sTel As String) gfrmMain.lstCallHistory.Grid.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) InStr(CStr(r.Cells(3).Value), sTel) = 1)
    Assert.True(P.WaitFor(Function()
                            ' Clicking the page inside the poll reloads the history on every try.
                            gfrmMain.ItemClick("CALLHISTORY")
                            Return oRow("0201") IsNot Nothing AndAlso oRow("0202") IsNot Nothing
                          End Function))
    P.Run(Sub()
            ' Column 4 holds the called side, starting with 292. Each row's Tag packet flags the
            ' call that only rang as Missed "1" and the answered call as "0".
            Assert.StartsWith("292", CStr(oRow("0201").Cells(4).Value))
            Assert.Equal("1", CType(oRow("0201").Tag, dbPacket).Value("Missed"))
            Assert.Equal("0", CType(oRow("0202").Tag, dbPacket).Value("Missed"))
          End Sub)
  End Sub

  <Fact> Public Sub UsersPhotoIsUploadedToTheServer()
    ' An 8 by 8 PNG, saved in a temporary folder of its own.
    Dim sPhoto As String = IO.Path.Combine(IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "uc_config_photo")).FullName, "photo.png")
    Using b As New Drawing.Bitmap(8, 8)
      b.Save(sPhoto, Drawing.Imaging.ImageFormat.Png)
    End Using
    Dim sUser As String = gSession.dbCreate("USER", New dbValues("ShortName=photo1,Name=Pat Photo")).Value("Id")
    P.Run(Sub() gfrmMain.ItemClick("USER"))
    SelectRow(gfrmMain.grdUser, sUser)
    P.Run(Sub() gfrmMain.tsUser.tsEdit.PerformClick())
    Dim d As editUser = P.OpenForm(Of editUser)()
    ' The file dialog is answered with the picture's name and Open. (Mono's dialog hangs on Open while it still makes
    ' thumbnails of a big folder: it opens in the picture's own folder, as when the user last took a file from there.)
    d.dlg.InitialDirectory = IO.Path.GetDirectoryName(sPhoto)
    ' Open is pressed once the dialog has been shown a while: pressed while it still makes the file's thumbnail, Mono's
    ' dialog waits for its thumbnail thread, which waits for the window thread (it hung now and then).
    Dim dShown As Date = Date.MaxValue
    P.Dialog = Sub(f)
                 If f.GetType.Name <> "DialogForm" OrElse Not f.Visible Then Return
                 If dShown = Date.MaxValue Then dShown = Now
                 If Now < dShown.AddSeconds(2) Then Return
                 P.Dialog = Nothing
                 Dim oField = Function(s As String) GetType(FileDialog).GetField(s, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(d.dlg)
                 CType(oField("fileNameComboBox"), ComboBox).Text = IO.Path.GetFileName(sPhoto)
                 CType(oField("openSaveButton"), Button).PerformClick()
               End Sub
    Try
      ' OnLinkClicked is protected, so the link's click is raised by reflection inside Run. The
      ' file dialog it opens is answered by P.Dialog.
      P.Run(Sub() GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(d.btnSelectImage, {New LinkLabelLinkClickedEventArgs(d.btnSelectImage.Links(0))}))
    Finally
      P.Dialog = Nothing
    End Try
    ' Photo holds the stored file name. Downloading it must give Base64 data equal to the
    ' picture's bytes.
    Dim sName As String = Find("USER", "Id=" & sUser).Value("Photo")
    Assert.EndsWith(".png", sName)
    Assert.Equal(IO.File.ReadAllBytes(sPhoto), Convert.FromBase64String(gSession.DownloadFile(sName, "").Value("Data")))
  End Sub

  <Fact> Public Sub HostedPbxShowsOnlineOnItsPage()
    Dim sId As String = Site()
    P.Run(Sub() gfrmMain.ItemClick("PBX:" & sId))
    Using oHost As New Session
      Assert.True(oHost.AutoConnectService(ConfigFixture.Server, "Telephony", "SVC", "").Success)
      ' Hosting the site's equipment under E1 turns the page ONLINE. End Using closes the session,
      ' and the page must turn OFFLINE.
      oHost.Send("<Packet><Command>Host</Command><Entity>Equipment</Entity><Hosts><Host><Id>" & sId & "</Id><HostId>E1</HostId></Host></Hosts></Packet>")
      Assert.True(P.WaitFor(Function() gfrmMain.pbxStatus.Text = "ONLINE"))
    End Using
    Assert.True(P.WaitFor(Function() gfrmMain.pbxStatus.Text = "OFFLINE"))
  End Sub

  <Fact> Public Sub PbxServiceIsStartedAndStoppedFromItsPage()
    Dim sId As String = Site()
    P.Run(Sub()
            gfrmMain.ItemClick("PBX:" & sId)
            gfrmMain.pbxType.SelectedItem = "Demonstration"
            gfrmMain.pbxDemoExts.Text = "201-205"
            gfrmMain.pbxSave.PerformClick()
          End Sub)
    ' The telephony service's settings: this test's server
    Dim sSettings As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UCTelephony.machine.xml")
    ' The settings file points the service at this test's port, the part of the fixture's address
    ' after the colon.
    IO.File.WriteAllText(sSettings, "<Machine><Server>127.0.0.1</Server><Port>" & ConfigFixture.Server.Split(":"c)(1) & "</Port></Machine>")
    Try
      ' The service has run once: the site names it, and the page offers to stop it while it runs.
      Dim oStart As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UCTelephony.exe") & """ -exe") With {.UseShellExecute = False}
      oStart.EnvironmentVariables("MONO_IOMAP") = "all"
      ' Started without -Server or -Port, so the service reads the settings file just written.
      Dim oTel As Process = Process.Start(oStart)
      Try
        Assert.True(P.WaitFor(Function()
                                gfrmMain.ItemClick("PBX:" & sId)
                                ' While the service runs, Stop/Start is enabled and the status is
                                ' anything but OFFLINE.
                                Return gfrmMain.pbxStopStart.Enabled AndAlso gfrmMain.pbxStatus.Text <> "OFFLINE"
                              End Function, 30))
      Finally
        oTel.Kill()
      End Try
      Assert.True(P.WaitFor(Function() gfrmMain.pbxStatus.Text = "OFFLINE", 30))
      ' Once the service is down, Stop/Start starts it from the page. It counts as up when the
      ' page shows CONNECTED with the directory button enabled, and the next click stops it again.
      P.Run(Sub() gfrmMain.pbxStopStart.PerformClick())
      Assert.True(P.WaitFor(Function() gfrmMain.pbxStatus.Text = "CONNECTED" AndAlso gfrmMain.pbxBtnForceDir.Enabled, 30))
      P.Run(Sub() gfrmMain.pbxStopStart.PerformClick())
      Assert.True(P.WaitFor(Function() gfrmMain.pbxStatus.Text = "OFFLINE", 30))
    Finally
      ' The service is stopped through the server and the settings file deleted, whatever the
      ' outcome.
      gSession.dbCommand("SESSION", "StopService", New dbPacket("Packet", "Service=UCTELEPHONY"))
      IO.File.Delete(sSettings)
    End Try
  End Sub

  <Fact> Public Sub DemoPbxGeneratedCallsShowOnTheCallsPage()
    Dim sId As String = Site()
    P.Run(Sub()
            gfrmMain.ItemClick("PBX:" & sId)
            gfrmMain.pbxType.SelectedItem = "Demonstration"
            ' Auto is ticked with extensions 201 to 204; the trailing comma is kept as typed.
            gfrmMain.pbxDemoAuto.Checked = True
            gfrmMain.pbxDemoExts.Text = "201,202,203,204,"
            gfrmMain.pbxSave.PerformClick()
            gfrmMain.ItemClick("CALLS")
          End Sub)
    Dim oStart As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UCTelephony.exe") & """ -exe -Server=127.0.0.1 -Port=21990") With {.UseShellExecute = False}
    oStart.EnvironmentVariables("MONO_IOMAP") = "all"
    Dim oTel As Process = Process.Start(oStart)
    Try
      ' Up to 60 seconds for the first call to appear on the calls page.
      Assert.True(P.WaitFor(Function() gfrmMain.lstCalls.Grid.Rows.Count > 0, 60))
    Finally
      oTel.Kill()
      ' Auto is unticked and saved again, so the site's PBX makes no more calls for later tests.
      P.Run(Sub()
              gfrmMain.ItemClick("PBX:" & sId)
              gfrmMain.pbxDemoAuto.Checked = False
              gfrmMain.pbxSave.PerformClick()
            End Sub)
    End Try
  End Sub

  <Fact> Public Sub CallsShowTheLiveCalls()
    Dim sDev As String = gSession.dbCreate("DEVICE", New dbValues("ShortName=290,ClassType=DE,EquipmentId=" & Site())).Value("Id")
    P.Run(Sub() gfrmMain.ItemClick("CALLS"))
    ' The telephony service hosts the extension and reports a call on it.
    Using oHost As New Session
      Assert.True(oHost.AutoConnectService(ConfigFixture.Server, "Telephony", "SVC", "").Success)
      oHost.Send("<Packet><Command>Host</Command><Entity>Device</Entity><Hosts><Host><ShortName>290</ShortName><HostId>H290</HostId></Host></Hosts></Packet>")
      Dim sCall As String = Guid.NewGuid.ToString
      ' A Call with a new GUID id, then a Connection on extension 290 tied to it through CallId.
      ' HC290 is the connection's id, used to remove it.
      oHost.Send("<Packet Type=""Event""><Event>Add</Event><Entity>Call</Entity><Id>" & sCall & "</Id><Values><Direction>Incoming</Direction><State>CONNECTED</State></Values></Packet>")
      oHost.Send("<Packet Type=""Event""><Event>Add</Event><Entity>Connection</Entity><HostId>HC290</HostId><Values><CallId>" & sCall & "</CallId><DeviceId>" & sDev & "</DeviceId><State>CONNECTED</State><Direction>Incoming</Direction></Values></Packet>")
      ' The calls grid lists the connection under its device id.
      Assert.True(P.WaitFor(Function() gfrmMain.lstCalls.Grid.Rows.Cast(Of DataGridViewRow).Any(Function(r) CStr(r.Cells("colDevice").Value) = sDev)))
      oHost.Send("<Packet Type=""Event""><Event>Remove</Event><Entity>Connection</Entity><Id>HC290</Id></Packet>")
      ' Removing the connection empties the grid.
      Assert.True(P.WaitFor(Function() gfrmMain.lstCalls.Grid.Rows.Count = 0))
    End Using
  End Sub

  <Fact> Public Sub RangeWithALowercasePrefixIsTakenAsTyped()
    Dim sEq As String = Site()
    P.Run(Sub()
            gfrmMain.ItemClick("DEVICESDT:" & sEq)
            gfrmMain.tsDevice_DT.tsAdd.PerformClick()
          End Sub)
    Dim d As editDeviceDT = P.OpenForm(Of editDeviceDT)()
    P.Run(Sub()
            ' A lower-case l prefix is typed.
            d.txtShortName.Text = "l411-412"
            d.OK_Button.PerformClick()
          End Sub)
    ' The number is stored with an upper-case L.
    Assert.NotNull(Find("DEVICE", "EquipmentId=" & sEq & ",ShortName=L412"))
    ' The range starts at 411, so no device numbered 410 may exist.
    Assert.Equal(0, Len(gSession.dbGet("DEVICE", New dbFilter("EquipmentId=" & sEq & ",ShortName=L410")).FirstEntity.Id))
  End Sub

  <Fact> Public Sub CancelOnTheAdvancedPageReloadsIt()
    Dim sId As String = Site()
    P.Run(Sub()
            gfrmMain.ItemClick("ADVANCED:" & sId)
            ' Typing enables the page's buttons. Cancel reloads the page, so the typed number is
            ' cleared and the buttons disabled again.
            gfrmMain.advDISA.Text = "0123"
            gfrmMain.advCancel.PerformClick()
            Assert.Equal("", gfrmMain.advDISA.Text)
            Assert.False(gfrmMain.advButtons.Enabled)
          End Sub)
  End Sub

  <Fact> Public Sub StoredServerAddressShowsOnThePbxPage()
    Dim sId As String = Site()
    ' The site's current values are read first and put back in Finally.
    Dim x As dbPacket = Find("EQUIPMENT", "Id=" & sId)
    ' PbxName and IP are set straight on the server; the page must show that IP when opened.
    gSession.dbSet("EQUIPMENT", New dbFilter("Id", sId), New dbValues("PbxName=Horizon,IP=xsp.example"))
    Try
      P.Run(Sub()
              gfrmMain.ItemClick("PBX:" & sId)
              Assert.Equal("xsp.example", gfrmMain.pbxIP.Text)
            End Sub)
    Finally
      ' Value with an empty default gives an empty string when the site held none.
      gSession.dbSet("EQUIPMENT", New dbFilter("Id", sId), New dbValues("PbxName=" & x.Value("PbxName", "") & ",IP=" & x.Value("IP", "")))
    End Try
  End Sub
End Class
