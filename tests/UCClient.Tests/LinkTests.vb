Imports System.Net
Imports System.Net.Sockets
Imports Xunit

Public Class LinkTests
  <Fact> Public Sub ClientTcpSessionCarriesBytesAndReportsItsLink()
    ' Port 0 has the system pick a free port; the chosen port is read back from LocalEndpoint.
    Dim l As New TcpListener(IPAddress.Loopback, 0)
    l.Start()
    Dim iPort As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
    ' The handlers run on the session's own threads, so they queue into a BlockingCollection and
    ' the test takes each event in order, waiting at most five seconds.
    Dim events As New Concurrent.BlockingCollection(Of String)
    Dim s As New ClientTcpSession("127.0.0.1", iPort, "Connect", TcpSession.ClientSessionType.Binary)
    AddHandler s.AsyncEvent, Sub(c, e, p) events.Add(e)
    AddHandler s.AsyncData, Sub(d) events.Add("DATA:" & GetHex(d))
    Dim peer As TcpClient = l.AcceptTcpClient()
    Dim sEvent As String = Nothing
    Assert.True(events.TryTake(sEvent, 5000))
    Assert.Equal("CONNECTED", sEvent)
    ' The peer must read exactly 0x81, 2 and 65: the Binary session sends each character as one
    ' byte, including a code above 127.
    s.Send(ChrW(&H81) & ChrW(2) & "A")
    Dim b(2) As Byte
    Assert.Equal(3, peer.GetStream.Read(b, 0, 3))
    Assert.Equal(New Byte() {&H81, 2, 65}, b)
    peer.GetStream.Write(New Byte() {0, &HFF}, 0, 2)
    Assert.True(events.TryTake(sEvent, 5000))
    ' Each byte comes out as two hex digits and a space, so {0, &HFF} arrives as "00 FF " with a
    ' trailing space.
    Assert.Equal("DATA:00 FF ", sEvent)
    peer.Close()
    Assert.True(events.TryTake(sEvent, 5000))
    Assert.Equal("DISCONNECTED", sEvent)
    l.Stop()
  End Sub

  <Fact> Public Sub SessionCutsWholePacketsFromTheStream()
    Dim sb As New Text.StringBuilder("junk<Packet a=""1""><Values><Packet/></Values></Packet><Packet><Id>2")
    ' The leading junk is dropped, and the nested empty <Packet/> does not end the outer element;
    ' only the whole first packet is cut from the buffer.
    Assert.Equal("<Packet a=""1""><Values><Packet/></Values></Packet>", Session.NextPacket(sb))
    ' The unfinished second packet stays in the builder, and Nothing comes back until the rest is
    ' appended.
    Assert.Null(Session.NextPacket(sb))
    sb.Append("</Id></Packet>")
    Assert.Equal("<Packet><Id>2</Id></Packet>", Session.NextPacket(sb))
  End Sub
End Class
