Imports Xunit

''' <summary>
''' 017 over the stand-in tapi32.dll (stubs/Tapi): lines 201-204 of a provider named Samsung.
''' </summary>
Public Class TapiTests
    ''' <summary>
    ''' Built once for the class, so every test shares one connected driver and its packets.
    ''' </summary>
    Private Shared ReadOnly Probe As TapiProbe = Connected()

    Private Shared Function Connected() As TapiProbe
        ' The provider name is set before the driver loads, and the driver takes its PBX flavour
        ' from it; the first test checks for the resulting "PBX: Samsung".
        Environment.SetEnvironmentVariable("TAPI_STANDIN_PROVIDER", "Samsung OfficeServ TSP")
        Dim p As New TapiProbe("Tapi", "201=Anna Berg,202=Ben Cole,203,204", "PbxType=Tapi")
        Assert.True(p.Equipment.Connect().Pending)
        p.WaitFor("EQUIPMENT", "Update", "Values\State=CONNECTED")
        Return p
    End Function

    <Fact> Public Sub ConnectScansTheLinesAndPicksTheFlavourFromTheProvider()
        ' This Information event was raised during Connect, before Connected returned. WaitFor
        ' still finds it, because unmatched packets stay in the probe.
        Probe.WaitFor("EQUIPMENT", "Information", "Values\Text=PBX: Samsung")
    End Sub

    <Fact> Public Sub DirectoryListsTheLines()
        ' This driver returns the directory in the result itself; it is not Pending, so no event
        ' is awaited.
        Dim r As dbResult = Probe.Equipment.GetDirectory()
        Dim Exts As List(Of dbPacket) = r.Packet.SubPacket("Extensions").SubPackets.Cast(Of dbPacket).ToList
        Assert.Equal({"201", "202", "203", "204"}, Exts.Select(Function(e) e.Value("ShortName")).ToArray)
        Assert.Equal("Anna Berg", Exts(0).Value("Name"))
    End Sub

    <Fact> Public Sub CallIsMadeAnsweredHeldTransferredAndCleared()
        For Each s As String In {"201", "202", "203"}
            Probe.Equipment.Monitor(s, "DE", "")
            Probe.WaitFor("DEVICE", "Update", "Device=" & s, "State=ONLINE")
        Next
        Assert.True(Probe.Command("Command=MakeCall", "Device=201", "Destination=202").Success)
        ' 201's id is not taken from RINGBACK here but from its later CONNECTED update, and that
        ' id is the one used for Hold, Unhold and the transfer.
        Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=RINGBACK", "CalledTel=202")
        Dim sRing As String = Probe.WaitFor("CONNECTION", "Update", "Device=202", "State=RINGING", "CallerTel=201").Value("Connection")
        Probe.Command("Command=Answer", "Device=202", "Connection=" & sRing)
        Dim sCall As String = Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED").Value("Connection")
        Probe.WaitFor("CONNECTION", "Update", "Device=202", "State=CONNECTED")
        Probe.Command("Command=Hold", "Device=201", "Connection=" & sCall)
        Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=HELD")
        Probe.Command("Command=Unhold", "Device=201", "Connection=" & sCall)
        Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED")
        ' 201 sends Ben on to 203: 201's call ends and 203 rings with Ben calling.
        Probe.Command("Command=TransferBlind", "Device=201", "Connection=" & sCall, "Destination=203")
        Probe.WaitFor("CONNECTION", "Remove", "Device=201", "Connection=" & sCall)
        ' CallerTel=202 shows that the transferred call reaches 203 as coming from Ben on 202, not
        ' from 201.
        Dim s203 As String = Probe.WaitFor("CONNECTION", "Update", "Device=203", "State=RINGING", "CallerTel=202").Value("Connection")
        Probe.Command("Command=Hangup", "Device=203", "Connection=" & s203)
        ' 203's removal is matched by device alone; s203 is not required to match.
        Probe.WaitFor("CONNECTION", "Remove", "Device=203")
        Probe.WaitFor("CONNECTION", "Remove", "Device=202", "Connection=" & sRing)
    End Sub

    <Fact> Public Sub ForwardIsSetOnTheLineAndReadBack()
        Probe.Equipment.Monitor("204", "DE", "")
        Probe.WaitFor("DEVICE", "Update", "Device=204", "State=ONLINE")
        Assert.True(Probe.Feature("Feature=Forward", "Device=204", "State=203").Success)
        ' The line is read back rather than reported by the feature: after 200 ms a snapshot is
        ' requested, and its device update must show both the forward destination and DND off.
        Threading.Thread.Sleep(200)
        Probe.Equipment.Snapshot("204")
        Probe.WaitFor("DEVICE", "Update", "Device=204", "ForwardState=203", "DndState=OFF")
        Assert.True(Probe.Feature("Feature=Forward", "Device=204", "State=OFF").Success)
        ' A second snapshot must show forwarding off again.
        Probe.Equipment.Snapshot("204")
        Probe.WaitFor("DEVICE", "Update", "Device=204", "ForwardState=OFF")
    End Sub

    <Fact> Public Sub CallTextIsReadNarrowOrWideUpToItsNul()
        ' The first string is read as narrow text and stops at its NUL, giving 201. The second has
        ' a NUL after each character and is read as wide text; its double NUL ends it, giving
        ' Anna.
        Assert.Equal("201", torviniaTapi.TapiCommon.getCallText("x201" & vbNullChar & "Anna", 2, 8))
        Assert.Equal("Anna", torviniaTapi.TapiCommon.getCallText("A" & vbNullChar & "n" & vbNullChar & "n" & vbNullChar & "a" & vbNullChar & vbNullChar & vbNullChar, 1, 10))
    End Sub
End Class
