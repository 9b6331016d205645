Imports System.Net.Sockets
Imports System.Text
Imports Xunit

''' <summary>The text protocols of the server: telnet console, API and OAI links, SMDR output and the WebSocket gateway (also over TLS).</summary>
<Collection("TextServer")>
Public Class TextProtocolTests

  ''' <summary>
  ''' The fixture parameter binds these tests to the second server, whose text ports come from its
  ''' machine file.
  ''' </summary>
  Public Sub New(f As TextServerFixture)
  End Sub

  ''' <summary>What the connection sends until sMark has come (or 10 s have passed, or it is closed).</summary>
  Private Shared Function ReadUntil(s As IO.Stream, sMark As String) As String
    ' Text builds up until sMark appears. Each read is decoded as UTF-8 by itself and appended.
    Dim sText As String = ""
    Dim dEnd As Date = Now.AddSeconds(10)
    ' The deadline is checked only between reads, so a read begun just before it may still wait
    ' its full 10 s.
    Do While Not sText.Contains(sMark) AndAlso Now < dEnd
      s.ReadTimeout = 10000
      Dim b(65535) As Byte
      Dim n As Integer
      Try
        n = s.Read(b, 0, b.Length)
      Catch ex As IO.IOException
        ' A read timeout, or a TLS stream closed under the read, ends the wait with whatever text
        ' has come so far.
        Exit Do
      End Try
      ' Zero bytes means the peer closed the connection. ReadUntil then returns what it has, which
      ' is "" if nothing came.
      If n = 0 Then Exit Do
      sText &= Encoding.UTF8.GetString(b, 0, n)
    Loop
    Return sText
  End Function

  Private Shared Function Say(s As IO.Stream, sLine As String, sMark As String) As String
    ' Say appends CRLF to every line. For the WebSocket upgrade, whose text already ends with
    ' CRLF, this adds the blank line that ends the HTTP header block.
    Dim b() As Byte = Encoding.UTF8.GetBytes(sLine & vbCrLf)
    s.Write(b, 0, b.Length)
    Return ReadUntil(s, sMark)
  End Function

  <Fact> Public Sub TelnetTakesThePasswordOfSystemThenEntityCommands()
    Using t As New TcpClient("127.0.0.1", 22151)
      Dim s As NetworkStream = t.GetStream
      ' The banner is read up to the password prompt, so the next reads start with the answer to
      ' the password.
      ReadUntil(s, "Password: ")
      ' A wrong password gives "Login failed" and the prompt again, so the connection stays
      ' usable.
      Assert.Contains("Login failed", Say(s, "wrong", "Password: "))
      Assert.Contains("Login success", Say(s, "SYSTEM_PASSWORD_PLACEHOLDER", "> "))
      ' A console command is Entity.Command followed by comma-separated Name=Value pairs. The
      ' dotted names map onto the packet's Values section.
      Say(s, "Device.Create Values.ShortName=601,Values.ClassType=DE", "> ")
      Say(s, "Device.Create Values.ShortName=602,Values.ClassType=DE", "> ")
      ' Filter.ShortName limits the rows and Fields.ShortName picks the column. The absence of 602
      ' shows the filter applied.
      Dim sGet As String = Say(s, "Device.Get Filter.ShortName=601,Fields.ShortName", "> ")
      Assert.Contains("ShortName: 601", sGet)
      Assert.DoesNotContain("602", sGet)
      Assert.Contains("Entity.Command [ValueName[=Value],]", Say(s, "HELP", "> "))
      Assert.Contains("Bye", Say(s, "EXIT", "Bye"))
      ' After Bye the server closes the console, so no further prompt arrives and ReadUntil
      ' returns "".
      Assert.Equal("", ReadUntil(s, "> "))
    End Using
  End Sub

  <Fact> Public Sub ApiAndOaiLinksAreRefusedWithoutLicence()
    ' The API link on 22153 is opened next to an XML client on the server's main port. The XML
    ' client sets up device 621 and checks it afterwards.
    Using t As New TcpClient("127.0.0.1", 22153), a As New Client(TextServerFixture.Port)
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      a.Request("<Command>Create</Command><Entity>Device</Entity><Values><ShortName>621</ShortName><Name>Kept</Name><ClassType>DE</ClassType></Values>")
      Dim s As NetworkStream = t.GetStream
      ' The API refusal is a line holding " - 001", a tab, REJE, a tab and "No license".
      ' Assert.Matches looks for it anywhere in the text.
      Assert.Matches(" - 001" & vbTab & "REJE" & vbTab & "No license", ReadUntil(s, "No license"))
      ' The refused link is closed: a command sent past the refusal is not carried out.
      Dim sAnswer As String = ""
      Try
        ' The SET command is tab-separated. Writing to the closed link may throw an IOException,
        ' which is caught, and that leaves sAnswer empty.
        sAnswer = Say(s, "7" & vbTab & "SET" & vbTab & "Device" & vbTab & "621" & vbTab & "Name" & vbTab & "Changed", "RESP")
      Catch ex As IO.IOException
      End Try
      Assert.DoesNotContain("RESP", sAnswer)
      ' The one-second pause gives any late handling of the SET time to happen before the name is
      ' checked to still be Kept.
      Threading.Thread.Sleep(1000)
      Assert.Contains("<Name>Kept</Name>", a.Request("<Command>Get</Command><Entity>Device</Entity><Filter><ShortName>621</ShortName></Filter><Fields><Name/></Fields>"))
    End Using
    Using t As New TcpClient("127.0.0.1", 22152)
      Dim s As NetworkStream = t.GetStream
      ' The OAI refusal starts with a time stamp shaped as three dash-separated pairs of digits, a
      ' dash and a time. It carries no REJE field.
      Assert.Matches("^\d\d-\d\d-\d\d-[\d:.]+ - 001" & vbTab & "No license", ReadUntil(s, "No license"))
      ' After the refusal nothing more comes on the OAI link, so ReadUntil returns "".
      Assert.Equal("", ReadUntil(s, "RS,"))
    End Using
  End Sub

  <Fact> Public Sub SmdrWritesARecordForEachEndedConnection()
    Using t As New TcpClient("127.0.0.1", 22154), h As New Client(TextServerFixture.Port)
      Dim s As NetworkStream = t.GetStream
      ' The SMDR header line is read first, so the later reads see only call records.
      ReadUntil(s, "SMDR output" & vbCrLf)
      Dim sDev As String = ServiceTests.HostDevice(h, TextServerFixture.Port, "611")
      ' The connection is added under the host id HS1 and removed by that Id. Its ending writes
      ' one record with the extension 611, the direction Outgoing and the ContactTel.
      h.Send("<Packet Type=""Event""><Event>Add</Event><Entity>Connection</Entity><HostId>HS1</HostId><Values><CallId>" & Guid.NewGuid.ToString &
             "</CallId><DeviceId>" & sDev & "</DeviceId><State>CONNECTED</State><Direction>Outgoing</Direction><ContactTel>5550123</ContactTel></Values></Packet>")
      h.Send("<Packet Type=""Event""><Event>Remove</Event><Entity>Connection</Entity><Id>HS1</Id></Packet>")
      ' Each record is tab-separated: a number field, then the extension, the direction and the
      ' other party's number.
      Assert.Matches(vbTab & "\d+" & vbTab & "611" & vbTab & "Outgoing" & vbTab & "5550123" & vbTab, ReadUntil(s, "5550123"))
      ' As UCTelephony reports a connection: its caller and called numbers, the other party is the one that is not the extension
      Dim sConn As String = Guid.NewGuid.ToString
      ' An Update for a connection Id the server has not seen before carries Caller and Called.
      ' Since 611 is the hosted extension, 5550124 becomes the other party.
      h.Send("<Packet Type=""Event""><Event>Update</Event><Entity>Connection</Entity><Id>" & sConn & "</Id><Values><DeviceId>" & sDev &
             "</DeviceId><State>RINGING</State><Caller><Tel>5550124</Tel></Caller><Called><Tel>611</Tel></Called></Values></Packet>")
      h.Send("<Packet Type=""Event""><Event>Remove</Event><Entity>Connection</Entity><Id>" & sConn & "</Id></Packet>")
      ' No Direction was sent, so the direction field of this record is empty, leaving two tabs
      ' between 611 and 5550124.
      Assert.Matches(vbTab & "611" & vbTab & vbTab & "5550124" & vbTab, ReadUntil(s, "5550124"))
    End Using
  End Sub

  <Fact> Public Sub WebSocketUpgradesWithALoggedInSessionsCookieOnly()
    ' The first upgrade attempt uses a fixed key and carries no Cookie header.
    Const sKey As String = "dGhlIHNhbXBsZSBub25jZQ=="
    Dim sUpgrade As String = "GET / HTTP/1.1" & vbCrLf & "Upgrade: websocket" & vbCrLf & "Sec-WebSocket-Key: " & sKey & vbCrLf
    Using t As New TcpClient("127.0.0.1", 22155)
      Dim sRefused As String = Say(t.GetStream, sUpgrade, "101")
      ' Without a logged-in session's cookie, the upgrade is answered 402 Not Licensed and never
      ' 101.
      Assert.Contains("HTTP/1.1 402 Not Licensed", sRefused)
      Assert.DoesNotContain("101", sRefused)
    End Using
    Using c As New Client(TextServerFixture.Port), t As New TcpClient("127.0.0.1", 22155)
      Dim sSession As String = Client.Value(c.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER"), "SessionId")
      Dim s As NetworkStream = t.GetStream
      ' The same request, with the cookie of c's logged-in session, is read up to the blank line
      ' that ends the response headers.
      Dim sAnswer As String = Say(s, sUpgrade & "Cookie: SessionId=" & sSession & vbCrLf, vbCrLf & vbCrLf)
      Assert.Contains("HTTP/1.1 101 Switching Protocols", sAnswer)
      ' The WebSocket handshake derives the accept value from the fixed key, so the expected value
      ' is fixed too.
      Assert.Contains("Sec-WebSocket-Accept: s3pPLMBiTxaQ9kYGzzhZRbK+xOo=", sAnswer)
      ' A masked text frame carries a request; the answer comes in a text frame
      Dim aFrame() As Byte = WsFrame("<Packet><RequestId>W1</RequestId><Command>Get</Command><Entity>User</Entity><Filter><ShortName>SYSTEM</ShortName></Filter></Packet>")
      s.Write(aFrame, 0, aFrame.Length)
      sAnswer = ReadUntil(s, "</Packet>")
      Assert.DoesNotContain("<Packet", sAnswer.Substring(0, 1))
      Assert.Contains("<RequestId>W1</RequestId><Result>SUCCESS</Result>", sAnswer)
    End Using
  End Sub

  ''' <summary>A masked text frame as a browser sends it: 7-, 16- or 64-bit length.</summary>
  Private Shared Function WsFrame(sText As String) As Byte()
    Dim b() As Byte = Encoding.UTF8.GetBytes(sText)
    ' 0x81 sets the final-fragment bit and the text opcode 1.
    Dim aFrame As New List(Of Byte) From {&H81}
    ' Every length byte carries the mask bit 0x80. 0xFF is mask plus 127, followed by an 8-byte
    ' big-endian length whose high four bytes stay 0 because an Integer length fits in the low
    ' four.
    If b.Length > 65535 Then
      aFrame.AddRange(New Byte() {&HFF, 0, 0, 0, 0, CByte(b.Length >> 24), CByte((b.Length >> 16) And 255), CByte((b.Length >> 8) And 255), CByte(b.Length And 255)})
    ElseIf b.Length > 125 Then
      ' 0xFE is mask plus 126, followed by a 2-byte big-endian length: a 300-byte payload gives FE
      ' 01 2C.
      aFrame.AddRange(New Byte() {&HFE, CByte(b.Length \ 256), CByte(b.Length Mod 256)})
    Else
      aFrame.Add(CByte(&H80 Or b.Length))
    End If
    ' The masking key is 1, 2, 3, 4. Each payload byte i is XORed with key byte i Mod 4, which is
    ' i Mod 4 + 1: byte 0 with 1, byte 5 with 2.
    aFrame.AddRange(New Byte() {1, 2, 3, 4})
    For i As Integer = 0 To b.Length - 1
      aFrame.Add(b(i) Xor CByte(i Mod 4 + 1))
    Next
    Return aFrame.ToArray
  End Function

  <Fact> Public Sub WebSocketFramesComeTogetherLongAndInUtf8()
    Using c As New Client(TextServerFixture.Port), t As New TcpClient("127.0.0.1", 22155)
      Dim sSession As String = Client.Value(c.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER"), "SessionId")
      Dim s As NetworkStream = t.GetStream
      ' The key here is just "x". The frames below are answered anyway, which shows the upgrade
      ' went through.
      Say(s, "GET / HTTP/1.1" & vbCrLf & "Upgrade: websocket" & vbCrLf & "Sec-WebSocket-Key: x" & vbCrLf & "Cookie: SessionId=" & sSession & vbCrLf, vbCrLf & vbCrLf)
      ' Two frames in one write, the first naming a device in UTF-8: each is answered and the name kept
      Dim sName As String = "Zo" & ChrW(&HEB) & " " & ChrW(&HC5) & "berg"
      Dim aTwo As New List(Of Byte)(WsFrame("<Packet><RequestId>W2</RequestId><Command>Create</Command><Entity>Device</Entity><Values><ShortName>632</ShortName><Name>" & sName & "</Name><ClassType>DE</ClassType></Values></Packet>"))
      aTwo.AddRange(WsFrame("<Packet><RequestId>W3</RequestId><Command>Count</Command><Entity>Device</Entity></Packet>"))
      ' Both frames go out in one write, so the server has to split them by their length fields.
      ' Waiting for W3 shows both were handled.
      s.Write(aTwo.ToArray, 0, aTwo.Count)
      Assert.Contains("<RequestId>W3</RequestId>", ReadUntil(s, "<RequestId>W3</RequestId>"))
      ' The name is read back over the XML client, which shows the frame's UTF-8 was stored as the
      ' same text.
      Assert.Contains("<Name>" & sName & "</Name>", c.Request("<Command>Get</Command><Entity>Device</Entity><Filter><ShortName>632</ShortName></Filter><Fields><Name/></Fields>"))
      ' A frame longer than 65535 bytes, answered by one as long (its 64-bit length in bytes 2 to 9)
      Dim sNote As New String("x"c, 70000)
      Dim aBig() As Byte = WsFrame("<Packet><RequestId>W4</RequestId><Command>Create</Command><Entity>Device</Entity><Values><ShortName>633</ShortName><Note>" & sNote & "</Note></Values></Packet>")
      s.Write(aBig, 0, aBig.Length)
      ' The server's frames are unmasked, so the header is 10 bytes: 0x81, 0x7F and the 8-byte
      ' length. The loop reads until n reaches 10 plus the length's low four bytes (bytes 6 to 9),
      ' for example 70130 for a 70120-byte payload.
      Dim b(199999) As Byte, n As Integer = 0
      Do While n < 10 OrElse n < 10 + ((CInt(b(6)) << 24) Or (CInt(b(7)) << 16) Or (CInt(b(8)) << 8) Or b(9))
        Dim k As Integer = s.Read(b, n, b.Length - n)
        If k = 0 Then Exit Do
        n += k
      Loop
      ' 0x7F is 127 with no mask bit, and the high four bytes of the 64-bit length are 0.
      Assert.Equal(New Byte() {&H81, &H7F, 0, 0, 0, 0}, b.Take(6).ToArray)
      Assert.Contains("<Note>" & sNote & "</Note>", Encoding.UTF8.GetString(b, 10, n - 10))
    End Using
  End Sub

  <Fact> Public Sub SecureWebSocketAndTlsTakeTheConfiguredCertificate()
    Using t As New TcpClient("127.0.0.1", 22157), w As New TcpClient("127.0.0.1", 22156)
      ' The validation callback returns True, so the self-signed certificate made by the fixture's
      ' openssl run is accepted.
      Dim s As New Net.Security.SslStream(t.GetStream, False, Function() True)
      s.AuthenticateAsClient("localhost")
      ' The TLS port carries the XML packets directly, with no WebSocket framing. Say's trailing
      ' CRLF follows each packet.
      Assert.Contains("<Result>SUCCESS</Result>", Say(s, "<Packet><RequestId>L1</RequestId><Command>Login</Command><User>system</User><Password>SYSTEM_PASSWORD_PLACEHOLDER</Password></Packet>", "</Packet>"))
      ' An answer over TLS carries its text in UTF-8
      Dim sName As String = "K" & ChrW(&H141) & "os " & ChrW(&H20AC)
      Say(s, "<Packet><RequestId>L2</RequestId><Command>Create</Command><Entity>Device</Entity><Values><ShortName>634</ShortName><Name>" & sName & "</Name><ClassType>DE</ClassType></Values></Packet>", "</Packet>")
      Assert.Contains("<Name>" & sName & "</Name>", Say(s, "<Packet><RequestId>L3</RequestId><Command>Get</Command><Entity>Device</Entity><Filter><ShortName>634</ShortName></Filter><Fields><Name/></Fields></Packet>", "</Packet>"))
      Dim ws As New Net.Security.SslStream(w.GetStream, False, Function() True)
      ws.AuthenticateAsClient("localhost")
      ' Over TLS the WebSocket port still refuses an upgrade without a session cookie with 402.
      Assert.Contains("HTTP/1.1 402 Not Licensed", Say(ws, "GET / HTTP/1.1" & vbCrLf & "Upgrade: websocket" & vbCrLf & "Sec-WebSocket-Key: x" & vbCrLf, "Licensed" & vbCrLf & vbCrLf))
      ' and closes the connection
      ws.ReadTimeout = 5000
      ' With a 5 s timeout, Read returning 0 shows the server closed the connection. A connection
      ' left open would end in an exception instead.
      Assert.Equal(0, ws.Read(New Byte(0) {}, 0, 1))
    End Using
  End Sub
End Class
