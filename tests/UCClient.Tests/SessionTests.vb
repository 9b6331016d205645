Imports Xunit

''' <summary>The Session against the real server (bin/UCServer.exe -exe on a port and database of its own).</summary>
Public Class SessionTests
  Implements IDisposable

  ''' <summary>
  ''' Every test in the class reaches the server it starts on this port.
  ''' </summary>
  Private Const Port As Integer = 21170
  Private ReadOnly m_Server As Process

  Public Sub New()
    ' Starts UCServer.exe from the test output folder under mono, with the port and database;
    ' UseShellExecute must be False for the EnvironmentVariables set next to apply.
    Dim oStart As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UCServer.exe") & """ -exe -port=" & Port & " -dbname=uc_client_test") With {.UseShellExecute = False}
    ' MONO_IOMAP=all has the runtime resolve file paths regardless of case and slash direction.
    oStart.EnvironmentVariables("MONO_IOMAP") = "all"
    m_Server = Process.Start(oStart)
    ' Polls once a second, up to 60 times, until a system log-in succeeds; xUnit builds a new
    ' instance for each test, so this runs before every test.
    For i As Integer = 1 To 60
      Threading.Thread.Sleep(1000)
      Using s As New Session
        If s.AutoConnect("127.0.0.1:" & Port, "Tests", "system", "SYSTEM_PASSWORD_PLACEHOLDER", "").Success Then Exit Sub
      End Using
    Next
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Dispose runs after each test, so each server lives for one test only.
    If Not m_Server.HasExited Then m_Server.Kill()
  End Sub

  <Fact> Public Sub UserLogsInReadsAndFollowsEntities()
    Using s As New Session
      ' A wrong password fails with INVALIDUSER, and the same Session can still log in afterwards.
      Assert.Equal("INVALIDUSER", s.AutoConnect("127.0.0.1:" & Port, "Tests", "system", "wrong", "").ErrorCode)
      Dim r As dbResult = s.AutoConnect("127.0.0.1:" & Port, "Tests", "system", "SYSTEM_PASSWORD_PLACEHOLDER", "")
      Assert.True(r.Success, r.OuterXml)
      Assert.Equal("SYSTEM", UCase(s.User.Value("ShortName")))
      ' 36 characters is the length of a GUID in its hyphenated text form.
      Assert.Equal(36, s.Id.Length)
      ' A short name taken from the tick count keeps one run from finding a device left by an
      ' earlier run against the same database.
      Dim sShort As String = "T" & Now.Ticks Mod 1000000
      ' The list returned here raises Added and Updated as the server changes; the handlers only
      ' set the events the test waits on.
      Dim ents As Entities = s.dbGetEntities("DEVICE", New dbFilter("ShortName", sShort), New dbFields("All"), True)
      Dim added As New Threading.ManualResetEvent(False), updated As New Threading.ManualResetEvent(False)
      AddHandler ents.Added, Sub(id, e) added.Set()
      ' The third argument lists the changed names; only a change that names Name sets the event.
      AddHandler ents.Updated, Sub(id, e, c) If InStr(c, "Name") > 0 Then updated.Set()
      Assert.True(s.dbCreate("DEVICE", New dbValues("ShortName=" & sShort & ",Name=First,ClassType=DE")).Success)
      Assert.True(added.WaitOne(10000), "no ADD")
      Assert.True(s.dbSet("DEVICE", New dbFilter("ShortName", sShort), New dbValues("Name=Second")).Success)
      Assert.True(updated.WaitOne(10000), "no UPDATE")
      ' The list's own copy, found by filter, already holds the new name, and so does a fresh
      ' dbGet.
      Assert.Equal("Second", ents(New dbFilter("ShortName", sShort)).Value("Name"))
      Assert.Equal("Second", s.dbGet("DEVICE", New dbFilter("ShortName", sShort)).FirstEntity.Value("Name"))
    End Using
  End Sub

  <Fact> Public Sub ServiceHostsADeviceAndAnswersItsCommands()
    Using svc As New Session, usr As New Session
      Dim ready As New Threading.ManualResetEvent(False)
      ' READY marks the service as ready; an event with an empty name carries a command, and the
      ' reply goes back through Send with that request's HostRequestId and Command.
      AddHandler svc.AsyncEvent, Sub(c, e, p)
                                   If e = "READY" Then ready.Set()
                                   If e = "" AndAlso UCase(p.Value("Command")) = "MAKECALL" Then
                                     svc.Send(New dbResult("SUCCESS", New dbPacket("Packet", "Called=" & p.Value("Destination"))), p.Value("HostRequestId"), p.Value("Command"))
                                   End If
                                 End Sub
      Assert.True(svc.AutoConnectService("127.0.0.1:" & Port, "Tests", "SVC", "").Success)
      Assert.True(ready.WaitOne(10000))
      Dim sShort As String = "H" & Now.Ticks Mod 1000000
      Dim sId As String = svc.dbCreate("DEVICE", New dbValues("ShortName=" & sShort & ",ClassType=DE")).Value("Id")
      ' Hosting the new device under h1 makes this service the one that receives its commands.
      Assert.True(svc.dbHost("DEVICE", "", New dbHosts(sId & "=h1")).Success)
      Assert.True(usr.AutoConnect("127.0.0.1:" & Port, "Tests", "system", "SYSTEM_PASSWORD_PLACEHOLDER", "").Success)
      ' The user's command returns the service's reply, whose Called value echoes the Destination.
      Dim r As dbResult = usr.dbCommand("DEVICE", "MakeCall", New dbValues("Id=" & sId & ",Destination=202"))
      Assert.True(r.Success, r.OuterXml)
      Assert.Equal("202", r.Value("Called"))
    End Using
  End Sub

  <Fact> Public Sub ServiceLinkOpenedAgainInTheBackgroundIsLoggedInAgain()
    ' As the viewer's timer opens a link that AutoConnectService keeps (Connect with a request id).
    Using svc As New Session
      Dim r As dbResult = Nothing, done As New Threading.ManualResetEvent(False)
      ' An AsyncResponse with the id Connect is the answer to the reconnect below.
      AddHandler svc.AsyncResponse, Sub(sId, x) If sId = "Connect" Then r = x : done.Set()
      Assert.True(svc.AutoConnectService("127.0.0.1:" & Port, "Tests", "SVC", "").Success)
      svc.Connect("127.0.0.1:" & Port, "Connect")
      Assert.True(done.WaitOne(10000) AndAlso r.Success)
      ' A request on the reopened link succeeds only once that link is logged in again.
      Assert.True(svc.dbGet("DEVICE", Nothing).Success)
    End Using
  End Sub
End Class
