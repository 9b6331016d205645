' Stand-in for the telnet console of a Cisco Unified CME router (what the 007 driver reads its
' directory from): login with user and password, "terminal length 0", "show ephone", and
' "config term" / "ephone N" / "reset tapi" / "exit". The ephones are read from a text file at each
' "show ephone", one a line: "1 MAC=0011.2233.4401 IP=127.0.0.1 Model=7960 Number=201
' Username=anna Password=pw1" ("Deceased=1" for an unregistered one). Input is echoed, the password
' not, as a terminal does. Start: CmeConsole.exe <port> <ephone file> <user> <password>
Imports System.Net.Sockets

Public Class CmeConsole
    Private ReadOnly m_Listener As TcpListener
    Private ReadOnly m_File, m_User, m_Password As String

    Public Shared Sub Main(args() As String)
        Dim Cme As New CmeConsole(CInt(args(0)), args(1), args(2), args(3))
        Console.WriteLine("CME console stand-in on port " & args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub New(iPort As Integer, sFile As String, sUser As String, sPassword As String)
        m_File = sFile : m_User = sUser : m_Password = sPassword
        m_Listener = New TcpListener(Net.IPAddress.Loopback, iPort)
        m_Listener.Start()
        Dim t As New Threading.Thread(AddressOf Accept) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Accept()
        Do
            Dim c As TcpClient = m_Listener.AcceptTcpClient()
            Dim t As New Threading.Thread(AddressOf Session) With {.IsBackground = True}
            t.Start(c)
        Loop
    End Sub

    Private Sub Session(state As Object)
        Dim c As TcpClient = state
        Try
            Dim s As NetworkStream = c.GetStream()
            Dim r As New IO.StreamReader(s, Text.Encoding.ASCII)
            Dim w As New IO.StreamWriter(s, Text.Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
            w.Write(vbCrLf & "User Access Verification" & vbCrLf & vbCrLf)
            Dim bIn As Boolean = False
            For iTry As Integer = 1 To 3
                w.Write("Username: ")
                Dim sUser As String = r.ReadLine()
                w.WriteLine(sUser)
                w.Write("Password: ")
                Dim sPassword As String = r.ReadLine()
                w.WriteLine()
                If sUser = m_User AndAlso sPassword = m_Password Then bIn = True : Exit For
                w.WriteLine("% Login invalid" & vbCrLf)
            Next
            If Not bIn Then w.WriteLine("% Bad passwords") : Exit Try
            Dim sMode As String = "#"
            Do
                w.Write("CME" & sMode & " ")
                Dim sLine As String = r.ReadLine()
                If sLine Is Nothing Then Exit Do
                w.WriteLine(sLine)
                Select Case True
                    Case sLine = "show ephone" : w.Write(ShowEphone())
                    Case sLine = "config term" : sMode = "(config)#"
                    Case sLine.StartsWith("ephone ") : sMode = "(config-ephone)#"
                    Case sLine = "exit" : sMode = IIf(sMode = "(config-ephone)#", "(config)#", "#")
                End Select
            Loop
        Catch ex As IO.IOException
        End Try
        c.Close()
    End Sub

    ''' <summary>The ephones of the file as "show ephone" lists them, a blank line after each.</summary>
    Private Function ShowEphone() As String
        Dim o As New Text.StringBuilder(vbCrLf)
        For Each sLine As String In IO.File.ReadAllLines(m_File)
            If Trim(sLine) = "" Then Continue For
            Dim v As New Dictionary(Of String, String)
            For Each sPart As String In Split(Trim(sLine), " ").Skip(1)
                v(Split(sPart, "=")(0)) = Mid(sPart, InStr(sPart, "=") + 1)
            Next
            Dim Get1 = Function(k As String) If(v.ContainsKey(k), v(k), "")
            o.Append("ephone-" & Split(Trim(sLine), " ")(0) & IIf(Get1("Deceased") = "1", "[0] unregistered", "[0]") & " MAC:" & Get1("MAC") & " TCP socket:[1] activeLine:0 whisperLine:0 REGISTERED in SCCP ver 17/17 max_streams=5" & vbCrLf)
            o.Append("mediaActive:0 whisper_mediaActive:0 startMedia:0 offhook:0 ringing:0 reset:0 reset_sent:0 paging 0 debug:0 caps:9" & vbCrLf)
            o.Append("IP:" & Get1("IP") & " * " & Get1("Model") & "  keepalive 1 max_line 6 available_line 6" & vbCrLf)
            o.Append("button 1: cw:1 ccw:(0 0)" & vbCrLf)
            o.Append("  dn 1  number " & Get1("Number") & " CH1   IDLE         CH2   IDLE" & vbCrLf)
            o.Append("Preferred Codec: g711ulaw" & vbCrLf)
            o.Append("Username: " & Get1("Username") & " Password: " & Get1("Password") & vbCrLf & vbCrLf)
        Next
        Return o.ToString
    End Function
End Class
