''' <summary>
''' The Windows service that Main runs when it is started without -exe or -debug: OnStart queues
''' Initialize on qMaster, as -exe does, and OnStop calls Quit. The service is named after the program;
''' 004_UCCallMatcher and 014_UCDirectory compile this file too.
''' </summary>
Public Class BaseService
    Inherits ServiceBase

    Public Sub New()
        ServiceName = GetType(BaseService).Assembly.GetName().Name
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        qMaster.EnqueueCommand("Initialize", "")
    End Sub

    Protected Overrides Sub OnStop()
        Quit()
    End Sub
End Class
