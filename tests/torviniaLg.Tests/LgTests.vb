Imports Xunit

''' <summary>
''' 032 over the stand-in TAPI provider (stubs/Tapi) with lines 201-203.
''' </summary>
Public Class LgTests
    ''' <summary>
    ''' Probe is built once, on the first use of the class, so every test here shares one connected
    ''' driver and its event queue; packets a test does not match stay in the probe for later waits,
    ''' including those of other tests.
    ''' </summary>
    Private Shared ReadOnly Probe As TapiProbe = Connected()

    Private Shared Function Connected() As TapiProbe
        ' Before it loads torviniaLg.dll, TapiProbe puts these lines in the environment, so the
        ' provider offers 201-203 with these names; the remaining strings become the Config packet
        ' handed to Initialize.
        Dim p As New TapiProbe("Lg", "201=Anna Berg,202=Ben Cole,203=Cleo Dunn", "Ip=127.0.0.1", "PbxFullType=LG IPECS")
        ' Connect only answers Pending; the connection is confirmed later by the CONNECTED update
        ' awaited next, so no test sends commands before the driver is up.
        Assert.True(p.Equipment.Connect().Pending)
        p.WaitFor("EQUIPMENT", "Update", "Values\State=CONNECTED")
        Return p
    End Function

    <Fact> Public Sub DirectoryListsTheProviderLines()
        Dim r As dbResult = Probe.Equipment.GetDirectory()
        ' Either answer is accepted: the directory packet straight from GetDirectory, or, when the
        ' result is Pending, the Directory event that follows.
        Dim Dir As dbPacket = If(r.Pending, Probe.WaitFor("EQUIPMENT", "Directory"), r.Packet)
        Assert.Equal({"201", "202", "203"}, Dir.SubPacket("Extensions").SubPackets.Cast(Of dbPacket).Select(Function(e) e.Value("ShortName")).ToArray)
    End Sub

    <Fact> Public Sub CallIsMadeAnsweredHeldAndCleared()
        For Each s As String In {"201", "202"}
            ' Each line is monitored, and its ONLINE update is awaited before the next one, so
            ' that connection events for both ends of the call are raised.
            Probe.Equipment.Monitor(s, "DE", "")
            Probe.WaitFor("DEVICE", "Update", "Device=" & s, "State=ONLINE")
        Next
        Assert.True(Probe.Command("Command=MakeCall", "Device=201", "Destination=202").Success)
        ' Connection ids are issued by the driver, so they are read from the first update of each
        ' side and reused in every later command and wait.
        Dim sCall As String = Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=RINGBACK").Value("Connection")
        Dim sRing As String = Probe.WaitFor("CONNECTION", "Update", "Device=202", "State=RINGING", "CallerTel=201").Value("Connection")
        Probe.Command("Command=Answer", "Device=202", "Connection=" & sRing)
        Probe.WaitFor("CONNECTION", "Update", "Device=202", "State=CONNECTED")
        ' Matching on sCall checks that 201 keeps the same connection id from RINGBACK through to
        ' CONNECTED.
        Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED", "Connection=" & sCall)
        Probe.Command("Command=Hold", "Device=201", "Connection=" & sCall)
        Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=HELD")
        Probe.Command("Command=Unhold", "Device=201", "Connection=" & sCall)
        Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED")
        ' A blind transfer ends 201's part, so its connection is removed, while 202's connection,
        ' sRing, stays until 202 hangs up below.
        Probe.Command("Command=TransferBlind", "Device=201", "Connection=" & sCall, "Destination=203")
        Probe.WaitFor("CONNECTION", "Remove", "Device=201", "Connection=" & sCall)
        Probe.Command("Command=Hangup", "Device=202", "Connection=" & sRing)
        Probe.WaitFor("CONNECTION", "Remove", "Device=202", "Connection=" & sRing)
    End Sub

    <Fact> Public Sub DndAndForwardAreSetOnTheLine()
        Probe.Equipment.Monitor("203", "DE", "")
        Probe.WaitFor("DEVICE", "Update", "Device=203", "State=ONLINE")
        ' The feature result must succeed, and the device update must then show the new state;
        ' Forward takes a destination (201) as its state, and OFF clears it.
        Assert.True(Probe.Feature("Feature=DND", "Device=203", "State=ON").Success)
        Probe.WaitFor("DEVICE", "Update", "Device=203", "DndState=ON")
        Assert.True(Probe.Feature("Feature=Forward", "Device=203", "State=201").Success)
        Probe.WaitFor("DEVICE", "Update", "Device=203", "ForwardState=201")
        Assert.True(Probe.Feature("Feature=Forward", "Device=203", "State=OFF").Success)
        Probe.WaitFor("DEVICE", "Update", "Device=203", "ForwardState=OFF")
    End Sub
End Class
