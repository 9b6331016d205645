''' <summary>018_torviniaSolvimex against the stand-in switch (solvimex dialect), job by job.</summary>
<Collection("Switch")>
Public Class SolvimexTests
    Friend Shared Function Start(ByVal iPort As Integer) As Driver
        ' Password=public is the same string the Driver gives its SNMP agent as the community.
        Dim d As New Driver(New torviniaSolvimex.Equipment, "solvimex", iPort, "Port=" & iPort & ",Password=public,ClearDelay=0")
        d.Eq.Connect()
        Return d
    End Function

    <Fact> Public Sub ConnectsReadsTheModelAndReconnects()
        Using d As Driver = Start(21320)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            ' WaitFor searches Seen before waiting, so the model's Information event is found even
            ' if it arrived before CONNECTED was taken.
            Assert.True(d.WaitFor("EQUIPMENT", "Information", Function(p) p.Value("Values\Text") = "Model: IPedge") IsNot Nothing, d.Dump())
            d.Pbx.Stop()
            Assert.True(d.State("DISCONNECTED") IsNot Nothing, d.Dump())
            d.Pbx.Start(Driver.Ip, d.Port)
            d.Eq.Disconnect()
            ' As in the Siemens test, the earlier CONNECTED was removed from Seen when taken, so
            ' only a new one after reconnecting satisfies this.
            d.Eq.Connect()
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
        End Using
    End Sub

    <Fact> Public Sub DirectoryComesFromTheSnmpWalk()
        Using d As Driver = Start(21321)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            d.Eq.GetDirectory()
            Dim p As dbPacket = d.WaitFor("EQUIPMENT", "Directory", Function(x) True)
            Assert.True(p IsNot Nothing, d.Dump())
            ' Only the extension names and their order are checked here; no trunk count is
            ' asserted for this dialect.
            Dim exts = p.SubPacket("Extensions").SubPackets.Cast(Of dbPacket).Select(Function(x) x.Value("ShortName") & "=" & x.Value("Name")).ToArray()
            Assert.Equal({"201=Alan Carter", "202=Beth Morgan", "203=Colin Hayes"}, exts)
        End Using
    End Sub

    <Fact> Public Sub CallIsMadeAnsweredHeldTransferredAndCleared()
        Using d As Driver = Start(21322)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            MakeAnswerHoldTransferClear(d)
        End Using
    End Sub

    <Fact> Public Sub DndAndForwardShowOnTheDevice()
        Using d As Driver = Start(21323)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            DndAndForward(d)
        End Using
    End Sub
End Class
