Imports System.ServiceProcess

''' <summary>The Windows service: its start and stop go to the master queue as Main's -debug mode does.</summary>
Public Class BaseService
    Inherits ServiceBase

    Public Sub New()
        ServiceName = "UCCallMatcher"
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        qMaster.EnqueueCommand("Initialize", "")
    End Sub

    Protected Overrides Sub OnStop()
        Quit()
    End Sub
End Class
