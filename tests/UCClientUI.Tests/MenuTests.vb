Imports Xunit

''' <summary>The client's button menu (ctlMenu).</summary>
Public Class MenuTests
  <Fact> Public Sub ServicesMenuShowsADeviceButtonBeforeTheAddEntry()
    Dim frm As New Form, menu As New ctlMenu
    frm.Controls.Add(menu)
    frm.Show()
    ' The Services menu is rendered with the shared account list in place. A list left by an
    ' earlier test is kept, not replaced.
    If UCClientUi.gAccounts Is Nothing Then UCClientUi.gAccounts = New AccountManagement
    menu.RenderMenu("Services")
    ' Buttons are read from index 1. The first carries a tag starting "device(", and the add entry
    ' must come directly after it.
    Assert.StartsWith("device(", CStr(menu.MenuButtons(1).Tag))
    Assert.Equal("menu(AddDevice)", menu.MenuButtons(2).Tag)
    frm.Close()
  End Sub

  <Fact> Public Sub ProfileMenuCarriesTheProfilePicked()
    Dim frm As New Form, menu As New ctlMenu
    frm.Controls.Add(menu)
    frm.Show()
    menu.RenderMenu("Availability")
    ' The second Availability button carries a Menu action naming the Profile menu, with the
    ' picked profile as its argument.
    Assert.Equal("Menu(Profile,Profile=Meeting)", menu.MenuButtons(2).Tag)
    ' The host opens the menu named inside that action.
    menu.RenderMenu("Profile,Profile=Meeting")
    ' In the Profile menu, the first button sets the profile and then goes back to the
    ' Availability menu: two actions joined by a semicolon.
    Assert.Equal("Profile(Meeting);Menu(Availability)", menu.MenuButtons(1).Tag)
    frm.Close()
  End Sub
End Class
