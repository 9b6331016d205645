Imports System.Collections.Concurrent
Imports UCClient

''' <summary>
''' The telephony service as its users start it: the server (UCServer.exe -exe) on port 21370 with a database of
''' its own (emptied of equipment and devices), an Equipment of PbxType Demo with devices 201 and 202, then UCTelephony.exe -exe pointed
''' at that server. A client session logged in as system watches and drives it. Beside the Demo PBX: an Intelbras
''' switch (the stand-in CSTA switch, extensions 401 and 402) and, when a test asks, a Cisco CME (ephones 501-503 on
''' the stand-in console, lines on the stand-in TAPI provider), both with AutoCreate.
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
    Public Const CmePort As Integer = 22790, CstaPort As Integer = 22791
    Private ReadOnly m_Cme As CmeConsole.CmeConsole
    Private m_CiscoId As String = ""
    Public ReadOnly Csta As New CstaPbx.Pbx("csta2", "401:Lena Ortiz,402:Milo Park") With {.Password = "secret"}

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
        Dim sEphones As String = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(sEphones, {"1 MAC=0011.2233.4411 IP=127.0.0.1 Model=7960 Number=501 Username=ida Password=p1",
                                         "2 MAC=0011.2233.4412 IP=127.0.0.1 Model=7960 Number=502 Username=jon Password=p2",
                                         "3 MAC=0011.2233.4413 IP=127.0.0.1 Model=7960 Number=503 Username=kim Password=p3"})
        m_Cme = New CmeConsole.CmeConsole(CmePort, sEphones, "cisco", "cme")
        Csta.Start("127.0.0.1", CstaPort)
        Client.dbCreate("EQUIPMENT", New dbValues("ClassType=EP,Name=Intelbras,PbxType=CSTA2,Ip=127.0.0.1,CstaPort=" & CstaPort & ",PbxFullType=Intelbras Impacta,User=cti,Password=secret,AutoCreate=1"))
        Service = Start("UCTelephony.exe", "-exe -Server=127.0.0.1 -Port=" & Port)
    End Sub

    Friend Shared Function Start(ByVal sExe As String, ByVal sArgs As String) As Process
        Dim o As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sExe) & """ " & sArgs) With {.UseShellExecute = False}
        o.EnvironmentVariables("MONO_IOMAP") = "all"
        ' The switch of the native stand-ins (stubs/PbxApi) that the drivers of DriverJobTests load.
        o.EnvironmentVariables("PBX_STANDIN_CONF") = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "tests", "UCTelephony.Tests", "pbx-standin.conf")
        o.EnvironmentVariables("TAPI_STANDIN_LINES") = "501,502,503"
        Return Process.Start(o)
    End Function

    ''' <summary>
    ''' Waits for the Demo PBX to connect. Its driver, like 007's, asks for an exclusive start: while one equipment's
    ''' claim stands, the host holds another back (WAITING) until its retry timer, two minutes on.
    ''' </summary>
    Public Function DemoConnected() As Boolean
        Return WaitUntil(Function() [Get]("EQUIPMENT").First(Function(e) e.Id = EquipmentId).HasValue("Capabilities"), 30)
    End Function

    ''' <summary>The Cisco CME equipment, made once the Demo PBX has connected; True when its lines show ONHOOK.</summary>
    Public Function Cisco() As Boolean
        SyncLock m_Cme
            If Len(m_CiscoId) = 0 AndAlso DemoConnected() Then
                m_CiscoId = Client.dbCreate("EQUIPMENT", New dbValues("ClassType=EP,Name=CME,PbxType=CiscoCME,Ip=127.0.0.1:" & CmePort & ",User=cisco,Password=cme,AutoCreate=1")).Value("Id")
            End If
        End SyncLock
        Return WaitUntil(Function() {"501", "502", "503"}.All(Function(s) Device(s) IsNot Nothing AndAlso Device(s).Value("State") = "ONHOOK"), 60)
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

    Public Function WaitUntil(ByVal f As Func(Of Boolean), Optional ByVal iSeconds As Integer = 10) As Boolean
        For i As Integer = 1 To iSeconds * 10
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
        Csta.Stop()
        Client.Close()
    End Sub
End Class

<CollectionDefinition("Service")>
Public Class ServiceCollection
    Implements ICollectionFixture(Of ServiceFixture)
End Class
