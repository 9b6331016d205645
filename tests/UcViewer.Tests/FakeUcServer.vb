Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports UCClient

''' <summary>
''' Test helper: plays the UC server on 127.0.0.1 (a free port) for the program under test. It answers each
''' request that has a RequestId (but IGNORE) with Reply's packet or SUCCESS (GetId with a SessionId; no licensed
''' resource is granted), keeps every packet it received, and sends what a test pushes to the last client.
''' </summary>
Public Class FakeUcServer
    Implements IDisposable
    Public ReadOnly Port As Integer
    Public ReadOnly Received As New List(Of dbPacket)
    Public Reply As Func(Of dbPacket, dbPacket)
    Private ReadOnly m_Listener As TcpListener
    Private m_Client As TcpClient

    Public Sub New()
        m_Listener = New TcpListener(IPAddress.Loopback, 0)
        m_Listener.Start()
        Port = CType(m_Listener.LocalEndpoint, IPEndPoint).Port
        Dim t As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub AcceptLoop()
        Do
            Dim c As TcpClient
            Try
                c = m_Listener.AcceptTcpClient()
            Catch
                Exit Do
            End Try
            m_Client = c
            Dim t As New Thread(Sub() ReadLoop(c)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    Private Sub ReadLoop(c As TcpClient)
        Dim sBuf As String = ""
        Dim b(8191) As Byte
        Try
            Dim s As NetworkStream = c.GetStream
            Do
                Dim n As Integer = s.Read(b, 0, b.Length)
                If n <= 0 Then Exit Do
                sBuf &= Text.Encoding.UTF8.GetString(b, 0, n)
                Dim i As Integer = sBuf.IndexOf("</Packet>")
                Do While i >= 0
                    Dim x As New Xml.XmlDocument
                    Try
                        x.LoadXml(sBuf.Substring(0, i + 9))
                    Catch
                        i = sBuf.IndexOf("</Packet>", i + 9)
                        Continue Do
                    End Try
                    sBuf = sBuf.Substring(i + 9)
                    Handle(New dbPacket(x.DocumentElement))
                    i = sBuf.IndexOf("</Packet>")
                Loop
            Loop
        Catch
        End Try
    End Sub

    Private Sub Handle(p As dbPacket)
        SyncLock Received
            Received.Add(p)
        End SyncLock
        Dim sRequestId As String = CStr(p.Value("RequestId", ""))
        If Len(sRequestId) = 0 OrElse sRequestId = "IGNORE" Then Exit Sub
        Dim r As dbPacket = If(Reply Is Nothing, Nothing, Reply(p))
        If r Is Nothing Then r = New dbResult("SUCCESS")
        ' Like a server without licences, it grants no resource.
        If UCase(p.Value("Command")) = "REQUESTRESOURCE" Then r = New dbResult("FAILURE", "NOPERMISSION")
        If UCase(p.Value("Command", "")) = "GETID" Then r.Value("SessionId") = "S-TEST"
        r.Value("RequestId") = sRequestId
        Send(r.OuterXml)
    End Sub

    Public Sub Send(sXml As String)
        Dim d() As Byte = Text.Encoding.UTF8.GetBytes(sXml)
        m_Client.GetStream.Write(d, 0, d.Length)
    End Sub

    ''' <summary>Drops the client's link, as a server restart does.</summary>
    Public Sub Drop()
        m_Client.Close()
    End Sub

    ''' <summary>The first packet received that has this Command (and Entity), waiting up to 10 s.</summary>
    Public Function WaitFor(sCommand As String, Optional sEntity As String = "") As dbPacket
        Return WaitFor(Function(p) String.Equals(CStr(p.Value("Command")), sCommand, StringComparison.OrdinalIgnoreCase) AndAlso (Len(sEntity) = 0 OrElse String.Equals(CStr(p.Value("Entity")), sEntity, StringComparison.OrdinalIgnoreCase)))
    End Function

    ''' <summary>The first packet received that fits, waiting up to 10 s (Nothing if none came).</summary>
    Public Function WaitFor(bFits As Func(Of dbPacket, Boolean)) As dbPacket
        Dim found As dbPacket = Nothing
        WaitUntil(Function()
                      SyncLock Received
                          found = Received.FirstOrDefault(bFits)
                      End SyncLock
                      Return found IsNot Nothing
                  End Function)
        Return found
    End Function

    ''' <summary>Starts a program of bin/ under Mono with these arguments (MONO_IOMAP=all); the test ends it.</summary>
    Public Shared Function StartProgram(sExe As String, sArgs As String) As Process
        Dim si As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sExe) & """ " & sArgs) With {.UseShellExecute = False}
        si.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(si)
    End Function

    ''' <summary>Waits until the condition holds or 10 s have passed; gives the condition.</summary>
    Public Shared Function WaitUntil(bDone As Func(Of Boolean)) As Boolean
        Dim t As Date = Now.AddSeconds(10)
        Do Until bDone() OrElse Now > t
            Thread.Sleep(50)
        Loop
        Return bDone()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Listener.Stop()
        If m_Client IsNot Nothing Then m_Client.Close()
    End Sub
End Class
