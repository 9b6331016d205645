Public Class BaseService

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Your service will not run until this method returns.

        MyBase.OnStart(args)

        InitVars()

        Queue.InitQueues()

        ' Socket sckDebug uses the port gBaseTcp + 9
        ' if gBaseTcp = 9000 then sckDebug will use port 9009
        sckDebug.Initialize(gBaseTcp + 9, TcpSession.ClientSessionType.Packet, "")

    End Sub

    Protected Overrides Sub OnStop()

        MyBase.OnStop()

        Queue.DestroyQueues()

    End Sub

End Class
