Imports System.Threading

''' <summary>
''' Test helper: the real UC server for the program under test, started as tests/UCServer.Tests/ServerFixture.vb does
''' (UCServer.exe -exe on a port and a new database of its own), with a client logged in as system.
''' </summary>
Public Class UcServer
    Implements IDisposable
    Public ReadOnly Port As Integer
    Public Admin As Client
    Private ReadOnly m_Database As String
    Private m_Server As Process

    Public Sub New(iPort As Integer, sDatabase As String)
        Port = iPort
        m_Database = sDatabase
        m_Server = ServerFixture.StartServer(AppDomain.CurrentDomain.BaseDirectory, iPort, sDatabase)
        LogIn()
    End Sub

    Private Sub LogIn()
        Admin = New Client(Port)
        Admin.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
    End Sub

    ''' <summary>Stops the server, runs whileDown, then starts it again (on a new database).</summary>
    Public Sub Restart(whileDown As Action)
        m_Server.Kill()
        m_Server.WaitForExit()
        whileDown()
        m_Server = ServerFixture.StartServer(AppDomain.CurrentDomain.BaseDirectory, Port, m_Database)
        Admin.Dispose()
        LogIn()
    End Sub

    ''' <summary>A new connection logged in as the service sApplication (as a PBX host logs in).</summary>
    Public Function Service(sApplication As String) As Client
        Dim c As New Client(Port)
        Dim sId As String = Client.Value(c.Request("<Command>GetId</Command><Entity>Session</Entity>"), "SessionId")
        c.Request("<Command>LoginService</Command><Application>" & sApplication & "</Application><Password>" & UCClient.Common.EncodeHash(UCase(sApplication & ":SVC:" & sId)) & "</Password>")
        Return c
    End Function

    ''' <summary>The Id of the entity that a Create of these values makes.</summary>
    Public Function Create(sEntity As String, sValues As String) As String
        Return Client.Value(Admin.Request("<Command>Create</Command><Entity>" & sEntity & "</Entity><Values>" & sValues & "</Values>"), "Id")
    End Function

    ''' <summary>Starts a program of bin/ under Mono with these arguments (MONO_IOMAP=all); the test ends it.</summary>
    Public Shared Function StartProgram(sExe As String, sArgs As String) As Process
        Dim si As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sExe) & """ " & sArgs) With {.UseShellExecute = False}
        si.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(si)
    End Function

    ''' <summary>Waits until the condition holds or iSeconds have passed; gives the condition.</summary>
    Public Shared Function WaitUntil(bDone As Func(Of Boolean), Optional iSeconds As Integer = 10) As Boolean
        Dim t As Date = Now.AddSeconds(iSeconds)
        Do Until bDone() OrElse Now > t
            Thread.Sleep(50)
        Loop
        Return bDone()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Admin.Dispose()
        If Not m_Server.HasExited Then m_Server.Kill()
    End Sub
End Class
