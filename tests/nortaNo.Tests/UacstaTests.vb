Imports System.Net.Sockets
Imports SipPhoneStandIn

''' <summary>016 through its IEquipment, as 038 drives it, with stand-in uaCSTA phones registered on it.</summary>
Public Class UacstaTests
  Implements IDisposable
  ''' <summary>
  ''' xUnit builds a new instance of the class for each Fact, so each test gets its own driver,
  ''' event log and port.
  ''' </summary>
  Private ReadOnly m_Eq As New nortaNo.Equipment
  ''' <summary>
  ''' Gathers every event the driver raises, through the handler added in New. The tests wait on
  ''' this log, not on the driver.
  ''' </summary>
  Private ReadOnly m_Log As New EventLog
  ''' <summary>
  ''' Kept so that Dispose can stop the phones a test started through Phones. It stays Nothing in
  ''' tests that start none.
  ''' </summary>
  Private m_Phones As PhoneSet
  ''' <summary>
  ''' Set by Listen and read by Phones and by the raw TCP tests, so Listen must run before either of
  ''' them.
  ''' </summary>
  Private m_Port As Integer

  Public Sub New()
    ' Wired before any test calls Initialize or Connect, so the events raised while connecting are
    ' logged too.
    AddHandler m_Eq.EquipmentEvent, AddressOf m_Log.Add
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' The check covers tests that never called Phones. Disconnect still runs, including after the
    ' failed Connect in ConnectFailsWhileItsPortIsTaken.
    If m_Phones IsNot Nothing Then m_Phones.Stop()
    m_Eq.Disconnect()
  End Sub

  ' Each test listens on a port of its own.
  Private Sub Listen(iPort As Integer)
    ' Stored first, so that Phones and the TCP clients dial the same port the driver is about to
    ' listen on.
    m_Port = iPort
    ' Phones must use this password in their digest. Phones("secret", ...) matches it and "guess"
    ' does not.
    m_Eq.Initialize(New dbPacket("Config", "Port=" & iPort & ",Password=secret"))
    ' The device list is left empty. DirectoryHoldsTheRegisteredLines still finds 201 and 202,
    ' from registration alone.
    m_Eq.SetProperty("Devices", New Entities)
    ' Connect answers SUCCESS once it listens. A port already taken gives FAILURE instead.
    Assert.Equal("SUCCESS", m_Eq.Connect().Value("Result"))
  End Sub

  Private Function Phones(sPassword As String, ParamArray aExt() As String) As PhoneSet
    ' Each entry of aExt is an "extension=name" pair, and the extension part is the key used
    ' later, as in set1("201").
    m_Phones = New PhoneSet(m_Port, sPassword, aExt)
    m_Phones.Start()
    For Each p As SipPhone In m_Phones.Phones
      ' Waits up to 5 seconds per phone. set2 below waits on the same signal before reading
      ' Refused, so the signal marks the end of the exchange, not its success.
      Assert.True(p.RegisterDone.WaitOne(5000))
    Next
    Return m_Phones
  End Function

  Private Sub Monitor(sExt As String)
    ' Monitoring is requested only after the driver reports the line registered.
    ' MonitorRunsTheChainToTheSnapshot shows the unregistered 209 refused with NOSESSION.
    Dim d As dbPacket = m_Log.WaitFor(Function(p) p.Value("Values\Text") = "Registered: " & sExt)
    m_Eq.Monitor(sExt, "DE", sExt)
    ' ONHOOK is the last state of the monitor's snapshot, so once it arrives the snapshot is done
    ' and commands can follow.
    Assert.NotNull(m_Log.WaitFor(Function(p) p.Value("Device") = sExt AndAlso p.Value("State") = "ONHOOK"))
  End Sub

  Private Function Command(sValues As String) As dbResult
    ' sValues uses the same Name=Value,Name=Value form as the configuration passed to Initialize.
    Return m_Eq.ConnectionCommand(New dbPacket("Command", sValues))
  End Function

  <Fact> Public Sub ListensAndTakesOnlyTheRightDigest()
    Listen(21410)
    Assert.NotNull(m_Log.Equipment("CONNECTED"))
    Dim set1 As PhoneSet = Phones("secret", "201=Alice")
    Assert.True(set1("201").Registered)
    Assert.NotNull(m_Log.WaitFor(Function(p) p.Value("Values\Text") = "Registered: 201"))
    ' Built directly rather than through Phones, so m_Phones keeps set1 for Dispose and set2 is
    ' stopped here.
    Dim set2 As New PhoneSet(m_Port, "guess", {"202=Bob"})
    set2.Start()
    set2("202").RegisterDone.WaitOne(5000)
    set2.Stop()
    Assert.True(set2("202").Refused)
    ' WaitFor returns Nothing once 300 ms pass with no fitting event, so this checks that 202 was
    ' never reported without slowing the test.
    Assert.Null(m_Log.WaitFor(Function(p) p.Value("Values\Text") = "Registered: 202", 300))
  End Sub

  <Fact> Public Sub ConnectFailsWhileItsPortIsTaken()
    ' Holds port 21417 on all addresses, so the driver's own listen on it fails.
    Dim l As New TcpListener(Net.IPAddress.Any, 21417)
    l.Start()
    Try
      m_Eq.Initialize(New dbPacket("Config", "Port=21417,Password=secret"))
      m_Eq.SetProperty("Devices", New Entities)
      Assert.Equal("FAILURE", m_Eq.Connect().Value("Result"))
      Assert.Null(m_Log.Equipment("CONNECTED", 300))
    Finally
      ' In Finally, so the port is released even when an assertion above throws.
      l.Stop()
    End Try
  End Sub

  <Fact> Public Sub ConnectAfterDisconnectListensAgain()
    Listen(21418)
    m_Eq.Disconnect()
    ' The second Connect must open the port again after Disconnect released it. The phone that
    ' registers below proves it listens.
    Assert.Equal("SUCCESS", m_Eq.Connect().Value("Result"))
    Assert.True(Phones("secret", "201=Alice")("201").Registered)
  End Sub

  <Fact> Public Sub DirectoryHoldsTheRegisteredLines()
    Listen(21411)
    Phones("secret", "201=Alice", "202=Bob")
    m_Log.WaitFor(Function(p) p.Value("Values\Text") = "Registered: 201")
    m_Log.WaitFor(Function(p) p.Value("Values\Text") = "Registered: 202")
    Dim d As dbResult = m_Eq.GetDirectory()
    ' Sorted before comparing, since this test does not fix the order of the directory.
    Assert.Equal({"201", "202"}, d.Packet.SubPacket("Extensions").SubPackets.Cast(Of dbPacket).Select(Function(x) CStr(x.Value("UserId"))).OrderBy(Function(x) x))
  End Sub

  <Fact> Public Sub MonitorRunsTheChainToTheSnapshot()
    Listen(21412)
    Phones("secret", "201=Alice")
    m_Log.WaitFor(Function(p) p.Value("Values\Text") = "Registered: 201")
    Assert.Equal("SUCCESS", m_Eq.Monitor("201", "DE", "201").Value("Result"))
    ' Each Device call takes the earliest event not yet taken that has the field. So this State
    ' read gets ONLINE and the one further down gets ONHOOK.
    Assert.Equal("ONLINE", m_Log.Device("201", "State").Value("State"))
    Assert.Equal("OFF", m_Log.Device("201", "ForwardState").Value("ForwardState"))
    Assert.Equal("OFF", m_Log.Device("201", "DndState").Value("DndState"))
    Assert.Equal("OFF", m_Log.Device("201", "MessageState").Value("MessageState"))
    Assert.Equal("ONHOOK", m_Log.Device("201", "State").Value("State"))
    ' 209 never registered, so the answer carries the error code NOSESSION.
    Assert.Equal("NOSESSION", m_Eq.Monitor("209", "DE", "209").ErrorCode)
  End Sub

  <Fact> Public Sub CallIsMadeAnsweredHeldRetrievedAndCleared()
    Listen(21413)
    Phones("secret", "201=Alice", "202=Bob")
    Monitor("201")
    Monitor("202")
    ' Both lines were monitored first, so the connection events of both reach the log.
    Command("Command=MakeCall,Device=201,Destination=202")
    Assert.NotNull(m_Log.Connection("201", "DIALTONE"))
    ' Connection waits are ordered per device by EventNo, so 201's RINGBACK is found only after
    ' its DIALTONE.
    Dim c202 As dbPacket = m_Log.Connection("202", "RINGING")
    Assert.Equal("201", c202.Value("CallerTel"))
    ' 201 keeps its own connection id for Hold, Unhold and Hangup. 202 is answered with the id
    ' from its RINGING event.
    Dim c201 As String = m_Log.Connection("201", "RINGBACK").Value("Connection")
    Command("Command=Answer,Device=202,Connection=" & c202.Value("Connection"))
    Assert.NotNull(m_Log.Connection("202", "CONNECTED"))
    Assert.NotNull(m_Log.Connection("201", "CONNECTED"))
    Command("Command=Hold,Device=201,Connection=" & c201)
    Assert.Equal(c201, m_Log.Connection("201", "HELD").Value("Connection"))
    Command("Command=Unhold,Device=201,Connection=" & c201)
    Assert.NotNull(m_Log.Connection("201", "CONNECTED"))
    Command("Command=Hangup,Device=201,Connection=" & c201)
    ' CLEARED matches a Remove event, not a State. Clearing 201 ends 202's side as well.
    Assert.Equal(c201, m_Log.Connection("201", "CLEARED").Value("Connection"))
    Assert.NotNull(m_Log.Connection("202", "CLEARED"))
  End Sub

  <Fact> Public Sub DndAndForwardingAreSetAndRead()
    Listen(21414)
    Dim set1 As PhoneSet = Phones("secret", "201=Alice")
    Monitor("201")
    ' FeatureCommand answers PENDING at once. The new state comes later as a device event.
    Assert.Equal("PENDING", m_Eq.FeatureCommand(New dbPacket("Command", "Feature=DND,Device=201,State=ON")).Value("Result"))
    Assert.NotNull(m_Log.Device("201", "DndState", "ON"))
    m_Eq.FeatureCommand(New dbPacket("Command", "Feature=Forward,Device=201,State=203"))
    Assert.NotNull(m_Log.Device("201", "ForwardState", "203"))
    ' The phone itself holds DND, which is what the fresh monitor below reads back.
    Assert.True(set1("201").Dnd)
    ' A new monitor reads both back from the phone.
    m_Eq.Monitor("201", "DE", "201")
    Assert.NotNull(m_Log.Device("201", "ForwardState", "203"))
    Assert.NotNull(m_Log.Device("201", "DndState", "ON"))
  End Sub

  <Fact> Public Sub TcpMessagesAreCutByContentLengthAndTheDigestIsChecked()
    Listen(21415)
    ' Speaks SIP over TCP by hand, so the test controls how the bytes are split across reads.
    Dim c As New TcpClient("127.0.0.1", m_Port)
    Dim s As NetworkStream = c.GetStream
    ' {0} is the CSeq number and {1} an optional Authorization line. The body is empty, so each
    ' request ends at the blank line after Content-Length: 0.
    Dim sRegister As String = "REGISTER sip:127.0.0.1 SIP/2.0" & vbCrLf & "Via: SIP/2.0/TCP 127.0.0.1:5062" & vbCrLf &
      "From: <sip:205@127.0.0.1>;tag=1" & vbCrLf & "To: <sip:205@127.0.0.1>" & vbCrLf & "Call-ID: c1" & vbCrLf & "CSeq: {0} REGISTER" & vbCrLf &
      "Contact: <sip:205@127.0.0.1:5062;transport=tcp>" & vbCrLf & "{1}Content-Length: 0" & vbCrLf & vbCrLf
    ' The first request comes in two pieces, cut inside a header.
    Dim sFirst As String = String.Format(sRegister, 1, "")
    ' The first 40 characters end inside the Via header. The pause makes the rest arrive in a read
    ' of its own, so the driver must gather the request up to its blank line.
    Write(s, Left(sFirst, 40))
    Threading.Thread.Sleep(100)
    Write(s, Mid(sFirst, 41))
    Dim sReply As String = Read(s)
    ' Without an Authorization header, the driver challenges with 401 and a nonce.
    Assert.StartsWith("SIP/2.0 401", sReply)
    ' Takes the text after nonce=" up to the next quote. The 7 is the length of nonce=".
    Dim sNonce As String = Mid(sReply, InStr(sReply, "nonce=""") + 7)
    sNonce = Left(sNonce, InStr(sNonce, """") - 1)
    Dim sUri As String = "sip:127.0.0.1"
    Dim sWrong As String = "Digest username=""205"", realm=""uaCSTAserver"", nonce=""" & sNonce & """, uri=""" & sUri & """, response=""0"""
    ' The response is MD5(MD5(user:realm:password):nonce:MD5(method:uri)) in lowercase hex. Realm
    ' and password must match the driver's.
    Dim sGood As String = Replace(sWrong, "response=""0""", "response=""" &
      Md5(Md5("205:uaCSTAserver:secret") & ":" & sNonce & ":" & Md5("REGISTER:" & sUri)) & """")
    ' A wrong digest and the right one arrive in one read.
    Write(s, String.Format(sRegister, 2, "Authorization: " & sWrong & vbCrLf) & String.Format(sRegister, 3, "Authorization: " & sGood & vbCrLf))
    ' The two replies may come in one read or in several, so reads are joined until the reply for
    ' CSeq 3 is in.
    sReply = Read(s)
    Do While InStr(sReply, "CSeq: 3") = 0
      sReply &= Read(s)
    Loop
    ' The text up to the CSeq 2 header covers the first reply, which must be the 401 for the wrong
    ' digest.
    Assert.Contains("SIP/2.0 401", Left(sReply, InStr(sReply, "CSeq: 2") + 5))
    ' InStrRev searches back from the CSeq 3 header to the status line of its reply, which must be
    ' 200.
    Assert.StartsWith("SIP/2.0 200", Mid(sReply, InStrRev(sReply, "SIP/2.0 ", InStr(sReply, "CSeq: 3"))))
    c.Close()
  End Sub

  <Fact> Public Sub TcpMessagesWithAccentedTextAreCutByTheirByteLength()
    Listen(21416)
    Dim c As New TcpClient("127.0.0.1", m_Port)
    Dim s As NetworkStream = c.GetStream
    Dim sHead As String = "{0} sip:127.0.0.1 SIP/2.0" & vbCrLf & "Via: SIP/2.0/TCP 127.0.0.1:5062" & vbCrLf & "From: <sip:205@127.0.0.1>;tag=1" & vbCrLf &
      "To: <sip:205@127.0.0.1>" & vbCrLf & "Call-ID: c1" & vbCrLf & "CSeq: {1} {0}" & vbCrLf & "Content-Length: {2}" & vbCrLf & vbCrLf
    ' ü takes two bytes in UTF-8, so this body's byte length exceeds its character count.
    Dim sBody As String = "<?xml version=""1.0"" encoding=""UTF-8""?><DisplayName>Jürgen Müller</DisplayName>"
    ' Content-Length is the byte count, two above the character count here since the body holds
    ' two ü.
    Dim sInfo As String = String.Format(sHead, "INFO", 1, Text.Encoding.UTF8.GetByteCount(sBody)) & sBody
    ' The INFO and a REGISTER with no body are sent back to back in one byte array.
    Dim b() As Byte = Text.Encoding.UTF8.GetBytes(sInfo & String.Format(sHead, "REGISTER", 2, 0))
    ' The first read ends inside the "ü" of Jürgen.
    Dim iCut As Integer = Text.Encoding.UTF8.GetByteCount(Left(sInfo, InStr(sInfo, "ü"))) - 1
    s.Write(b, 0, iCut)
    Threading.Thread.Sleep(100)
    s.Write(b, iCut, b.Length - iCut)
    Dim sReply As String = Read(s)
    Do While InStr(sReply, "CSeq: 2") = 0
      sReply &= Read(s)
    Loop
    ' The INFO must be answered 200. The REGISTER, which carries no Authorization, must be
    ' answered 401.
    Assert.StartsWith("SIP/2.0 200", sReply)
    Assert.StartsWith("SIP/2.0 401", Mid(sReply, InStrRev(sReply, "SIP/2.0 ", InStr(sReply, "CSeq: 2"))))
    c.Close()
  End Sub

  Private Shared Sub Write(s As NetworkStream, sText As String)
    ' Encoded as UTF-8, the same encoding Read decodes.
    Dim b() As Byte = Text.Encoding.UTF8.GetBytes(sText)
    s.Write(b, 0, b.Length)
  End Sub

  Private Shared Function Read(s As NetworkStream) As String
    Dim b(8191) As Byte
    ' A read that waits longer than 5 seconds throws, rather than hanging the test.
    s.ReadTimeout = 5000
    ' Returns only what one Read delivered, which may be part of a reply or several replies. The
    ' callers loop until the CSeq they need appears.
    Return Text.Encoding.UTF8.GetString(b, 0, s.Read(b, 0, b.Length))
  End Function

  Private Shared Function Md5(sText As String) As String
    Using h As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
      ' Two lowercase hex digits per byte, the form the digest response is compared in.
      Return String.Concat(h.ComputeHash(Text.Encoding.UTF8.GetBytes(sText)).Select(Function(x) x.ToString("x2")))
    End Using
  End Function
End Class
