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
    m_Server = StartServer(AppDomain.CurrentDomain.BaseDirectory, Port, "uc_srv_test")
  End Sub

  ''' <summary>Starts the UCServer.exe of sFolder (its libraries are those of the build folder) on a new database; waits for the log-in.</summary>
  Friend Shared Function StartServer(sFolder As String, iPort As Integer, sDatabase As String) As Process
    Try
      Using oCommand As New SqlServerOnMariaDb.SqlCommand("Drop Database " & sDatabase, New SqlServerOnMariaDb.SqlConnection("Server=(local)\UCSERVER;Database=Master"))
        oCommand.ExecuteNonQuery()
      End Using
    Catch ex As Exception
    End Try
    Dim sExe As String = IO.Path.Combine(sFolder, "UCServer.exe")
    Dim oStart As New ProcessStartInfo("mono", """" & sExe & """ -exe -port=" & iPort & " -dbname=" & sDatabase) With {.UseShellExecute = False}
    oStart.EnvironmentVariables("MONO_IOMAP") = "all"
    oStart.EnvironmentVariables("MONO_PATH") = AppDomain.CurrentDomain.BaseDirectory
    Dim oServer As Process = Process.Start(oStart)
    For i As Integer = 1 To 60
      Threading.Thread.Sleep(1000)
      Try
        Using c As New Client(iPort)
          If c.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER").Contains("<Result>SUCCESS") Then Return oServer
        End Using
      Catch ex As SocketException
      End Try
    Next
    Throw New Exception("The server did not start")
  End Function

  Public Sub Dispose() Implements IDisposable.Dispose
    If Not m_Server.HasExited Then m_Server.Kill()
  End Sub
End Class

<CollectionDefinition("Server")>
Public Class ServerCollection
  Implements ICollectionFixture(Of ServerFixture)
End Class

''' <summary>
''' A second server (port 22150, database uc_srv2_test) with the text protocols open: a copy of the program in a folder
''' of its own whose settings give telnet 22151, OAI 22152, API 22153, SMDR 22154, WebSocket 22155, WSS 22156 and TLS 22157.
''' </summary>
Public Class TextServerFixture
  Implements IDisposable

  Public Const Port As Integer = 22150
  Private ReadOnly m_Server As Process

  Public Sub New()
    Dim sFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "uc_srv2_test")
    IO.Directory.CreateDirectory(sFolder)
    For Each sFile As String In {"UCServer.exe", "UCServer.exe.config"}
      IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sFile), IO.Path.Combine(sFolder, sFile), True)
    Next
    ' WSS (22156) and TLS (22157) take the certificate that Machine\Certificate names, made here by openssl
    Dim oOpenSsl As New ProcessStartInfo("sh", "-c ""openssl req -x509 -newkey rsa:2048 -nodes -subj /CN=localhost -days 2 -keyout k.pem -out c.pem && " &
                                         "openssl pkcs12 -export -legacy -inkey k.pem -in c.pem -out server.pfx -passout pass:""") With {.UseShellExecute = False, .WorkingDirectory = sFolder}
    Process.Start(oOpenSsl).WaitForExit()
    IO.File.WriteAllText(IO.Path.Combine(sFolder, "UCServer.machine.xml"), "<Machine><TelnetPort>22151</TelnetPort><OaiPort>22152</OaiPort>" &
                         "<ApiPort>22153</ApiPort><SmdrPort>22154</SmdrPort><WsPort>22155</WsPort><WssPort>22156</WssPort><TlsPort>22157</TlsPort>" &
                         "<Certificate>" & IO.Path.Combine(sFolder, "server.pfx") & "</Certificate></Machine>")
    m_Server = ServerFixture.StartServer(sFolder, Port, "uc_srv2_test")
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    If Not m_Server.HasExited Then m_Server.Kill()
  End Sub
End Class

<CollectionDefinition("TextServer")>
Public Class TextServerCollection
  Implements ICollectionFixture(Of TextServerFixture)
End Class

''' <summary>A connection speaking the server's protocol: XML packets back to back, answers matched by RequestId.</summary>
Public Class Client
  Implements IDisposable

  Private ReadOnly m_Tcp As TcpClient
  Private m_Buffer As String = ""
  Private m_Id As Integer = 0
  Public ReadOnly Events As New List(Of String)

  Public Sub New(Optional iPort As Integer = ServerFixture.Port)
    m_Tcp = New TcpClient("127.0.0.1", iPort)
  End Sub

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
