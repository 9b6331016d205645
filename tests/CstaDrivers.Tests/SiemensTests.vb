''' <summary>009_torviniaSiemens against the stand-in switch (siemens dialect), job by job.</summary>
<Collection("Switch")>
Public Class SiemensTests
    Friend Shared Function Start(ByVal iPort As Integer) As Driver
        ' FirstTrunk and LastTrunk give the trunk range 7801 to 7802, both ends included, which is
        ' why the directory test expects exactly two trunks.
        Dim d As New Driver(New torviniaSiemens.Equipment, "siemens", iPort, "CstaPort=" & iPort & ",FirstTrunk=7801,LastTrunk=7802")
        d.Eq.Connect()
        Return d
    End Function

    <Fact> Public Sub ConnectsAndReconnects()
        Using d As Driver = Start(21310)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            d.Pbx.Stop()
            Assert.True(d.State("DISCONNECTED") IsNot Nothing, d.Dump())
            ' The switch restarts on the same address and port; the driver is then disconnected
            ' and connected again to open a new link.
            d.Pbx.Start(Driver.Ip, d.Port)
            d.Eq.Disconnect()
            d.Eq.Connect()
            ' WaitFor removes the event it returns from Seen, so this needs a fresh CONNECTED
            ' update and cannot reuse the first one.
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
        End Using
    End Sub

    <Fact> Public Sub DirectoryComesFromTheSnmpWalk()
        Using d As Driver = Start(21311)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            ' The directory is not a return value: it arrives later as an EQUIPMENT Directory
            ' event.
            d.Eq.GetDirectory()
            Dim p As dbPacket = d.WaitFor("EQUIPMENT", "Directory", Function(x) True)
            Assert.True(p IsNot Nothing, d.Dump())
            Dim exts = p.SubPacket("Extensions").SubPackets.Cast(Of dbPacket).Select(Function(x) x.Value("ShortName") & "=" & x.Value("Name")).ToArray()
            Assert.Equal({"201=Alan Carter", "202=Beth Morgan", "203=Colin Hayes"}, exts)
            Assert.Equal(2, p.SubPacket("Trunks").SubPackets.Count)
        End Using
    End Sub

    <Fact> Public Sub CallIsMadeAnsweredHeldTransferredAndCleared()
        Using d As Driver = Start(21312)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            MakeAnswerHoldTransferClear(d)
        End Using
    End Sub

    <Fact> Public Sub DndAndForwardShowOnTheDevice()
        Using d As Driver = Start(21313)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            DndAndForward(d)
        End Using
    End Sub
End Class
