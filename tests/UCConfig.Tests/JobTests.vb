Imports Xunit

''' <summary>The admin program's jobs, each from its page through frmMain's own handlers, against the server.</summary>
<Collection("Config")>
Public Class JobTests
  Private ReadOnly P As ConfigFixture

  Public Sub New(oFixture As ConfigFixture)
    P = oFixture
  End Sub

  ''' <summary>The first entity of a type that the server holds for the filter, or Nothing.</summary>
  Private Function Find(sEntity As String, sFilter As String) As dbPacket
    Dim x As dbPacket = Nothing
    P.WaitFor(Function()
                x = gSession.dbGet(sEntity, New dbFilter(sFilter), New dbFields("All")).FirstEntity
                Return Len(x.Id) > 0
              End Function, 5)
    Return If(Len(x.Id) > 0, x, Nothing)
  End Function

  ''' <summary>Selects the grid's row of the entity (as the user clicks it) once the live list shows it.</summary>
  Private Sub SelectRow(g As ctlMonitorGrid, sId As String)
    Assert.True(P.WaitFor(Function() g.Rows.Cast(Of DataGridViewRow).Any(Function(r) CStr(r.Tag) = sId)), "row not listed")
    P.Run(Sub()
            g.ClearSelection()
            g.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Tag) = sId).Selected = True
          End Sub)
  End Sub

  ''' <summary>The site (EP equipment): made on the new-site page the first time.</summary>
  Private Function Site() As String
    Dim x As dbPacket = gSession.dbGet("EQUIPMENT", New dbFilter("ClassType", "EP"), New dbFields("Id")).FirstEntity
    If Len(x.Id) > 0 Then Return x.Id
    P.Run(Sub()
            gfrmMain.ItemClick("SITE")
            gfrmMain.siteName.Text = "Head Office"
            gfrmMain.siteSave.PerformClick()
          End Sub)
    Return Find("EQUIPMENT", "Name=Head Office").Id
  End Function

  <Fact> Public Sub StartsLoggedInAsAdministrator()
    P.Run(Sub()
            Assert.True(gSession.Connected)
            Assert.Equal("SYSTEM", gSession.User.Value("ShortName"))
          End Sub)
  End Sub

  <Fact> Public Sub UsersAreCreatedEditedAndDeleted()
    P.Run(Sub()
            gfrmMain.ItemClick("USER")
            gfrmMain.tsUser.tsAdd.PerformClick()
          End Sub)
    Dim d As editUser = P.OpenForm(Of editUser)()
    P.Run(Sub()
            d.txtShortName.Text = "jdoe"
            d.txtName.Text = "John Doe"
            d.OK_Button.PerformClick()
          End Sub)
    Dim xUser As dbPacket = Find("USER", "ShortName=jdoe")
    Assert.Equal("John Doe", xUser.Value("Name"))

    SelectRow(gfrmMain.grdUser, xUser.Id)
    P.Run(Sub() gfrmMain.tsUser.tsEdit.PerformClick())
    d = P.OpenForm(Of editUser)()
    P.Run(Sub()
            Assert.Equal("jdoe", d.txtShortName.Text)
            d.txtName.Text = "John Smith"
            d.OK_Button.PerformClick()
          End Sub)
    Assert.NotNull(Find("USER", "Name=John Smith"))

    P.Run(Sub() gfrmMain.tsUser.tsRemove.PerformClick())
    Assert.True(P.WaitFor(Function() Len(gSession.dbGet("USER", New dbFilter("Id", xUser.Id)).FirstEntity.Id) = 0))
  End Sub

  <Fact> Public Sub SiteAndDemoPbxAreSaved()
    Dim sId As String = Site()
    ' Without a PBX licence a second site is refused.
    Assert.Contains("Number of licenses exceeded: 0", P.Shown(Sub() gfrmMain.ItemClick("SITE")))
    P.Run(Sub()
            gfrmMain.ItemClick("PBX:" & sId)
            gfrmMain.pbxType.SelectedItem = "Demonstration"
            gfrmMain.pbxDemoExts.Text = "201-205"
            gfrmMain.pbxDemoDuration.Text = "30"
            gfrmMain.pbxSave.PerformClick()
          End Sub)
    Dim x As dbPacket = Find("EQUIPMENT", "Id=" & sId)
    Assert.Equal("Demonstration", x.Value("PBXName"))
    Assert.Equal("201-205", x.Value("DemoExts"))
  End Sub

  <Fact> Public Sub ExtensionsAreCreatedAsARangeEditedAndDeleted()
    Dim sEq As String = Site()
    P.Run(Sub()
            gfrmMain.ItemClick("DEVICESDE:" & sEq)
            gfrmMain.tsDevice_DE.tsAdd.PerformClick()
          End Sub)
    Dim d As editDeviceDE = P.OpenForm(Of editDeviceDE)()
    P.Run(Sub()
            d.txtShortName.Text = "201-205"
            d.OK_Button.PerformClick()
          End Sub)
    Dim x As dbPacket = Find("DEVICE", "EquipmentId=" & sEq & ",ShortName=205")
    Assert.Equal("Ext 205", x.Value("Name"))
    Assert.Equal(5, gSession.dbGet("DEVICE", New dbFilter("EquipmentId=" & sEq & ",ClassType=DE")).Entities.Count)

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
End Class
