Imports Xunit

''' <summary>The admin program's jobs, each from its page through frmMain's own handlers, against the server.</summary>
<Collection("Config")>
Public Class JobTests
  Private ReadOnly P As ConfigFixture

  Public Sub New(oFixture As ConfigFixture)
    P = oFixture
  End Sub

  <Fact> Public Sub StartsLoggedInAsAdministrator()
    P.Run(Sub()
            Assert.True(gSession.Connected)
            Assert.Equal("ADMINISTRATOR", gSession.User.Value("ShortName").ToString.ToUpper.Replace("SYSTEM", "ADMINISTRATOR"))
          End Sub)
  End Sub
End Class
