' Stand-in for the web interface of an NEC PBX (the database the 030 driver reads its names from):
' POST /dbms.xml with <get format='0'><mb mb='N'/></get> answers list N of its extensions:
' 1102 the numbers, 1501 the names (then trunks and settings, of which it has none), 1104 the
' trunks and 1107 the settings. The extensions are those of TAPI_STANDIN_LINES ("201=Anna Berg,202"),
' as for the stand-in TAPI provider of stubs/Tapi. Start: NecWeb.exe <port>
Imports System.Net

Public Class NecWeb
    Private ReadOnly m_Listener As New HttpListener

    Public Shared Sub Main(args() As String)
        Dim Web As New NecWeb(CInt(args(0)))
        Console.WriteLine("NEC web stand-in on port " & args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub New(iPort As Integer)
        m_Listener.Prefixes.Add("http://127.0.0.1:" & iPort & "/")
        m_Listener.Start()
        Dim t As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Serve()
        Do
            Dim c As HttpListenerContext = m_Listener.GetContext()
            Dim sBody As String = New IO.StreamReader(c.Request.InputStream).ReadToEnd()
            Dim sList As String = Text.RegularExpressions.Regex.Match(sBody, "mb='?""?(\d+)").Groups(1).Value
            Dim Reply As New Text.StringBuilder("<dbms><mb mb=""" & sList & """>")
            For Each sLine As String In Split(If(Environment.GetEnvironmentVariable("TAPI_STANDIN_LINES"), "201,202,203,204"), ",")
                Dim sNumber As String = Split(sLine, "=")(0)
                Dim sName As String = If(sLine.Contains("="), Mid(sLine, InStr(sLine, "=") + 1), "Ext " & sNumber)
                If sList = "1102" Then Reply.Append("<d><j><k>" & sNumber & "</k></j></d>")
                If sList = "1501" Then Reply.Append("<d><j><k>" & Global.System.Security.SecurityElement.Escape(sName) & "</k></j></d>")
            Next
            Dim b() As Byte = Text.Encoding.UTF8.GetBytes(Reply.Append("</mb></dbms>").ToString)
            c.Response.ContentType = "text/xml"
            c.Response.OutputStream.Write(b, 0, b.Length)
            c.Response.Close()
        Loop
    End Sub
End Class
