' Stand-in PBX (stubs/CstaPbx): a CSTA switch on 127.0.0.1 for the CSTA drivers (009, 018, 024, 040),
' which can't reach a real PBX here. This file: the switch's web pages that 024 reads the OpenCom
' directory from: a log-in page with its key, the log-in form, and the extension table (which asks
' for the session cookie the log-in gives).
Imports System.Net
Imports System.Threading

Public Class WebPages
    Private ReadOnly m_Switch As Switch
    Private ReadOnly m_Http As New HttpListener

    Public Sub New(ByVal sw As Switch)
        m_Switch = sw
    End Sub

    Public Sub Start(ByVal sIp As String, ByVal iPort As Integer)
        m_Http.Prefixes.Add("http://" & sIp & ":" & iPort & "/")
        m_Http.Start()
        Dim t As New Thread(AddressOf Run) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub [Stop]()
        m_Http.Close()
    End Sub

    Private Sub Run()
        Try
            Do
                Dim c As HttpListenerContext = m_Http.GetContext()
                Dim sPage As String
                Select Case c.Request.Url.AbsolutePath
                    Case "/goform/home_login_set"
                        c.Response.SetCookie(New Cookie("session", "1", "/"))
                        sPage = "<html><body>OK</body></html>"
                    Case "/cfr/sysinfo-pbx-tln.asp"
                        sPage = If(c.Request.Cookies("session") Is Nothing, LoginPage(), Extensions())
                    Case Else
                        sPage = LoginPage()
                End Select
                Dim b() As Byte = Text.Encoding.UTF8.GetBytes(sPage)
                c.Response.ContentType = "text/html"
                c.Response.OutputStream.Write(b, 0, b.Length)
                c.Response.Close()
            Loop
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Function LoginPage() As String
        Return "<html><body><form NAME='login' method='post' action='/goform/home_login_set'><input type='hidden' name='login' value='5f2c'></form></body></html>"
    End Function

    ''' <summary>One row per extension: number, port, type, two blank columns, name.</summary>
    Private Function Extensions() As String
        Dim sb As New Text.StringBuilder("<html><body><table><tr><th>No</th><th>Port</th><th>Type</th><th></th><th></th><th>Name</th></tr>")
        SyncLock m_Switch.Lock
            For Each d As PbxDevice In m_Switch.Devices
                sb.Append("<tr><td>" & d.ShortName & "</td><td>1</td><td>UPN</td><td></td><td></td><td>" & WebUtility.HtmlEncode(d.Name) & "</td></tr>")
            Next
        End SyncLock
        Return sb.Append("</table></body></html>").ToString()
    End Function
End Class
