''' <summary>
''' The Windows service that Main runs when it is started without -exe or -debug: OnStart queues
''' Initialize on qMaster, as -exe does, and OnStop calls Quit.
''' </summary>
Public Class BaseService
    Inherits ServiceBase

    Public Sub New()
        ServiceName = "UCTelephony"
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        qMaster.EnqueueCommand("Initialize", "")
    End Sub

    Protected Overrides Sub OnStop()
        Quit()
    End Sub
End Class
