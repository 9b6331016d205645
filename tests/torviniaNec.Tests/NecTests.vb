Imports Xunit

''' <summary>
''' 030 over the stand-in TAPI provider (stubs/Tapi) with lines 201-203, and the stand-in web
''' interface (stubs/NecWeb) for the names.
''' </summary>
Public Class NecTests
    ''' <summary>
    ''' Built once for the class, so all the tests share one connected driver, and unmatched packets
    ''' carry over from one wait to the next.
    ''' </summary>
    Private Shared ReadOnly Probe As TapiProbe = Connected()

    Private Shared Function Connected() As TapiProbe
        ' The same line list is put in the environment before the web interface on port 21531 is
        ' created; TapiProbe sets it again when it loads the driver.
        Environment.SetEnvironmentVariable("TAPI_STANDIN_LINES", "201=Anna Berg,202=Ben Cole,203=Cleo Dunn")
        Dim Web As New NecWeb.NecWeb(21531)
        ' HttpPort points the driver at the web interface created just above, on the same port.
        Dim p As New TapiProbe("Nec", "201=Anna Berg,202=Ben Cole,203=Cleo Dunn", "IP=127.0.0.1", "HttpPort=21531", "PbxFullType=NEC XN120")
        Assert.True(p.Equipment.Connect().Pending)
        ' The driver reports the lines it found, in order, in an Information event, which comes
        ' before its CONNECTED update.
        p.WaitFor("EQUIPMENT", "Information", "Values\Text=Devices found: 201, 202, 203")
        p.WaitFor("EQUIPMENT", "Update", "Values\State=CONNECTED")
        Return p
    End Function

    <Fact> Public Sub DirectoryComesFromTheLinesWithTheWebNames()
        Assert.True(Probe.Equipment.GetDirectory().Pending)
        Dim Dir As dbPacket = Probe.WaitFor("EQUIPMENT", "Directory")
        Dim Exts As List(Of dbPacket) = Dir.SubPacket("Extensions").SubPackets.Cast(Of dbPacket).ToList
        Assert.Equal({"201", "202", "203"}, Exts.Select(Function(e) e.Value("ShortName")).ToArray)
        Assert.Equal("Ben Cole", Exts(1).Value("Name"))
    End Sub

    <Fact> Public Sub CallIsMadeAnsweredHeldTransferredAndCleared()
        For Each s As String In {"201", "202", "203"}
            Probe.Equipment.Monitor(s, "DE", "")
            ' This driver reports an idle monitored line as ONHOOK rather than ONLINE.
            Probe.WaitFor("DEVICE", "Update", "Device=" & s, "State=ONHOOK")
        Next
        Assert.True(Probe.Command("Command=MakeCall", "Device=201", "Destination=202").Success)
        ' The caller's id is taken from its RINGBACK update and the callee's from its RINGING
        ' update; both are needed for the Answer, Hold and Transfer commands below.
        Dim sCall As String = Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=RINGBACK", "CalledTel=202").Value("Connection")
        Dim sRing As String = Probe.WaitFor("CONNECTION", "Update", "Device=202", "State=RINGING", "CallerTel=201").Value("Connection")
        Probe.Command("Command=Answer", "Device=202", "Connection=" & sRing)
        Probe.WaitFor("CONNECTION", "Update", "Device=202", "State=CONNECTED")
        Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED", "Connection=" & sCall)
        Probe.Command("Command=Hold", "Device=201", "Connection=" & sCall)
        Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=HELD")
        Probe.Command("Command=Unhold", "Device=201", "Connection=" & sCall)
        Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED")
        ' Consultation from 201 to 203, then the transfer joins Ben and Cleo.
        Probe.Command("Command=SetupTransfer", "Device=201", "Connection=" & sCall)
        ' SetupTransfer parks the original call as HELDXFER and opens a second connection on 201
        ' in DIALTONE; that new id, sConsult, is the one dialled and then named as the
        ' Consultation.
        Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=HELDXFER")
        Dim sConsult As String = Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=DIALTONE").Value("Connection")
        Probe.Command("Command=Dial", "Device=201", "Connection=" & sConsult, "Destination=203")
        Dim s203 As String = Probe.WaitFor("CONNECTION", "Update", "Device=203", "State=RINGING").Value("Connection")
        Probe.Command("Command=Answer", "Device=203", "Connection=" & s203)
        Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED", "Connection=" & sConsult)
        ' TransferComplete names both of 201's connections: the held call and the consultation.
        ' Both are removed, leaving 202 and 203 on the call.
        Probe.Command("Command=TransferComplete", "Device=201", "Connection=" & sCall, "Consultation=" & sConsult)
        Probe.WaitFor("CONNECTION", "Remove", "Device=201", "Connection=" & sCall)
        Probe.WaitFor("CONNECTION", "Remove", "Device=201", "Connection=" & sConsult)
        Probe.Command("Command=Hangup", "Device=203", "Connection=" & s203)
        ' 203's removal is matched by device alone, so it does not depend on its id.
        Probe.WaitFor("CONNECTION", "Remove", "Device=203")
        ' 202's connection is removed only once 203 hangs up, which shows that the transferred
        ' call joined the two of them.
        Probe.WaitFor("CONNECTION", "Remove", "Device=202", "Connection=" & sRing)
    End Sub

    <Fact> Public Sub AnsweredCallKeepsTheCallerName()
        For Each s As String In {"202", "203"}
            Probe.Equipment.Monitor(s, "DE", "")
            Probe.WaitFor("DEVICE", "Update", "Device=" & s, "State=ONHOOK")
        Next
        Assert.True(Probe.Command("Command=MakeCall", "Device=203", "Destination=202").Success)
        Dim sRing As String = Probe.WaitFor("CONNECTION", "Update", "Device=202", "State=RINGING", "CallerTel=203").Value("Connection")
        Probe.Command("Command=Answer", "Device=202", "Connection=" & sRing)
        Probe.WaitFor("CONNECTION", "Update", "Device=202", "State=CONNECTED", "Connection=" & sRing, "CallerName=Cleo Dunn")
        Probe.Command("Command=Hangup", "Device=202", "Connection=" & sRing)
        Probe.WaitFor("CONNECTION", "Remove", "Device=202", "Connection=" & sRing)
        ' The caller's id was never read, so its removal is matched by device only.
        Probe.WaitFor("CONNECTION", "Remove", "Device=203")
    End Sub

    <Fact> Public Sub DndAndForwardGoThroughLineForward()
        Probe.Equipment.Monitor("203", "DE", "")
        Probe.WaitFor("DEVICE", "Update", "Device=203", "State=ONHOOK")
        Assert.True(Probe.Feature("Feature=DND", "Device=203", "State=ON").Success)
        ' The feature result alone does not produce the awaited state. The test waits 300 ms, then
        ' asks for a snapshot of 203, and the device update that follows must show DndState ON.
        Threading.Thread.Sleep(300)
        Probe.Equipment.Snapshot("203")
        Probe.WaitFor("DEVICE", "Update", "Device=203", "DndState=ON")
        Assert.True(Probe.Feature("Feature=Forward", "Device=203", "State=201").Success)
        Threading.Thread.Sleep(300)
        ' Same pattern for forwarding: the snapshot after the pause must report the destination,
        ' 201, as ForwardState.
        Probe.Equipment.Snapshot("203")
        Probe.WaitFor("DEVICE", "Update", "Device=203", "ForwardState=201")
        ' Turning forwarding off is checked only through the command's Success; no update is
        ' awaited.
        Assert.True(Probe.Feature("Feature=Forward", "Device=203", "State=OFF").Success)
    End Sub

    <Fact> Public Sub CallIdsAreHandedOutInTurnAndMapToTheProviderHandles()
        ' Two ids taken in a row must lie in 10000-10999 and follow one another, wrapping at the
        ' top: if a is 10999, b must be 10000, otherwise b is a + 1.
        Dim a As Integer = torviniaNec.TapiCommon.GetNewCallId(), b As Integer = torviniaNec.TapiCommon.GetNewCallId()
        Assert.InRange(a, 10000, 10999)
        Assert.Equal(If(a = 10999, 10000, a + 1), b)
        ' iCallIds is indexed by the id minus 10000. After slot b - 10000 is set to 77,
        ' GetCallHandle(b) must return 77, while a value outside the range, such as 5, must come
        ' back unchanged.
        torviniaNec.TapiCommon.iCallIds(b - 10000) = 77
        Assert.Equal(77, torviniaNec.TapiCommon.GetCallHandle(b))
        Assert.Equal(5, torviniaNec.TapiCommon.GetCallHandle(5))
    End Sub
End Class
