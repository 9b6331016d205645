' Stand-in for the Windows service control manager's System.ServiceProcess.ServiceController, which
' Mono leaves unimplemented (setting ServiceName throws). Compiled into 041_UCConfig in place of the
' framework reference. There are no Windows services here: the local server's service counts as
' running when the server answers on this machine's default server port, and as stopped otherwise.
Namespace Global.System.ServiceProcess

    Friend Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
    End Enum

    Friend Class ServiceController
        Inherits System.ComponentModel.Component

        Public Property ServiceName As String = ""

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                Try
                    Using xClient As New System.Net.Sockets.TcpClient
                        xClient.Connect("127.0.0.1", UCClient.Session.DefaultPort)
                    End Using
                    Return ServiceControllerStatus.Running
                Catch
                    Return ServiceControllerStatus.Stopped
                End Try
            End Get
        End Property
    End Class
End Namespace
