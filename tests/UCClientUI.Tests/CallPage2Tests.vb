Imports System.Reflection
Imports Xunit

''' <summary>The call page's make-call panel: the favourites list and its editor.</summary>
Public Class CallPage2Tests
  <Fact> Public Sub EditOpensTheFavouriteShownOnTheRow()
    Dim xOld As dbPacket = Common.xCombinedSettings
    Common.xCombinedSettings = New dbPacket("Settings")
    Try
      ' Slots 2 and 3 are empty: the rows are Anna (slot 1), New (slot 2) and Ben (slot 4).
      Common.xCombinedSettings.Value("User\Favorites\Favorite1\Name") = "Anna"
      Common.xCombinedSettings.Value("User\Favorites\Favorite1\Number") = "201"
      Common.xCombinedSettings.Value("User\Favorites\Favorite4\Name") = "Ben"
      Common.xCombinedSettings.Value("User\Favorites\Favorite4\Number") = "202"
      Dim page As New CallPage2
      page.RenderMakeCallFavorites()
      GetType(CallPage2).GetMethod("makFavorite_CellContentClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(page, New Object() {Nothing, New DataGridViewCellEventArgs(3, 2)})
      Assert.Equal("Favorite 4", CType(ServerFixture.Member(page, "makFavLabel"), Label).Text)
      Assert.Equal("202", CType(ServerFixture.Member(page, "makFavTel"), TextBox).Text)
    Finally
      Common.xCombinedSettings = xOld
    End Try
  End Sub
End Class
