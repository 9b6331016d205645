Imports Xunit

''' <summary>The settings dialog opened and saved while the library holds no session object.</summary>
Public Class SettingsWithoutSessionTests
  ''' <summary>The error lines that the log holds for the place named.</summary>
  Private Shared Function LoggedErrors(sWhere As String) As Integer
    If Len(Common.gAppName) = 0 Then Common.gAppName = Process.GetCurrentProcess.ProcessName
    Dim sLog As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Common.gAppName & ".log")
    If Not IO.File.Exists(sLog) Then Return 0
    Return IO.File.ReadAllLines(sLog).Count(Function(s) s.EndsWith(sWhere))
  End Function

  <Fact> Public Sub SettingsLoadWithoutErrorsWhenThereIsNoSession()
    Dim old As Session = UCClientUi.gSession
    UCClientUi.gSession = Nothing
    Dim xConfig As New dbPacket("Settings")
    xConfig.Value("User\Username") = "anna"
    Dim iErrors As Integer = LoggedErrors("@ frmConfig.LoadConfig")
    ServerFixture.OnForm("frmConfig", Sub(dlg) ServerFixture.Click(dlg, "btnSave"))
    Dim r As dbResult = UCClientUi.Configure("UC Client", xConfig)
    UCClientUi.gSession = old
    Assert.True(r.Success, r.OuterXml)
    Assert.Equal(iErrors, LoggedErrors("@ frmConfig.LoadConfig"))
  End Sub
End Class
