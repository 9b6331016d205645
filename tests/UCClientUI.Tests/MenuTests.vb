Imports Xunit

''' <summary>The client's button menu (ctlMenu).</summary>
Public Class MenuTests
  <Fact> Public Sub ServicesMenuShowsADeviceButtonBeforeTheAddEntry()
    Dim frm As New Form, menu As New ctlMenu
    frm.Controls.Add(menu)
    frm.Show()
    If UCClientUi.gAccounts Is Nothing Then UCClientUi.gAccounts = New AccountManagement
    menu.RenderMenu("Services")
    Assert.StartsWith("device(", CStr(menu.MenuButtons(1).Tag))
    Assert.Equal("menu(AddDevice)", menu.MenuButtons(2).Tag)
    frm.Close()
  End Sub
End Class
