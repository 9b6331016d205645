Imports System.Collections.Concurrent
Imports UCClient

''' <summary>
''' The telephony service as its users start it: the server (UCServer.exe -exe) on port 21370 with a database of
''' its own (emptied of equipment and devices), an Equipment of PbxType Demo with devices 201 and 202, then UCTelephony.exe -exe pointed
''' at that server. A client session logged in as system watches and drives it.
''' </summary>
Public Class ServiceFixture
    Implements IDisposable

    Public Const Port As Integer = 21370
    Public ReadOnly Client As Session
    Public ReadOnly EquipmentId As String
    Public ReadOnly Service As Process
    Private ReadOnly m_Server As Process
    Private ReadOnly m_Responses As New ConcurrentDictionary(Of String, dbResult)
    Private m_Request As Integer = 0

    Public Sub New()
        m_Server = Start("UCServer.exe", "-exe -port=" & Port & " -dbname=uc_tel_test")
        Dim r As dbResult = Nothing
        For i As Integer = 1 To 60
            Threading.Thread.Sleep(1000)
            Client = New Session
            r = Client.AutoConnect("127.0.0.1:" & Port, "Tests", "system", "SYSTEM_PASSWORD_PLACEHOLDER", "")
            If r.Success Then Exit For
            Client.Close()
        Next
        If Not r.Success Then Throw New Exception("The server did not start: " & r.OuterXml)
        ' What an earlier run left goes first.
        For Each sEntity As String In {"DEVICE", "EQUIPMENT"}
            Client.dbDelete(sEntity, New dbFilter("All"))
        Next
        AddHandler Client.AsyncResponse, Sub(sId, res) If res.Value("Result") <> "PENDING" Then m_Responses(sId) = res
        EquipmentId = Client.dbCreate("EQUIPMENT", New dbValues("ClassType=EP,Name=Demo PBX,PbxType=Demo,AutoCreate=1")).Value("Id")
        For Each s As String In {"201", "202"}
            Client.dbCreate("DEVICE", New dbValues("ClassType=DE,EquipmentId=" & EquipmentId & ",ShortName=" & s & ",Name=Ext " & s))
        Next
        Service = Start("UCTelephony.exe", "-exe -Server=127.0.0.1 -Port=" & Port)
    End Sub

    Friend Shared Function Start(ByVal sExe As String, ByVal sArgs As String) As Process
        Dim o As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sExe) & """ " & sArgs) With {.UseShellExecute = False}
        o.EnvironmentVariables("MONO_IOMAP") = "all"
        ' The switch of the native stand-ins (stubs/PbxApi) that the drivers of DriverJobTests load.
        o.EnvironmentVariables("PBX_STANDIN_CONF") = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "tests", "UCTelephony.Tests", "pbx-standin.conf")
        Return Process.Start(o)
    End Function

    ''' <summary>The entities the server holds now.</summary>
    Public Function [Get](ByVal sEntity As String) As List(Of dbPacket)
        Return Client.dbGet(sEntity, Nothing, New dbFields("All")).Entities.Cast(Of dbPacket).ToList()
    End Function

    Public Function Device(ByVal sShortName As String) As dbPacket
        Return [Get]("DEVICE").FirstOrDefault(Function(d) d.Value("ShortName") = sShortName)
    End Function

    ''' <summary>The connection of that device, waiting up to 10 s for one in that state.</summary>
    Public Function Leg(ByVal sShortName As String, ByVal sState As String) As dbPacket
        Dim c As dbPacket = Nothing
        WaitUntil(Function()
                      Dim sDev As String = Device(sShortName).Id
                      c = [Get]("CONNECTION").FirstOrDefault(Function(x) x.Value("DeviceId") = sDev AndAlso x.Value("State") = sState)
                      Return c IsNot Nothing
                  End Function)
        Return c
    End Function

    Public Function WaitUntil(ByVal f As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 100
            If f() Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    ''' <summary>A command as the client sends it, and the final answer that the host's reply brings back.</summary>
    Public Function Command(ByVal sEntity As String, ByVal sCommand As String, ByVal sValues As String) As dbResult
        Dim sId As String = "T" & Threading.Interlocked.Increment(m_Request)
        Client.dbCommand(sEntity, sCommand, New dbValues(sValues), sId)
        Dim r As dbResult = Nothing
        WaitUntil(Function() m_Responses.TryGetValue(sId, r))
        Return r
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In {Service, m_Server}
            If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
        Next
        Client.Close()
    End Sub
End Class

<CollectionDefinition("Service")>
Public Class ServiceCollection
    Implements ICollectionFixture(Of ServiceFixture)
End Class
