Imports Xunit

''' <summary>
''' 012 against the stand-in TSAPI libraries (stubs/PbxApi): stations 201-203 and group 500, login
''' ctiuser/secret. One PBX per process, so the jobs run one after another in this class.
''' </summary>
Public Class AvayaTests
    ''' <summary>
    ''' Shared, since each test builds its own probe and disconnects it itself.
    ''' </summary>
    Private Shared Function Connected(Optional sPassword As String = "secret") As EquipmentProbe
        ' Server, user, password and ClearDelay=10 make up the probe's configuration. Only the
        ' password varies.
        Dim p As New EquipmentProbe(New torviniaAvaya.Equipment, "TsapiServer=AVSTANDIN", "TsapiUser=ctiuser", "TsapiPassword=" & sPassword, "ClearDelay=10")
        ' Connect answers Pending. The outcome arrives later as an EQUIPMENT update.
        Assert.True(p.Equipment.Connect().Pending)
        Return p
    End Function

    <Fact> Public Sub ConnectOpensTheStreamWithItsLoginAndReportsARefusedOne()
        Dim p As EquipmentProbe = Connected("wrong")
        ' A refused login gives an Information event with the library's error text, then
        ' DISCONNECTED.
        p.WaitFor("EQUIPMENT", "Information", "Values\Text=Error: Stream failed: login refused")
        p.WaitFor("EQUIPMENT", "Update", "Values\State=DISCONNECTED")
        ' A new probe with the right password must still connect after the refused one.
        p = Connected()
        p.WaitFor("EQUIPMENT", "Update", "Values\State=CONNECTED")
        p.Equipment.Disconnect()
    End Sub

    <Fact> Public Sub DirectoryAndMonitoring()
        Dim p As EquipmentProbe = Connected()
        p.WaitFor("EQUIPMENT", "Update", "Values\State=CONNECTED")
        p.Equipment.GetDirectory()
        Dim Dir As dbPacket = p.WaitFor("EQUIPMENT", "Directory")
        ' 500 is listed with the stations, and the order is asserted exactly.
        Assert.Equal({"201", "202", "203", "500"}, Dir.SubPacket("Extensions").SubPackets.Cast(Of dbPacket).Select(Function(e) e.Value("ShortName")).ToArray)
        p.Equipment.Monitor("201", "DE", "")
        p.Equipment.Monitor("202", "DE", "")
        ' 299 is not one of the stations. The three monitors are requested without waiting in
        ' between.
        p.Equipment.Monitor("299", "DE", "")
        p.WaitFor("DEVICE", "Update", "Device=201", "State=ONLINE")
        p.WaitFor("DEVICE", "Update", "Device=202", "Name=Bob")
        p.WaitFor("DEVICE", "Update", "Device=202", "State=ONLINE")
        ' The unknown device is reported MISSING through an event.
        p.WaitFor("DEVICE", "Update", "Device=299", "State=MISSING")
        p.Equipment.Disconnect()
    End Sub

    <Fact> Public Sub UnmonitorReportsTheDeviceOffline()
        Dim p As EquipmentProbe = Connected()
        p.Equipment.Monitor("203", "DE", "")
        p.WaitFor("DEVICE", "Update", "Device=203", "State=ONLINE")
        ' ONLINE is posted just before the driver records the monitor id.
        Threading.Thread.Sleep(300)
        ' Unmonitor answers Pending, and OFFLINE follows as an event.
        Assert.True(p.Equipment.Unmonitor("203", "").Pending)
        p.WaitFor("DEVICE", "Update", "Device=203", "State=OFFLINE")
        p.Equipment.Disconnect()
    End Sub

    <Fact> Public Sub CallIsMadeAnsweredHeldTransferredConferencedAndCleared()
        Dim p As EquipmentProbe = Connected()
        For Each s As String In {"201", "202", "203"}
            p.Equipment.Monitor(s, "DE", "")
            ' Each station's ONLINE is awaited before the next station is monitored.
            p.WaitFor("DEVICE", "Update", "Device=" & s, "State=ONLINE")
        Next
        p.Command("Command=MakeCall", "Device=201", "Destination=202")
        Dim Ring As dbPacket = p.WaitFor("CONNECTION", "Update", "Device=202", "State=RINGING", "CallerTel=201")
        ' Connection ids are device, dash, call id, so with call id 9 the caller's is "201-9".
        Dim sCall As String = Ring.Value("Call")
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=RINGBACK", "Connection=201-" & sCall)
        p.Command("Command=Answer", "Device=202", "Connection=202-" & sCall)
        p.WaitFor("CONNECTION", "Update", "Device=202", "State=CONNECTED")
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED")
        p.Command("Command=Hold", "Device=201", "Connection=201-" & sCall)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=HELD")
        p.Command("Command=Unhold", "Device=201", "Connection=201-" & sCall)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED")

        ' Consultation to 203, answered, then transferred: 202 and 203 stay on the consultation call.
        p.Command("Command=SetupTransfer", "Device=201", "Connection=201-" & sCall, "Destination=203")
        Dim sConsult As String = p.WaitFor("CONNECTION", "Update", "Device=203", "State=RINGING").Value("Call")
        p.Command("Command=Answer", "Device=203", "Connection=203-" & sConsult)
        p.WaitFor("CONNECTION", "Update", "Device=203", "State=CONNECTED")
        ' TransferComplete names 201's held original call and its consultation.
        p.Command("Command=TransferComplete", "Device=201", "Connection=201-" & sCall, "Consultation=201-" & sConsult)
        ' 201 loses both connections. 202 moves to the consultation call and names its old
        ' connection as PreviousConnection.
        p.WaitFor("CONNECTION", "Remove", "Device=201", "Connection=201-" & sCall)
        p.WaitFor("CONNECTION", "Remove", "Device=201", "Connection=201-" & sConsult)
        p.WaitFor("CONNECTION", "Update", "Device=202", "Connection=202-" & sConsult, "PreviousConnection=202-" & sCall)

        ' 202 brings 201 into the call as a third party.
        p.Command("Command=SetupTransfer", "Device=202", "Connection=202-" & sConsult, "Destination=201")
        Dim sThird As String = p.WaitFor("CONNECTION", "Update", "Device=201", "State=RINGING").Value("Call")
        p.Command("Command=Answer", "Device=201", "Connection=201-" & sThird)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED", "Connection=201-" & sThird)
        ' Unlike the transfer, ConferenceComplete keeps all three on sThird, the call 202 set up
        ' to 201.
        p.Command("Command=ConferenceComplete", "Device=202", "Connection=202-" & sConsult, "Consultation=202-" & sThird)
        For Each s As String In {"201", "202", "203"}
            p.WaitFor("CONNECTION", "Update", "Device=" & s, "State=CONFERENCED", "Connection=" & s & "-" & sThird)
        Next

        ' Only Pending is checked for the DTMF digits. No event is awaited.
        Assert.True(p.Command("Command=SendDtmf", "Device=203", "Connection=203-" & sThird, "Dtmf=123#").Pending)
        For Each s As String In {"201", "202", "203"}
            p.Command("Command=Hangup", "Device=" & s, "Connection=" & s & "-" & sThird)
            ' Each removal is awaited before the next party hangs up.
            p.WaitFor("CONNECTION", "Remove", "Device=" & s, "Connection=" & s & "-" & sThird)
        Next
        p.Equipment.Disconnect()
    End Sub

    ''' <summary>
    ''' The poll buffers as the driver reads them, without the stand-in: a monitor confirmation names
    ''' the monitor id at byte 12, a delivered event gives the connection at 12, the calling device at
    ''' 156 and the local state at 372.
    ''' </summary>
    <Fact> Public Sub EventsAreDecodedAtTheirByteOffsets()
        ' A driver that is never connected. DebugTsapi feeds it poll buffers directly.
        Dim e As New torviniaAvaya.Equipment
        Dim Events As New List(Of dbPacket)
        ' Events are collected under a lock, since the driver may raise them on another thread.
        AddHandler e.EquipmentEvent, Sub(p)
                                          SyncLock Events
                                              Events.Add(p)
                                          End SyncLock
                                      End Sub
        e.Initialize(New dbPacket("Config"))
        ' Request 7 is recorded for 204. Byte 8 of the confirmation below carries the same 7.
        e.Requests.Add(7, "Monitor:204")
        Dim Conf(599) As Byte
        ' The bytes &H34 and &H12 at 12 and 13 are the monitor id. The event below repeats them at
        ' 8 and 9.
        Conf(4) = 5 : Conf(6) = 114 : Conf(8) = 7 : Conf(12) = &H34 : Conf(13) = &H12
        e.DebugTsapi(Conf, New Byte(39) {})
        Dim Ev(599) As Byte
        Ev(4) = 4 : Ev(6) = 57 : Ev(8) = &H34 : Ev(9) = &H12
        ' The 9 at byte 12 becomes the call part of the connection "204-9". "204" is also written
        ' at offsets 16 and 84.
        Ev(12) = 9 : Text.Encoding.ASCII.GetBytes("204", 0, 3, Ev, 16)
        Text.Encoding.ASCII.GetBytes("204", 0, 3, Ev, 84)
        ' The number at 156 comes back as CallerTel.
        Text.Encoding.ASCII.GetBytes("0299887766", 0, 10, Ev, 156)
        ' The 2 at 372 must be reported as LocalState ALERTING and State RINGING.
        Ev(372) = 2
        e.DebugTsapi(Ev, New Byte(39) {})
        ' Events may be raised on other threads, so the test waits before reading the list.
        Threading.Thread.Sleep(300)
        SyncLock Events
            Assert.Contains(Events, Function(p) p.Value("Entity") = "DEVICE" AndAlso p.Value("State") = "ONLINE" AndAlso p.Value("Device") = "204")
            ' Single, so the two buffers must yield exactly one connection event.
            Dim c As dbPacket = Events.Single(Function(p) p.Value("Entity") = "CONNECTION")
            Assert.Equal({"204", "204-9", "RINGING", "0299887766", "ALERTING"}, {c.Value("Device"), c.Value("Connection"), c.Value("State"), c.Value("CallerTel"), c.Value("LocalState")})
        End SyncLock
    End Sub
End Class
