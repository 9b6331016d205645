''' <summary>The call every CSTA driver carries against the stand-in switch, and its feature commands.</summary>
Friend Module CallFlow
    ''' <summary>201 calls 202, which answers; 201 holds and retrieves, then consults 203 and transfers; 203 clears.</summary>
    Public Sub MakeAnswerHoldTransferClear(ByVal d As Driver)
        ' As the host does: every device asked for at once, the answers awaited after.
        For Each s As String In {"201", "202", "203"}
            d.Eq.Monitor(s, "DE", "")
        Next
        For Each s As String In {"201", "202", "203"}
            Assert.True(d.Monitored(s) IsNot Nothing, d.Dump())
        Next
        ' A driver that has no snapshot says so (024's Intelbras variant).
        If d.Eq.Snapshot("201").ErrorCode <> "COMMANDNOTSUPPORTED" Then Assert.True(d.Device("201", "State", "ONHOOK") IsNot Nothing, d.Dump())

        d.Command("Command=MakeCall,Device=201,Destination=202")
        Dim a As String = d.Leg("201", "RINGBACK"), b As String = d.Leg("202", "RINGING")
        Assert.True(a IsNot Nothing And b IsNot Nothing, d.Dump())
        d.Command("Command=Answer,Device=202,Connection=" & b)
        Assert.True(d.Leg("202", "CONNECTED") = b, d.Dump())
        Assert.True(d.Leg("201", "CONNECTED") = a, d.Dump())
        d.Command("Command=Hold,Device=201,Connection=" & a)
        Assert.True(d.Leg("201", "HELD") = a, d.Dump())
        d.Command("Command=Unhold,Device=201,Connection=" & a)
        Assert.True(d.Leg("201", "CONNECTED") = a, d.Dump())

        d.Command("Command=SetupTransfer,Device=201,Connection=" & a & ",Destination=203")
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
    End Sub

    Public Sub DndAndForward(ByVal d As Driver)
        d.Eq.Monitor("202", "DE", "")
        Assert.True(d.Monitored("202") IsNot Nothing, d.Dump())
        d.Eq.FeatureCommand(New dbPacket("Packet", "Feature=DND,Device=202,State=ON"))
        Assert.True(d.Device("202", "DndState", "ON") IsNot Nothing, d.Dump())
        d.Eq.FeatureCommand(New dbPacket("Packet", "Feature=Forward,Device=202,State=203"))
        Assert.True(d.Device("202", "ForwardState", "203") IsNot Nothing, d.Dump())
    End Sub
End Module

''' <summary>The conference of each CSTA dialect that has one, through the driver as the host holds it.</summary>
<Collection("Switch")>
Public Class ConferenceTests
    ''' <summary>201 calls 202, consults 203 and conferences it in: each party shows one connection CONFERENCED (the
    ''' consultation's go), which clears when the party hangs up or is left alone.</summary>
    <Theory, InlineData("siemens", 21314), InlineData("solvimex", 21324), InlineData("csta2", 21337)>
    Public Sub EachPartyIsConferencedThenCleared(ByVal sDialect As String, ByVal iPort As Integer)
        Using d As Driver = If(sDialect = "siemens", SiemensTests.Start(iPort), If(sDialect = "solvimex", SolvimexTests.Start(iPort), ScmeAndCsta2Tests.Csta2(iPort)))
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            For Each s As String In {"201", "202", "203"}
                d.Eq.Monitor(s, "DE", "")
                Assert.True(d.Monitored(s) IsNot Nothing, d.Dump())
            Next
            d.Command("Command=MakeCall,Device=201,Destination=202")
            Dim a As String = d.Leg("201", "RINGBACK"), b As String = d.Leg("202", "RINGING")
            d.Command("Command=Answer,Device=202,Connection=" & b)
            Assert.True(d.Leg("201", "CONNECTED") = a, d.Dump())
            d.Command("Command=SetupTransfer,Device=201,Connection=" & a & ",Destination=203")
            Dim c As String = d.Leg("203", "RINGING")
            d.Command("Command=Answer,Device=203,Connection=" & c)
            Dim a2 As String = d.Leg("201", "CONNECTED")
            d.Command("Command=ConferenceComplete,Device=201,Connection=" & a & ",Consultation=" & a2)
            Dim legs() As String = {"201", "202", "203"}.Select(Function(s) d.Leg(s, "CONFERENCED")).ToArray()
            Assert.True(legs.All(Function(s) s IsNot Nothing), d.Dump())
            ' 203 leaves: 201 and 202 stay in the conference until 202 hangs up too.
            d.Command("Command=Hangup,Device=203,Connection=" & legs(2))
            Assert.True(d.WaitFor("CONNECTION", "Remove", Function(x) x.Value("Connection") = legs(2)) IsNot Nothing, d.Dump())
            Assert.False(d.Seen.Any(Function(x) x.Value("Event") = "Remove" AndAlso legs.Contains(CStr(x.Value("Connection")))), d.Dump())
            d.Command("Command=Hangup,Device=202,Connection=" & legs(1))
            For Each s As String In {legs(0), legs(1), a2, c}
                Assert.True(d.WaitFor("CONNECTION", "Remove", Function(x) x.Value("Connection") = s) IsNot Nothing, s & vbLf & d.Dump())
            Next
        End Using
    End Sub
End Class
