''' <summary>The Windows service of the web console: its start is InitVars, its stop Quit.</summary>
Public Class HttpService
    Inherits ServiceProcess.ServiceBase

    Public Sub New()
        ServiceName = "UCHttp"
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        InitVars()
    End Sub

    Protected Overrides Sub OnStop()
        Quit()
    End Sub
End Class
