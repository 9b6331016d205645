Imports Xunit

''' <summary>The library's log-in on a session that is already connected (UCClientUi.Connect, then Login).</summary>
<Collection("Server")>
Public Class LoginTests
  Private Const Password As String = "SYSTEM_PASSWORD_PLACEHOLDER"

  ''' <summary>
  ''' xUnit hands in the shared server fixture, so the server is already running. A fresh Session
  ''' replaces the library's one before the old one is closed, so each test starts with an
  ''' unconnected session of its own.
  ''' </summary>
  Public Sub New(fixture As ServerFixture)
    Dim old As Session = UCClientUi.gSession
    UCClientUi.gSession = New Session
    old.Close()
  End Sub

  <Fact> Public Sub LoginWithAUserNameLogsInOnTheConnectedSession()
    Assert.True(UCClientUi.Connect(ServerFixture.Server).Success)
    ' Login runs on the session that Connect just opened. On failure, the result's XML is the
    ' assert message.
    Dim r As dbResult = UCClientUi.Login("UC Client", "system", Password)
    Assert.True(r.Success, r.OuterXml)
    ' The stored short name is upper-cased before the compare, so the check holds whatever case
    ' the account is kept in.
    Assert.Equal("SYSTEM", UCase(UCClientUi.Session.User.Value("ShortName")))
  End Sub
End Class
