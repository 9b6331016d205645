Imports Xunit

''' <summary>The admin entity list (ConfigurationList): its toolbar follows the entity type.</summary>
Public Class ConfigurationListTests
  <Fact> Public Sub SearchComesBackAfterATypeWithoutIt()
    Dim lst As New ConfigurationList
    lst.EntityType = "MATCHING"
    Assert.False(CType(ServerFixture.Member(lst, "tsSearch"), ToolStripItem).Available)
    lst.EntityType = "USER"
    Assert.True(CType(ServerFixture.Member(lst, "tsSearch"), ToolStripItem).Available)
  End Sub
End Class
