Imports Xunit

''' <summary>
''' 044 against the stand-in MiTAI library, second version (stubs/PbxApi): stations 201-203,
''' group 500, login ctiuser/secret. One switch per process, so the jobs run one after another in
''' this class.
''' </summary>
Public Class ElteMexTests
    Private Shared Function Probe(Optional sIp As String = "127.0.0.1") As EquipmentProbe
        ' A new driver instance with a one-item config.
        Return New EquipmentProbe(New elteMex.Equipment, "Ip=" & sIp)
    End Function

    ''' <summary>Connected, with the devices monitored as the host asks for them.</summary>
    Private Shared Function Monitored(ParamArray aDevices() As String) As EquipmentProbe
        Dim p As EquipmentProbe = Probe()
        ' Connect only returns Pending; the connected state arrives later as an EQUIPMENT Update.
        Assert.True(p.Equipment.Connect().Pending)
        p.WaitFor("EQUIPMENT", "Update", "Values\State=CONNECTED")
        For Each s As String In aDevices
            p.Equipment.Monitor(s, "DE", "")
            ' The expected name is chosen by Val(s) - 201, so "202" picks index 1, "Bob"; only 201
            ' to 203 can be passed.
            p.WaitFor("DEVICE", "Update", "Device=" & s, "State=ONHOOK", "Name=" & {"Alice", "Bob", "Carol"}(Val(s) - 201))
        Next
        Return p
    End Function

    <Fact> Public Sub ConnectOpensThePbxWithItsMonitorsAndReportsARefusal()
        ' The connection to this Ip fails; the driver reports it as text, goes DISCONNECTED and
        ' then RESTARTING.
        Dim p As EquipmentProbe = Probe("192.0.2.1")
        p.Equipment.Connect()
        p.WaitFor("EQUIPMENT", "Information", "Values\Text=Open 1: SXERR_SERVER_UNAVAILABLE")
        p.WaitFor("EQUIPMENT", "Update", "Values\State=DISCONNECTED")
        p.WaitFor("EQUIPMENT", "Update", "Values\State=RESTARTING")
        p = Probe()
        p.Equipment.Connect()
        ' On a good connection the ACD and trunk monitors report SX_OK before CONNECTED.
        p.WaitFor("EQUIPMENT", "Information", "Values\Text=Monitor ACD 1: SX_OK")
        p.WaitFor("EQUIPMENT", "Information", "Values\Text=Monitor Trunks 1: SX_OK")
        p.WaitFor("EQUIPMENT", "Update", "Values\State=CONNECTED")
        ' Every test disconnects at its end, so the next one can open the switch again.
        p.Equipment.Disconnect()
    End Sub

    <Fact> Public Sub DirectoryIsExportedFromTheWebInterface()
        ' Standard error is redirected so the test can read the console's ready line; the last
        ' port is the one the Ip below connects to.
        Dim psi As New ProcessStartInfo(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "mitel-console"), "22031 22032 22030") With {.UseShellExecute = False, .RedirectStandardError = True}
        ' The environment variable points the console at its configuration file.
        psi.EnvironmentVariables("PBX_STANDIN_CONF") = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", "PbxApi", "pbx-standin.conf")
        Dim Console As Process = Process.Start(psi)
        Try
            ' The console is up once it names its ports.
            Assert.StartsWith("mitel-console: console on", Console.StandardError.ReadLine())
            Dim p As New EquipmentProbe(New elteMex.Equipment, "Ip=127.0.0.1:22030", "User=ctiuser", "Password=secret")
            ' The directory comes back as an EQUIPMENT Directory event, after the command has
            ' returned Pending.
            Assert.True(p.Equipment.GetDirectory().Pending)
            Dim Dir As dbPacket = p.WaitFor("EQUIPMENT", "Directory")
            ' Gives "ShortName=Name" for each entry of a list, joined by commas.
            Dim Listed = Function(sGroup As String) String.Join(",", Dir.SubPacket(sGroup).SubPackets.Cast(Of dbPacket).Select(Function(x) x.Value("ShortName") & "=" & x.Value("Name")))
            Assert.Equal("201=Alice,202=Bob,203=Carol", Listed("Extensions"))
            Assert.Equal("3001=Dana,3002=Eli", Listed("Agents"))
            Assert.Equal("500=Sales", Listed("Groups"))
        Finally
            ' Finally kills the console even when an assert fails.
            Console.Kill()
        End Try
    End Sub

    <Fact> Public Sub CallIsMadeAnsweredHeldRetrievedTransferredAndCleared()
        Dim p As EquipmentProbe = Monitored("201", "202", "203")
        Assert.True(p.Command("Command=MakeCall", "Device=201", "Destination=202").Pending)
        ' The driver makes up the connection Ids, so the test takes them from the events.
        Dim sCaller As String = p.WaitFor("CONNECTION", "Update", "Device=201", "State=DIALTONE").Value("Connection")
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=RINGBACK", "Connection=" & sCaller, "CalledTel=202", "CalledName=Bob")
        Dim sCalled As String = p.WaitFor("CONNECTION", "Update", "Device=202", "State=RINGING", "CallerTel=201", "CallerName=Alice").Value("Connection")
        p.Command("Command=Answer", "Device=202", "Connection=" & sCalled)
        p.WaitFor("CONNECTION", "Update", "Device=202", "State=CONNECTED", "Connection=" & sCalled)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED", "Connection=" & sCaller, "Reason=Answered", "ReasonDevice=202")

        ' The held leg's Id is the caller's Id up to and including its first "-", followed by
        ' "H201"; for a caller Id such as "17-201" it would be "17-H201".
        Dim sHeld As String = Left(sCaller, InStr(sCaller, "-")) & "H201"
        p.Command("Command=Hold", "Device=201", "Connection=" & sCaller)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=HELD", "Connection=" & sHeld)
        p.Command("Command=Unhold", "Device=201", "Connection=" & sHeld)
        ' Unhold removes the caller's connection and adds it again with PreviousConnection naming
        ' the held leg.
        p.WaitFor("CONNECTION", "Remove", "Device=201", "Connection=" & sCaller)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED", "Connection=" & sCaller, "PreviousConnection=" & sHeld)

        Assert.True(p.Command("Command=SetupTransfer", "Device=201", "Connection=" & sCaller, "Destination=203").Pending)
        ' SetupTransfer puts the original call on the held Id in state HeldXfer, while the
        ' caller's Id becomes the consultation call to 203.
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=HeldXfer", "Connection=" & sHeld)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=RINGBACK", "Connection=" & sCaller, "CalledTel=203")
        Dim sConsulted As String = p.WaitFor("CONNECTION", "Update", "Device=203", "State=RINGING", "CallerTel=201").Value("Connection")
        p.Command("Command=Answer", "Device=203", "Connection=" & sConsulted)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED", "Connection=" & sCaller)
        p.Command("Command=TransferComplete", "Device=201", "Connection=" & sCaller)
        ' Completing the transfer removes both of 201's legs; 202 and 203 then show each other as
        ' RemoteTel.
        p.WaitFor("CONNECTION", "Remove", "Device=201", "Connection=" & sCaller)
        p.WaitFor("CONNECTION", "Remove", "Device=201", "Connection=" & sHeld)
        p.WaitFor("CONNECTION", "Update", "Device=202", "State=CONNECTED", "Connection=" & sCalled, "RemoteTel=203")
        p.WaitFor("CONNECTION", "Update", "Device=203", "State=CONNECTED", "Connection=" & sConsulted, "RemoteTel=202")

        p.Command("Command=Hangup", "Device=203", "Connection=" & sConsulted)
        ' Hanging up at 203 also removes 202's side of the call.
        p.WaitFor("CONNECTION", "Remove", "Device=203", "Connection=" & sConsulted)
        p.WaitFor("CONNECTION", "Remove", "Device=202", "Connection=" & sCalled)
        p.Equipment.Disconnect()
    End Sub

    <Fact> Public Sub BlindTransferCompletesOnItsConsultation()
        Dim p As EquipmentProbe = Monitored("201", "202", "203")
        p.Command("Command=MakeCall", "Device=201", "Destination=202")
        Dim sCaller As String = p.WaitFor("CONNECTION", "Update", "Device=201", "State=DIALTONE").Value("Connection")
        Dim sCalled As String = p.WaitFor("CONNECTION", "Update", "Device=202", "State=RINGING", "CallerTel=201").Value("Connection")
        p.Command("Command=Answer", "Device=202", "Connection=" & sCalled)
        p.WaitFor("CONNECTION", "Update", "Device=202", "State=CONNECTED", "Connection=" & sCalled)
        ' Completed on its consultation call: 203 rings from 201, 202 leaves, and 201's hang-up ends it.
        Assert.True(p.Command("Command=TransferBlind", "Device=202", "Connection=" & sCalled, "Destination=203").Pending)
        ' 203 rings with 201 as its caller and Cause TransferInvoked.
        Dim sTarget As String = p.WaitFor("CONNECTION", "Update", "Device=203", "State=RINGING", "CallerTel=201", "Cause=TransferInvoked").Value("Connection")
        p.WaitFor("CONNECTION", "Remove", "Device=202", "Connection=" & sCalled)
        p.Command("Command=Hangup", "Device=201", "Connection=" & sCaller)
        p.WaitFor("CONNECTION", "Remove", "Device=203", "Connection=" & sTarget)
        p.Equipment.Disconnect()
    End Sub

    ''' <summary>An agent command as the host sends it.</summary>
    Private Shared Function Agent(p As EquipmentProbe, ParamArray a() As String) As dbResult
        Dim x As New dbPacket("Packet")
        For Each s As String In a
            ' Each argument is split at its first "=", so a value may itself contain "=".
            x.Value(Left(s, InStr(s, "=") - 1)) = Mid(s, InStr(s, "=") + 1)
        Next
        Return p.Equipment.AgentCommand(x)
    End Function

    <Fact> Public Sub AgentLogsInTurnsBusyAndLogsOut()
        Dim p As EquipmentProbe = Monitored("201")
        ' 203 is not monitored here, and the login for it gives NOENTITY.
        Assert.Equal("NOENTITY", Agent(p, "Command=AgentLogin", "Device=203", "Agent=3001").ErrorCode)
        Assert.True(Agent(p, "Command=AgentLogin", "Device=201", "Agent=3001").Success)
        p.WaitFor("DEVICE", "AgentLogin", "Device=201", "Agent=3001")
        Assert.True(Agent(p, "Command=AgentState", "Device=201", "AgentState=Busy").Success)
        ' The new state is reported for the agent, 3001, not for the device, and in upper case.
        p.WaitFor("DEVICE", "Update", "Device=3001", "AgentState=BUSY")
        Assert.True(Agent(p, "Command=AgentLogout", "Device=201").Success)
        p.WaitFor("DEVICE", "AgentLogout", "Device=201", "Agent=3001")
        Dim Refused As dbResult = Agent(p, "Command=AgentLogout", "Device=201")
        ' A second logout, with no agent logged in any more, is refused with UNDERLYING.
        Assert.Equal("UNDERLYING", Refused.ErrorCode)
        p.Equipment.Disconnect()
    End Sub
End Class
