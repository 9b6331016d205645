Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The server as its users start it (UCServer.exe -exe), on port 21150 with a database of its own that it makes
''' anew; MariaDB runs on this machine.
''' </summary>
Public Class ServerFixture
  Implements IDisposable

  Public Const Port As Integer = 21150
  Private m_Server As Process

  Public Sub New()
    Try
      Using oCommand As New SqlServerOnMariaDb.SqlCommand("Drop Database uc_srv_test", New SqlServerOnMariaDb.SqlConnection("Server=(local)\UCSERVER;Database=Master"))
        oCommand.ExecuteNonQuery()
      End Using
    Catch ex As Exception
    End Try
    Dim sExe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UCServer.exe")
    Dim oStart As New ProcessStartInfo("mono", """" & sExe & """ -exe -port=" & Port & " -dbname=uc_srv_test") With {.UseShellExecute = False}
    oStart.EnvironmentVariables("MONO_IOMAP") = "all"
    m_Server = Process.Start(oStart)
    For i As Integer = 1 To 60
      Threading.Thread.Sleep(1000)
      Try
        Using c As New Client
          If c.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER").Contains("<Result>SUCCESS") Then Exit Sub
        End Using
      Catch ex As SocketException
      End Try
    Next
    Throw New Exception("The server did not start")
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    If Not m_Server.HasExited Then m_Server.Kill()
  End Sub
End Class

<CollectionDefinition("Server")>
Public Class ServerCollection
  Implements ICollectionFixture(Of ServerFixture)
End Class

''' <summary>A connection speaking the server's protocol: XML packets back to back, answers matched by RequestId.</summary>
Public Class Client
  Implements IDisposable

  Private ReadOnly m_Tcp As New TcpClient("127.0.0.1", ServerFixture.Port)
  Private m_Buffer As String = ""
  Private m_Id As Integer = 0
  Public ReadOnly Events As New List(Of String)

  Public Function Request(sInner As String) As String
    m_Id += 1
    Dim sId As String = "T" & m_Id
    Send("<Packet><RequestId>" & sId & "</RequestId>" & sInner & "</Packet>")
    Return Receive("<RequestId>" & sId & "</RequestId>")
  End Function

  Public Sub Send(sXml As String)
    Dim b() As Byte = Encoding.UTF8.GetBytes(sXml)
    m_Tcp.GetStream.Write(b, 0, b.Length)
  End Sub

  ''' <summary>The first packet that holds sMark (one kept in Events, or the next); the others received meanwhile go to Events.</summary>
  Public Function Receive(sMark As String, Optional iMs As Integer = 10000) As String
    Dim dEnd As Date = Now.AddMilliseconds(iMs)
    Dim sEarlier As String = Events.Find(Function(e) e.Contains(sMark))
    If sEarlier IsNot Nothing Then
      Events.Remove(sEarlier)
      Return sEarlier
    End If
    Do
      Dim m As Match = Regex.Match(m_Buffer, "<Packet[ >].*?</Packet>", RegexOptions.Singleline)
      If m.Success Then
        m_Buffer = m_Buffer.Substring(m.Index + m.Length)
        If m.Value.Contains(sMark) Then Return m.Value
        Events.Add(m.Value)
        Continue Do
      End If
      If Now > dEnd Then Return ""
      m_Tcp.ReceiveTimeout = Math.Max(CInt((dEnd - Now).TotalMilliseconds), 1)
      Dim b(65535) As Byte
      Dim n As Integer
      Try
        n = m_Tcp.GetStream.Read(b, 0, b.Length)
      Catch ex As IO.IOException
        Return ""
      End Try
      If n = 0 Then Return ""
      m_Buffer &= Encoding.UTF8.GetString(b, 0, n)
    Loop
  End Function

  Public Function Login(sUser As String, sPassword As String) As String
    Return Request("<Command>Login</Command><User>" & sUser & "</User><Password>" & sPassword & "</Password><Application>Tests</Application>")
  End Function

  Public Shared Function Value(sPacket As String, sName As String) As String
    Dim m As Match = Regex.Match(sPacket, "<" & sName & ">(.*?)</" & sName & ">", RegexOptions.Singleline)
    Return If(m.Success, m.Groups(1).Value, "")
  End Function

  Public Sub Dispose() Implements IDisposable.Dispose
    m_Tcp.Close()
  End Sub
End Class
