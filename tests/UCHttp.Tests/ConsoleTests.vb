Imports System.Net
Imports System.Net.Http
Imports Xunit

''' <summary>
''' The web console as its users start it (UCHttp.exe -debug with the pages shipped in 008_UCHttp/html) in front of
''' the server (UCServer.exe -exe, on a port and a new database of its own).
''' </summary>
Public Class ConsoleFixture
  Implements IDisposable

  ''' <summary>
  ''' Base address of the console; its port matches the HttpPort that the constructor writes into
  ''' the settings file.
  ''' </summary>
  Public Const Web As String = "http://127.0.0.1:22281"
  ''' <summary>
  ''' Written next to the test binaries before UCHttp starts, and deleted in Dispose.
  ''' </summary>
  Private ReadOnly m_Settings As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UCHttp.machine.xml")
  Private ReadOnly m_Server As Process, m_Http As Process

  Public Sub New()
    Dim sBin As String = AppDomain.CurrentDomain.BaseDirectory
    ' Port 22250 is the same port UCServer is started on below.
    IO.File.WriteAllText(m_Settings, "<Machine><Port>22250</Port><HttpPort>22281</HttpPort><HttpsPort>22284</HttpsPort></Machine>")
    ' Drops the test database left by an earlier run; any failure, such as the database not
    ' existing, is swallowed so that start-up goes on.
    Try
      Using oCommand As New SqlServerOnMariaDb.SqlCommand("Drop Database uc_http_test", New SqlServerOnMariaDb.SqlConnection("Server=(local)\UCSERVER;Database=Master"))
        oCommand.ExecuteNonQuery()
      End Using
    Catch ex As Exception
    End Try
    m_Server = Start("UCServer.exe", "-exe -port=22250 -dbname=uc_http_test")
    ' Polls once a second, up to 60 times, until a login succeeds; if none does, the loop just
    ' ends and the console is started anyway.
    For i As Integer = 1 To 60
      Threading.Thread.Sleep(1000)
      Using s As New UCClient.Session
        If s.AutoConnect("127.0.0.1:22250", "Tests", "system", "SYSTEM_PASSWORD_PLACEHOLDER", "").Success Then Exit For
      End Using
    Next
    ' The pages folder is a path relative to the test binaries, quoted so a space in it stays one
    ' argument.
    m_Http = Start("UCHttp.exe", "-debug """ & IO.Path.Combine(sBin, "..", "008_UCHttp", "html") & """")
    ' Up to 30 one-second tries; while nothing listens, Send returns ServiceUnavailable, so the
    ' loop keeps trying.
    For i As Integer = 1 To 30
      Threading.Thread.Sleep(1000)
      If Send("/index.htm").StatusCode = HttpStatusCode.OK Then Exit For
    Next
  End Sub

  Private Function Start(sExe As String, sArgs As String) As Process
    ' Runs the program under mono; shell execution is off because ProcessStartInfo only passes
    ' EnvironmentVariables when UseShellExecute is False.
    Dim oStart As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sExe) & """ " & sArgs) With {.UseShellExecute = False}
    oStart.EnvironmentVariables("MONO_IOMAP") = "all"
    Return Process.Start(oStart)
  End Function

  ''' <summary>A GET, or a POST of a form, with the SessionId cookie if one is given; redirects are not followed.</summary>
  Public Function Send(sPath As String, Optional sForm As String = Nothing, Optional sSessionId As String = "") As HttpResponseMessage
    ' A new handler per request keeps no cookie jar and follows no redirect, so a test sees each
    ' 302 with its Location and sends the session cookie only when it passes one.
    Using h As New HttpClientHandler With {.AllowAutoRedirect = False, .UseCookies = False}, c As New HttpClient(h)
      Dim m As New HttpRequestMessage(If(sForm Is Nothing, HttpMethod.Get, HttpMethod.Post), Web & sPath)
      If sForm IsNot Nothing Then m.Content = New StringContent(sForm, Text.Encoding.UTF8, "application/x-www-form-urlencoded")
      If Len(sSessionId) > 0 Then m.Headers.Add("Cookie", "SessionId=" & sSessionId)
      Try
        ' Blocks on the task; a refused connection surfaces as an AggregateException and becomes a
        ' 503, which the start-up loop reads as "not ready yet".
        Return c.SendAsync(m).Result
      Catch ex As AggregateException
        Return New HttpResponseMessage(HttpStatusCode.ServiceUnavailable)
      End Try
    End Using
  End Function

  ''' <summary>Logs in through the login page and gives the SessionId cookie set ("" if none).</summary>
  Public Function Login(sPassword As String, Optional ByRef sLocation As String = "") As String
    Dim r As HttpResponseMessage = Send("/Login.htm", "User=system&Password=" & sPassword)
    ' The null-conditional leaves sLocation Nothing when the answer has no Location header.
    sLocation = r.Headers.Location?.OriginalString
    Dim sCookies As IEnumerable(Of String) = Nothing
    If Not r.Headers.TryGetValues("Set-Cookie", sCookies) Then Return ""
    ' From a Set-Cookie of "SessionId=abc; Path=/" this gives "abc"; with no SessionId among the
    ' cookies the unmatched group gives "".
    Return Text.RegularExpressions.Regex.Match(String.Join(";", sCookies), "SessionId=([^;]*)").Groups(1).Value
  End Function

  Public Sub Dispose() Implements IDisposable.Dispose
    ' The console is stopped before the server; a process that never started or has already exited
    ' is skipped.
    For Each p As Process In {m_Http, m_Server}
      If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
    Next
    IO.File.Delete(m_Settings)
  End Sub
End Class

Public Class ConsoleTests
  Implements IClassFixture(Of ConsoleFixture)

  Private ReadOnly f As ConsoleFixture

  Public Sub New(fixture As ConsoleFixture)
    f = fixture
  End Sub

  <Fact> Public Sub ServesAPageFromItsFolder()
    Dim r As HttpResponseMessage = f.Send("/index.htm")
    Assert.Equal(HttpStatusCode.OK, r.StatusCode)
    Assert.Contains("<h1>Unified Communications</h1>", r.Content.ReadAsStringAsync.Result)
  End Sub

  <Fact> Public Sub LoginSetsTheSessionCookieAndAWrongPasswordIsRefused()
    Dim sLocation As String = ""
    Assert.Equal("", f.Login("wrong", sLocation))
    ' A refused login redirects to $Unauthorized.htm, with the $ kept as the console sends it.
    Assert.Equal("$Unauthorized.htm", sLocation)
    ' Only the length is checked: a good login gives a 36-character session id and redirects to
    ' the user page.
    Assert.Equal(36, f.Login("SYSTEM_PASSWORD_PLACEHOLDER", sLocation).Length)
    Assert.Equal("/User.hxml", sLocation)
  End Sub

  <Fact> Public Sub HxmlPageAndDbAnswerWithTheServersValues()
    Dim sId As String = f.Login("SYSTEM_PASSWORD_PLACEHOLDER")
    Assert.Contains("<h1>System</h1>", f.Send("/User.hxml", , sId).Content.ReadAsStringAsync.Result)
    ' The query string carries the request: Filter_ and Fields_ prefixes name a filter field and a
    ' field to return, and the answer comes back as XML.
    Dim r As HttpResponseMessage = f.Send("/DB?Entity=User&Command=Get&Filter_ShortName=SYSTEM&Fields_Name=", , sId)
    Assert.Equal("application/xml", r.Content.Headers.ContentType.MediaType)
    Assert.Contains("<Name>System</Name>", r.Content.ReadAsStringAsync.Result)
  End Sub

  <Fact> Public Sub PreflightAnswersAnyOriginRatherThanTheCallersOwn()
    Using c As New HttpClient()
      ' A plain HttpClient rather than Send, so the request carries only its own Origin header;
      ' the expected answer is the single value "*", not that origin.
      Dim m As New HttpRequestMessage(New HttpMethod("OPTIONS"), ConsoleFixture.Web & "/V1/Users")
      m.Headers.Add("Origin", "http://intranet.example")
      Assert.Equal({"*"}, c.SendAsync(m).Result.Headers.GetValues("Access-Control-Allow-Origin"))
    End Using
  End Sub

  <Fact> Public Sub HomeRedirectsToInitializeOrToTheWizard()
    ' Without a session, / redirects to Initialize.htm; with one, to the wizard, whose page is
    ' then served even without a cookie.
    Assert.Equal("/Initialize.htm", f.Send("/").Headers.Location.OriginalString)
    Assert.Equal("/config/wizard/", f.Send("/", , f.Login("SYSTEM_PASSWORD_PLACEHOLDER")).Headers.Location.OriginalString)
    Assert.Contains("<h1>Configuration</h1>", f.Send("/config/wizard/").Content.ReadAsStringAsync.Result)
  End Sub
End Class
