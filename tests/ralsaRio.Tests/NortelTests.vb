Imports Xunit

''' <summary>
''' 037 against the stand-in CTE library (stubs/PbxApi): stations 201-203. One PBX per process, so the
''' jobs run one after another in this class.
''' </summary>
Public Class NortelTests
    Implements IDisposable
    ''' <summary>
    ''' Set by Connected or directly in EachMonitoredExtensionEndsOnHook, so Dispose disconnects
    ''' whichever probe the test made last.
    ''' </summary>
    Private Probe As EquipmentProbe

    Private Function Connected(Optional sIp As String = "127.0.0.1") As EquipmentProbe
        ' Each argument after the driver is a Name=Value setting. Only the address varies between
        ' calls.
        Probe = New EquipmentProbe(New ralsaRio.Equipment, "Ip=" & sIp, "ClearDelay=10")
        ' Connect's result is not checked here. Tests wait for the CONNECTED or DISCONNECTED
        ' update instead.
        Probe.Equipment.Connect()
        Return Probe
    End Function

    ' A test that fails midway still frees the stand-in's monitors for the next one.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the latest probe is disconnected here. The first test disconnects its earlier probe
        ' itself.
        Probe.Equipment.Disconnect()
    End Sub

    Private Shared Sub Monitored(p As EquipmentProbe, ParamArray aDevices() As String)
        For Each s As String In aDevices
            p.Equipment.Monitor(s, "DE", "")
            ' Waiting for ONHOOK before the next Monitor keeps one request open at a time, for the
            ' reason given in the first test below.
            p.WaitFor("DEVICE", "UPDATE", "Device=" & s, "State=ONHOOK")
        Next
    End Sub

    <Fact> Public Sub ConnectRegistersAtTheAddressAndMonitorsOneDeviceAtATime()
        ' An address the library does not reach ends in a DISCONNECTED update. That probe is then
        ' replaced by one on 127.0.0.1.
        Dim p As EquipmentProbe = Connected("192.0.2.1")
        p.WaitFor("EQUIPMENT", "Update", "Values\State=DISCONNECTED")
        p.Equipment.Disconnect()
        p = Connected()
        p.WaitFor("EQUIPMENT", "Update", "Values\State=CONNECTED")
        ' Each request is made once the one before is answered: the driver's queue of waiting requests
        ' is not guarded against the event thread, so a request made while an answer is handled can stay queued.
        For Each a As String() In {({"Device=201", "State=ONHOOK", "Name=Alice"}), ({"Device=202", "State=ONHOOK", "Name=Bob"}), ({"Device=299", "State=OFFLINE"})}
            ' Mid(a(0), 8) drops the 7 characters of "Device=", so "Device=201" gives "201".
            Dim r As dbResult = p.Equipment.Monitor(Mid(a(0), 8), "DE", "")
            ' The answer may come at once or later, so either counts.
            Assert.True(r.Success Or r.Pending)
            ' The whole row is the condition set, so 299 must be reported OFFLINE, and 201 and 202
            ' with their names.
            p.WaitFor("DEVICE", "UPDATE", a)
        Next
    End Sub

    <Fact> Public Sub EachMonitoredExtensionEndsOnHook()
        ' The last State handed on for each device, kept before the probe sees the event.
        Dim Last As New Concurrent.ConcurrentDictionary(Of String, String), Nortel As New ralsaRio.Equipment
        ' Only DEVICE events that carry a State are kept, each one overwriting the device's
        ' previous entry.
        AddHandler Nortel.EquipmentEvent, Sub(v) If v.Value("Entity") = "DEVICE" AndAlso Len(v.Value("State")) > 0 Then Last(v.Value("Device")) = v.Value("State")
        ' The handler is added before the probe is built around the same driver.
        Probe = New EquipmentProbe(Nortel, "Ip=127.0.0.1", "ClearDelay=10")
        Probe.Equipment.Connect()
        Probe.WaitFor("EQUIPMENT", "Update", "Values\State=CONNECTED")
        ' The query's ONHOOK comes on the library's thread, and may come before the request returns.
        Monitored(Probe, "201", "202", "203")
        For Each s As String In {"201", "202", "203"}
            ' The device is prefixed on both sides, so a failure message names the device whose
            ' last state was wrong.
            Assert.Equal(s & " ONHOOK", s & " " & Last(s))
        Next
    End Sub

    <Fact> Public Sub CallIsMadeAnsweredHeldTransferredJoinedRedirectedAndCleared()
        Dim p As EquipmentProbe = Connected()
        p.WaitFor("EQUIPMENT", "Update", "Values\State=CONNECTED")
        Monitored(p, "201", "202", "203")
        p.Command("Command=MakeCall", "Device=201", "Destination=202")
        ' The call id comes from the ringing side. Connection ids are device, dash, call id, so
        ' with call 5 the caller's id is "201-5".
        Dim sCall As String = p.WaitFor("CONNECTION", "Update", "Device=202", "State=RINGING", "CallerTel=201").Value("Call")
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=RINGBACK", "Connection=201-" & sCall)
        p.Command("Command=Answer", "Device=202", "Connection=202-" & sCall)
        p.WaitFor("CONNECTION", "Update", "Device=202", "State=CONNECTED")
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED")
        p.Command("Command=Hold", "Device=201", "Connection=201-" & sCall)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=HELD")
        p.Command("Command=Unhold", "Device=201", "Connection=201-" & sCall)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED")

        ' Consultation to 203, answered, then transferred: 202 moves onto the consultation call.
        p.Command("Command=SetupTransfer", "Device=201", "Connection=201-" & sCall, "Destination=203")
        Dim sConsult As String = p.WaitFor("CONNECTION", "Update", "Device=203", "State=RINGING").Value("Call")
        p.Command("Command=Answer", "Device=203", "Connection=203-" & sConsult)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED", "Connection=201-" & sConsult)
        ' TransferComplete names both of 201's connections: the held original and the
        ' consultation.
        p.Command("Command=TransferComplete", "Device=201", "Connection=201-" & sCall, "Consultation=201-" & sConsult)
        ' 201 loses both connections. 202's connection moves to the consultation call and names
        ' the old one as PreviousConnection.
        p.WaitFor("CONNECTION", "Remove", "Device=201", "Connection=201-" & sCall)
        p.WaitFor("CONNECTION", "Remove", "Device=201", "Connection=201-" & sConsult)
        p.WaitFor("CONNECTION", "Update", "Device=202", "Connection=202-" & sConsult, "PreviousConnection=202-" & sCall)

        ' 202 consults 201 and joins the two calls.
        p.Command("Command=SetupTransfer", "Device=202", "Connection=202-" & sConsult, "Destination=201")
        Dim sThird As String = p.WaitFor("CONNECTION", "Update", "Device=201", "State=RINGING").Value("Call")
        p.Command("Command=Answer", "Device=201", "Connection=201-" & sThird)
        p.WaitFor("CONNECTION", "Update", "Device=202", "State=CONNECTED", "Connection=202-" & sThird)
        ' After ConferenceComplete, all three show CONFERENCED under the consultation call's id,
        ' not under sThird.
        p.Command("Command=ConferenceComplete", "Device=202", "Connection=202-" & sConsult, "Consultation=202-" & sThird)
        For Each s As String In {"201", "202", "203"}
            p.WaitFor("CONNECTION", "Update", "Device=" & s, "State=CONFERENCED", "Connection=" & s & "-" & sConsult)
        Next
        For Each s As String In {"201", "202", "203"}
            p.Command("Command=Hangup", "Device=" & s, "Connection=" & s & "-" & sConsult)
            ' Each removal is awaited before the next hangup is made.
            p.WaitFor("CONNECTION", "Remove", "Device=" & s, "Connection=" & s & "-" & sConsult)
        Next

        ' A ringing call redirected to 203.
        p.Command("Command=MakeCall", "Device=201", "Destination=202")
        sCall = p.WaitFor("CONNECTION", "Update", "Device=202", "State=RINGING").Value("Call")
        ' Deflect moves a call that is still ringing. 202's connection goes, and 203 rings on the
        ' same call id with the original caller.
        p.Command("Command=Deflect", "Device=202", "Connection=202-" & sCall, "Destination=203")
        p.WaitFor("CONNECTION", "Remove", "Device=202", "Connection=202-" & sCall)
        p.WaitFor("CONNECTION", "Update", "Device=203", "State=RINGING", "Connection=203-" & sCall, "CallerTel=201")
        ' Hanging up the caller also removes 203's ringing connection.
        p.Command("Command=Hangup", "Device=201", "Connection=201-" & sCall)
        p.WaitFor("CONNECTION", "Remove", "Device=203", "Connection=203-" & sCall)
    End Sub

    <Fact> Public Sub AnsweredCallIsBlindTransferred()
        Dim p As EquipmentProbe = Connected()
        p.WaitFor("EQUIPMENT", "Update", "Values\State=CONNECTED")
        Monitored(p, "201", "202", "203")
        p.Command("Command=MakeCall", "Device=201", "Destination=202")
        Dim sCall As String = p.WaitFor("CONNECTION", "Update", "Device=202", "State=RINGING").Value("Call")
        p.Command("Command=Answer", "Device=202", "Connection=202-" & sCall)
        p.WaitFor("CONNECTION", "Update", "Device=202", "State=CONNECTED")
        ' The transferring party's leg ends; 201 and 203 stay on the call.
        p.Command("Command=TransferBlind", "Device=202", "Connection=202-" & sCall, "Destination=203")
        p.WaitFor("CONNECTION", "Remove", "Device=202", "Connection=202-" & sCall)
        p.WaitFor("CONNECTION", "Update", "Device=203", "State=RINGING", "Connection=203-" & sCall, "CallerTel=201")
        p.Command("Command=Answer", "Device=203", "Connection=203-" & sCall)
        p.WaitFor("CONNECTION", "Update", "Device=203", "State=CONNECTED", "Connection=203-" & sCall)
        p.Command("Command=Hangup", "Device=201", "Connection=201-" & sCall)
        p.WaitFor("CONNECTION", "Remove", "Device=203", "Connection=203-" & sCall)
    End Sub

    <Fact> Public Sub DoNotDisturbAndForwardAreSetAndCleared()
        Dim p As EquipmentProbe = Connected()
        p.WaitFor("EQUIPMENT", "Update", "Values\State=CONNECTED")
        Monitored(p, "201")
        ' Each row holds the feature, the state to send and the field=value expected. DND is sent
        ' as 1 or 0 and reported as ON or OFF. An empty Forward state is reported as OFF.
        For Each a As String() In {({"DND", "1", "DndState=ON"}), ({"DND", "0", "DndState=OFF"}), ({"Forward", "203", "ForwardState=203"}), ({"Forward", "", "ForwardState=OFF"})}
            Dim f As New dbPacket("Packet")
            f.Value("Command") = "Feature" : f.Value("Device") = "201" : f.Value("Feature") = a(0) : f.Value("State") = a(1)
            ' Only Pending is expected here. The change is confirmed by the device update awaited
            ' next.
            Assert.True(p.Equipment.FeatureCommand(f).Pending)
            p.WaitFor("DEVICE", "UPDATE", "Device=201", a(2))
        Next
    End Sub
End Class
