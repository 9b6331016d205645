' Stand-in for the registration web service (a licence server) behind 033's GalnotecReg proxy. It answers
' every SOAP operation on http://127.0.0.1:<port>/ (GalnotecRegStandIn.exe [-port=21070]) with a refusal: a
' result list whose one entry is a "#" message and holds no unlock code.
Imports System.Net

Module StandIn
  Sub Main(args() As String)
    Dim iPort As Integer = 21070
    For Each s As String In args
      If s.StartsWith("-port=") Then iPort = CInt(s.Substring(6))
    Next
    Dim oListener As New HttpListener
    oListener.Prefixes.Add("http://127.0.0.1:" & iPort & "/")
    oListener.Start()
    Do
      Dim c As HttpListenerContext = oListener.GetContext()
      Dim sAction As String = If(c.Request.Headers("SOAPAction"), "").Trim(""""c)
      Dim sOperation As String = sAction.Substring(sAction.LastIndexOf("/"c) + 1)
      Dim sXml As String = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
        "<" & sOperation & "Response xmlns=""http://www.galnotec.com/GalnotecRegistrationService""><" & sOperation & "Result>" &
        "<string>#This registration service accepts no registrations.</string>" &
        "</" & sOperation & "Result></" & sOperation & "Response></soap:Body></soap:Envelope>"
      Dim b() As Byte = Text.Encoding.UTF8.GetBytes(sXml)
      c.Response.ContentType = "text/xml; charset=utf-8"
      c.Response.ContentLength64 = b.Length
      c.Response.OutputStream.Write(b, 0, b.Length)
      c.Response.Close()
    Loop
  End Sub
End Module
