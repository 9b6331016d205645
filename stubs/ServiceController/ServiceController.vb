' Stand-in for the Windows service control manager's System.ServiceProcess.ServiceController, which
' Mono leaves unimplemented (setting ServiceName throws). Compiled into 041_UCConfig and 033_UCServer in
' place of the framework's class. There are no Windows services here: the local server's service counts as
' running when the server answers on this machine's default server port, and as stopped otherwise. A
' service that is started is its program beside this one (ServiceName.exe, any case) run under Mono with
' its -exe switch; stopping ends the program that this stand-in started.
Namespace Global.System.ServiceProcess

    Friend Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
    End Enum

    Friend Class ServiceController
        Inherits System.ComponentModel.Component

        Private Shared ReadOnly Started As New Dictionary(Of String, Process)(StringComparer.OrdinalIgnoreCase)

        Public Property ServiceName As String = ""

        Public Sub New(Optional ByVal sName As String = "")
            ServiceName = sName
        End Sub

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

        Public Sub Start()
            Dim sExe As String = IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.exe").FirstOrDefault(Function(f) String.Equals(IO.Path.GetFileNameWithoutExtension(f), ServiceName, StringComparison.OrdinalIgnoreCase))
            If sExe Is Nothing Then Throw New InvalidOperationException("Service " & ServiceName & " was not found on computer '.'.")
            SyncLock Started
                If Started.ContainsKey(ServiceName) AndAlso Not Started(ServiceName).HasExited Then Throw New InvalidOperationException("An instance of the service is already running.")
                Started(ServiceName) = Process.Start(New ProcessStartInfo("mono", """" & sExe & """ -exe") With {.UseShellExecute = False})
            End SyncLock
        End Sub

        Public Sub [Stop]()
            SyncLock Started
                If Not Started.ContainsKey(ServiceName) OrElse Started(ServiceName).HasExited Then Throw New InvalidOperationException("The service " & ServiceName & " has not been started.")
                Started(ServiceName).Kill()
                Started(ServiceName).WaitForExit()
            End SyncLock
        End Sub
    End Class
End Namespace
