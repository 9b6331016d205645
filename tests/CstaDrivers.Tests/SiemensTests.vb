''' <summary>009_torviniaSiemens against the stand-in switch (siemens dialect), job by job.</summary>
Public Class SiemensTests
    Private Function Start(ByVal iPort As Integer) As Driver
        Dim d As New Driver(New torviniaSiemens.Equipment, "siemens", iPort, "CstaPort=" & iPort & ",FirstTrunk=7801,LastTrunk=7802")
        d.Eq.Connect()
        Return d
    End Function

    <Fact> Public Sub ConnectsAndReconnects()
        Using d As Driver = Start(21310)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            d.Pbx.Stop()
            Assert.True(d.State("DISCONNECTED") IsNot Nothing, d.Dump())
            d.Pbx.Start(Driver.Ip, d.Port)
            d.Eq.Disconnect()
            d.Eq.Connect()
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
        End Using
    End Sub

    <Fact> Public Sub DirectoryComesFromTheSnmpWalk()
        Using d As Driver = Start(21311)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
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
            For Each s As String In {"201", "202", "203"}
                d.Eq.Monitor(s, "DE", "")
                Assert.True(d.Device(s, "State", "ONLINE") IsNot Nothing, d.Dump())
            Next
            d.Eq.Snapshot("201")
            Assert.True(d.Device("201", "State", "ONHOOK") IsNot Nothing, d.Dump())

            d.Command("Command=MakeCall,Device=201,Destination=202")
            Dim a As String = d.Leg("201", "RINGBACK"), b As String = d.Leg("202", "RINGING")
            Assert.True(a IsNot Nothing, d.Dump())
            Assert.True(b IsNot Nothing, d.Dump())
            d.Command("Command=Answer,Device=202,Connection=" & b)
            Assert.True(d.Leg("202", "CONNECTED") = b, d.Dump())
            Assert.True(d.Leg("201", "CONNECTED") = a, d.Dump())
            d.Command("Command=Hold,Device=201,Connection=" & a)
            Assert.True(d.Leg("201", "HELD") = a, d.Dump())
            d.Command("Command=Unhold,Device=201,Connection=" & a)
            Assert.True(d.Leg("201", "CONNECTED") = a, d.Dump())

            d.Command("Command=SetupTransfer,Device=201,Connection=" & a & ",Destination=203")
            Assert.True(d.Leg("201", "HELDXFER") = a, d.Dump())
            Dim c As String = d.Leg("203", "RINGING")
            d.Command("Command=Answer,Device=203,Connection=" & c)
            Dim a2 As String = d.Leg("201", "CONNECTED")
            Assert.True(d.Leg("203", "CONNECTED") = c, d.Dump())
            d.Command("Command=TransferComplete,Device=201,Connection=" & a & ",Consultation=" & a2)
            Dim c2 As String = d.Leg("203", "CONNECTED")
            Assert.True(c2 IsNot Nothing, d.Dump())
            d.Command("Command=Hangup,Device=203,Connection=" & c2)
            Assert.True(d.Leg("203", "CLEARED") IsNot Nothing, d.Dump())
            Assert.True(d.Leg("202", "CLEARED") IsNot Nothing, d.Dump())
        End Using
    End Sub

    <Fact> Public Sub DndAndForwardShowOnTheDevice()
        Using d As Driver = Start(21313)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            d.Eq.Monitor("202", "DE", "")
            Assert.True(d.Device("202", "State", "ONLINE") IsNot Nothing, d.Dump())
            d.Eq.FeatureCommand(New dbPacket("Packet", "Feature=DND,Device=202,State=ON"))
            Assert.True(d.Device("202", "DndState", "ON") IsNot Nothing, d.Dump())
            d.Eq.FeatureCommand(New dbPacket("Packet", "Feature=Forward,Device=202,State=203"))
            Assert.True(d.Device("202", "ForwardState", "203") IsNot Nothing, d.Dump())
        End Using
    End Sub
End Class
