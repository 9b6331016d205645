''' <summary>040_dorvaRoSCME and 024_torvaDex (the Intelbras variant, with its ACSE log-on) against the stand-in switch.</summary>
<Collection("Switch")>
Public Class ScmeAndCsta2Tests
    ''' <summary>
    ''' Connect is called only after the Driver constructor has hooked EquipmentEvent and run
    ''' Initialize, so every event the log-on raises, CONNECTED included, lands in the Driver's
    ''' queue.
    ''' </summary>
    Private Shared Function Scme(ByVal iPort As Integer) As Driver
        Dim d As New Driver(New dorvaRoSCME.Equipment, "scme", iPort, "Port=" & iPort)
        d.Eq.Connect()
        Return d
    End Function

    Friend Shared Function Csta2(ByVal iPort As Integer) As Driver
        Dim d As New Driver(New torvaDex.Equipment, "csta2", iPort, "CstaPort=" & iPort & ",PbxFullType=Intelbras Impacta,User=cti,Password=secret")
        d.Pbx.Password = "secret"
        d.Eq.Connect()
        Return d
    End Function

    <Fact> Public Sub ScmeConnectsWhenTheLinkIsUpAndNotWhenItGoes()
        Using d As Driver = Scme(21330)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            d.Pbx.Stop()
            Assert.True(d.State("DISCONNECTED") IsNot Nothing, d.Dump())
        End Using
    End Sub

    <Fact> Public Sub ScmeCarriesACall()
        Using d As Driver = Scme(21331)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            MakeAnswerHoldTransferClear(d)
        End Using
    End Sub

    <Fact> Public Sub ScmeSetsDndAndForward()
        Using d As Driver = Scme(21332)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            DndAndForward(d)
        End Using
    End Sub

    <Fact> Public Sub Csta2LogsOnWithAcseAndNotesTheLinkGoing()
        Using d As Driver = Csta2(21333)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            d.Pbx.Stop()
            Assert.True(d.State("DISCONNECTED") IsNot Nothing, d.Dump())
        End Using
    End Sub

    <Fact> Public Sub Csta2CarriesACall()
        Using d As Driver = Csta2(21335)
            Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
            MakeAnswerHoldTransferClear(d)
        End Using
    End Sub

    <Fact> Public Sub Csta2OpenComReadsItsDirectoryFromTheWebPages()
        Using d As New Driver(New torvaDex.Equipment, "opencom", 21336, "CstaPort=21336,PbxFullType=Aastra OpenCom,User=cti,Password=secret")
            ' The web pages are served from the same switch object as the CSTA link, on the tests'
            ' loopback address at port 80, and started before Connect.
            Dim w As New CstaPbx.WebPages(d.Pbx.Switch)
            w.Start(Driver.Ip, 80)
            Try
                d.Eq.Connect()
                Assert.True(d.State("CONNECTED") IsNot Nothing, d.Dump())
                d.Eq.GetDirectory()
                ' A predicate that is always true takes the first Directory event, whether it was
                ' already in Seen or arrives within 10 seconds.
                Dim p As dbPacket = d.WaitFor("EQUIPMENT", "Directory", Function(x) True)
                Assert.True(p IsNot Nothing, d.Dump())
                ' Assert.Equal on arrays is order-sensitive, so the extensions must come back in
                ' the order the switch was built with.
                Dim exts = p.SubPacket("Extensions").SubPackets.Cast(Of dbPacket).Select(Function(x) x.Value("ShortName") & "=" & x.Value("Name")).ToArray()
                Assert.Equal({"201=Alan Carter", "202=Beth Morgan", "203=Colin Hayes"}, exts)
            Finally
                ' Stopped in Finally so port 80 is freed even when an assertion fails.
                w.Stop()
            End Try
        End Using
    End Sub
End Class
