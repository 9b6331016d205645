Imports System.Net
Imports System.Net.Sockets
Imports Xunit

''' <summary>Log-in (user, service, the security gate), resources by policy and licence, and FindServer.</summary>
<Collection("Server")>
Public Class SessionTests

  ''' <summary>
  ''' The fixture parameter only binds these tests to the shared server. Nothing of it is used.
  ''' </summary>
  Public Sub New(f As ServerFixture)
  End Sub

  ''' <summary>A user of the given policy with the password the server's hash over "user:UnifiedCommunications:password" stores.</summary>
  Friend Shared Sub CreateUser(sUser As String, sPassword As String, sPolicyId As String)
    Using a As New Client
      ' Users are created over a system connection. The short name is stored upper-cased and the
      ' name as given, while the hash takes the lower-cased user name, so "Carol" and "carol" give
      ' the same password hash.
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      a.Request("<Command>Create</Command><Entity>User</Entity><Values><ShortName>" & UCase(sUser) & "</ShortName><Name>" & sUser &
                "</Name><ClassType>UU</ClassType><PolicyId>" & sPolicyId & "</PolicyId><Password>" &
                UCClient.Common.EncodeHash(LCase(sUser) & ":UnifiedCommunications:" & sPassword) & "</Password></Values>")
    End Using
  End Sub

  <Fact> Public Sub UserLoginChecksThePasswordAndOpensTheGate()
    CreateUser("carol", "pw1", "10000000-1000-1000-1000-100000000c01")
    Using c As New Client
      ' Before any login, even a Get is refused with NOTLOGGEDIN.
      Assert.Contains("<ErrorCode>NOTLOGGEDIN</ErrorCode>", c.Request("<Command>Get</Command><Entity>Device</Entity>"))
      Dim sWrong As String = c.Login("carol", "nope")
      Assert.Contains("<ErrorCode>INVALIDUSER</ErrorCode>", sWrong)
      ' A failed login leaves the connection open, so the same client logs in again right after
      ' it.
      Dim sRight As String = c.Login("carol", "pw1")
      Assert.Contains("<Result>SUCCESS</Result>", sRight)
      ' The short name comes back upper-cased, as CreateUser stored it.
      Assert.Equal("CAROL", Client.Value(sRight, "UserShortName"))
      Assert.Contains("<Result>SUCCESS</Result>", c.Request("<Command>Get</Command><Entity>Device</Entity>"))
    End Using
  End Sub

  <Fact> Public Sub NoRequestIdOpensTheGate()
    Using c As New Client
      ' The packet is built by hand with the RequestId iosApp, and its answer is found by that
      ' mark. The next request on the same connection must still be refused.
      c.Send("<Packet><RequestId>iosApp</RequestId><Command>Get</Command><Entity>Device</Entity></Packet>")
      Assert.Contains("<ErrorCode>NOTLOGGEDIN</ErrorCode>", c.Receive("<RequestId>iosApp</RequestId>"))
      Assert.Contains("<ErrorCode>NOTLOGGEDIN</ErrorCode>", c.Request("<Command>Get</Command><Entity>Device</Entity>"))
    End Using
  End Sub

  <Fact> Public Sub ServiceLoginIsAHashOverTheSessionId()
    Using c As New Client
      ' GetId answers before any login and gives this connection's own session Id.
      Dim sId As String = Client.Value(c.Request("<Command>GetId</Command><Entity>Session</Entity>"), "SessionId")
      ' A hash built over a random GUID instead of the session Id is refused with INVALIDUSER.
      Dim sOther As String = c.Request("<Command>LoginService</Command><Application>Tests</Application><Password>" &
                                       UCClient.Common.EncodeHash(UCase("Tests:SVC:" & Guid.NewGuid.ToString)) & "</Password>")
      Assert.Contains("<ErrorCode>INVALIDUSER</ErrorCode>", sOther)
      Dim sRight As String = c.Request("<Command>LoginService</Command><Application>Tests</Application><Password>" &
                                       UCClient.Common.EncodeHash(UCase("Tests:SVC:" & sId)) & "</Password>")
      Assert.Contains("<Result>SUCCESS</Result>", sRight)
      ' The accepted service login keeps the session Id that GetId returned.
      Assert.Equal(sId, Client.Value(sRight, "SessionId"))
    End Using
  End Sub

  <Fact> Public Sub AdministratorGoesByPolicyAndLicensedResourcesAreRefusedWithoutLicence()
    CreateUser("dave", "pw2", "10000000-1000-1000-1000-100000000c01")
    Using a As New Client, u As New Client
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      ' system may take ADMINISTRATOR, but dave's policy may not. CLIENT is also refused with
      ' NOPERMISSION, and only the text "is not licensed" tells the licence refusal apart.
      Assert.Contains("<Result>SUCCESS</Result>", a.Request("<Command>RequestResource</Command><Resource>ADMINISTRATOR</Resource>"))
      u.Login("dave", "pw2")
      Assert.Contains("<ErrorCode>NOPERMISSION</ErrorCode>", u.Request("<Command>RequestResource</Command><Resource>ADMINISTRATOR</Resource>"))
      Dim sClient As String = u.Request("<Command>RequestResource</Command><Resource>CLIENT</Resource>")
      Assert.Contains("<ErrorCode>NOPERMISSION</ErrorCode>", sClient)
      Assert.Contains("is not licensed", sClient)
    End Using
  End Sub

  ''' <summary>The user's record once bDone holds for it, asked again for up to 5 s: a DeviceLogin or DeviceLogout
  ''' writes CurrentTel and RegisteredDevices by a queued Set, which may land a little after the reply.</summary>
  Private Shared Function GetUserUntil(u As Client, sUser As String, bDone As Func(Of String, Boolean)) As String
    Dim sGet As String = ""
    ' Twenty tries 250 ms apart give the 5 s. The last answer is returned whether or not bDone
    ' held, and the caller's assertion decides.
    For i As Integer = 1 To 20
      sGet = u.Request("<Command>Get</Command><Entity>User</Entity><Id>" & sUser & "</Id>")
      If bDone(sGet) Then Exit For
      Threading.Thread.Sleep(250)
    Next
    Return sGet
  End Function

  <Fact> Public Sub DeviceLoginMakesTheDeviceTheUsersCurrentTelUntilLogout()
    CreateUser("erin", "pw3", "10000000-1000-1000-1000-100000000c01")
    Using a As New Client, u As New Client
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      Dim sDev As String = Client.Value(a.Request("<Command>Create</Command><Entity>Device</Entity><Values><ShortName>701</ShortName><ClassType>DE</ClassType></Values>"), "Id")
      Dim sUser As String = Client.Value(u.Login("erin", "pw3"), "UserId")
      Dim sIds As String = "<Entity>User</Entity><Id>" & sUser & "</Id><DeviceId>" & sDev & "</DeviceId>"
      Assert.Contains("<Result>SUCCESS</Result>", u.Request("<Command>DeviceLogin</Command>" & sIds))
      ' The poll stops once CurrentTel shows the device's short name 701.
      Assert.Contains("<CurrentTel>701</CurrentTel>", GetUserUntil(u, sUser, Function(sGet) sGet.Contains("<CurrentTel>701</CurrentTel>")))
      Assert.Contains("<Result>SUCCESS</Result>", u.Request("<Command>DeviceLogout</Command>" & sIds))
      ' The opposite condition waits for 701 to leave CurrentTel after the logout.
      Assert.DoesNotContain("<CurrentTel>701</CurrentTel>", GetUserUntil(u, sUser, Function(sGet) Not sGet.Contains("<CurrentTel>701</CurrentTel>")))
    End Using
  End Sub

  <Fact> Public Sub FindServerBroadcastIsAnswered()
    Using u As New UdpClient
      ' FindServer is a UTF-16 text datagram, since Encoding.Unicode is little-endian UTF-16, and
      ' the answer is decoded the same way.
      Dim b() As Byte = Text.Encoding.Unicode.GetBytes("<packet><command>FindServer</command></packet>")
      ' Receive throws a SocketException if no answer comes within 5 s.
      u.Client.ReceiveTimeout = 5000
      ' The discovery port is the server port plus 9, that is 21159 for 21150.
      u.Send(b, b.Length, "127.0.0.1", ServerFixture.Port + 9)
      Dim oFrom As IPEndPoint = Nothing
      Dim sAnswer As String = Text.Encoding.Unicode.GetString(u.Receive(oFrom))
      Assert.Contains("<Port>" & ServerFixture.Port & "</Port>", sAnswer)
    End Using
  End Sub
  <Fact> Public Sub ResetEndsTheNamedSessionOnly()
    Using a As New Client, u As New Client
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      Dim sId As String = Client.Value(u.Request("<Command>GetId</Command><Entity>Session</Entity>"), "SessionId")
      ' Resetting a session Id that does not exist gives NOENTITY.
      Assert.Contains("<ErrorCode>NOENTITY</ErrorCode>", a.Request("<Command>Reset</Command><Entity>Session</Entity><Id>" & Guid.NewGuid.ToString & "</Id>"))
      Assert.Contains("<Result>SUCCESS</Result>", a.Request("<Command>Reset</Command><Entity>Session</Entity><Id>" & sId & "</Id>"))
      ' Once the server ends u's session, Request gives an empty string: Receive returns "" when
      ' the connection closes or when the 10 s wait runs out.
      Assert.Equal("", u.Request("<Command>Ping</Command><Entity>Session</Entity>"))
      Dim sList As String = ""
      ' The session list may still show the ended session for a moment, so it is asked again for
      ' up to 5 s.
      For i As Integer = 1 To 20
        sList = a.Request("<Command>Get</Command><Entity>Session</Entity>")
        If Not sList.Contains(sId) Then Exit For
        Threading.Thread.Sleep(250)
      Next
      Assert.DoesNotContain(sId, sList)
      ' The list request itself must succeed, so the missing Id is not the result of a failed
      ' answer.
      Assert.Contains("<Result>SUCCESS</Result>", sList)
    End Using
  End Sub

  ''' <summary>An equipment's Id (the wizard's PBX step) starts and stops the service that hosts it: the telephony service for a new PBX.</summary>
  <Fact> Public Sub StartServiceTakesAnEquipmentsIdForItsService()
    Using a As New Client
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      Dim sEquip As String = Client.Value(a.Request("<Command>Create</Command><Entity>Equipment</Entity><Values><Name>Wizard PBX</Name><ClassType>EP</ClassType><PbxType>Demo</PbxType></Values>"), "Id")
      ' StartService takes the equipment's Id in place of a service name. The next line stops the
      ' running service by the name UCTELEPHONY, after which stopping by the equipment Id finds
      ' nothing running and gives NOTAVAILABLE.
      Assert.Contains("<Result>SUCCESS</Result>", a.Request("<Command>StartService</Command><Entity>Session</Entity><Service>" & sEquip & "</Service>"))
      Assert.Contains("<Result>SUCCESS</Result>", a.Request("<Command>StopService</Command><Entity>Session</Entity><Service>UCTELEPHONY</Service>"))
      Assert.Contains("<ErrorCode>NOTAVAILABLE</ErrorCode>", a.Request("<Command>StopService</Command><Entity>Session</Entity><Service>" & sEquip & "</Service>"))
    End Using
  End Sub

  <Fact> Public Sub DeviceLoginToAnotherDeviceLogsTheSessionOutOfTheFirst()
    CreateUser("ivan", "pw4", "10000000-1000-1000-1000-100000000c01")
    Using a As New Client, u As New Client
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      Dim sDev1 As String = Client.Value(a.Request("<Command>Create</Command><Entity>Device</Entity><Values><ShortName>731</ShortName><ClassType>DE</ClassType></Values>"), "Id")
      Dim sDev2 As String = Client.Value(a.Request("<Command>Create</Command><Entity>Device</Entity><Values><ShortName>732</ShortName><ClassType>DE</ClassType></Values>"), "Id")
      Dim sUser As String = Client.Value(u.Login("ivan", "pw4"), "UserId")
      ' The first DeviceLogin is not checked. It only puts the session on device 731.
      u.Request("<Command>DeviceLogin</Command><Entity>User</Entity><Id>" & sUser & "</Id><DeviceId>" & sDev1 & "</DeviceId>")
      Assert.Contains("<Result>SUCCESS</Result>", u.Request("<Command>DeviceLogin</Command><Entity>User</Entity><Id>" & sUser & "</Id><DeviceId>" & sDev2 & "</DeviceId>"))
      ' RegisteredDevices ends up as 732 alone, so logging in to the second device dropped 731.
      Assert.Equal("732", Client.Value(GetUserUntil(u, sUser, Function(sGet) Client.Value(sGet, "RegisteredDevices") = "732"), "RegisteredDevices"))
    End Using
  End Sub
End Class
