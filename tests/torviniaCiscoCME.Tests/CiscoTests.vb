Imports Xunit

''' <summary>
''' 007 over the stand-in CME console (stubs/CmeConsole, ephones 201 and 202 of users anna and ben)
''' and the stand-in TAPI provider of one line (stubs/Tapi), which reads its line from the setup
''' the driver writes to the registry.
''' </summary>
Public Class CiscoTests
    Private Shared ReadOnly EphoneFile As String = IO.Path.GetTempFileName()
    Private Shared ReadOnly Cme As New CmeConsole.CmeConsole(21541, EphoneFile, "cisco", "cme")
    Private Shared ReadOnly Probe As TapiProbe = Connected()

    Private Shared Function Connected() As TapiProbe
        IO.File.WriteAllLines(EphoneFile, {"1 MAC=0011.2233.4401 IP=127.0.0.1 Model=7960 Number=201 Username=anna Password=pw1",
                                           "2 MAC=0011.2233.4402 IP=127.0.0.1 Model=7945 Number=202 Username=ben Password=pw2",
                                           "3 MAC=0011.2233.4403 IP=127.0.0.1 Model=7945 Number=209 Username=old Password=pw3 Deceased=1"})
        ' A wrong password: the console refuses it, so the driver finds no ephones.
        Dim p As New TapiProbe("CiscoCME", "201,202", "Ip=127.0.0.1:21541", "User=cisco", "Password=wrong")
        Assert.True(p.Equipment.Connect().Pending)
        p.WaitFor("EQUIPMENT", "Information", "Values\Text=Devices found: (none)")
        p.Equipment.Disconnect()
        p.Equipment.Initialize(TapiProbe.Values("Config", {"Ip=127.0.0.1:21541", "User=cisco", "Password=cme", "AutoCreate=1"}))
        Assert.True(p.Equipment.Connect().Pending)
        p.WaitFor("EQUIPMENT", "Information", "Values\Text=Devices found: 201, 202, 209")
        p.WaitFor("EQUIPMENT", "Update", "Values\State=CONNECTED")
        Return p
    End Function

    <Fact> Public Sub DirectoryListsTheLiveEphonesAndANewOneLater()
        Dim Exts As List(Of dbPacket) = Probe.Equipment.GetDirectory().Packet.SubPacket("Extensions").SubPackets.Cast(Of dbPacket).ToList
        Assert.Equal({"201", "202"}, Exts.Select(Function(e) e.Value("ShortName")).ToArray)
        Assert.Equal("Anna", Exts(0).Value("Name"))
        ' A later refresh that finds ephone 203 hands the host a directory of it.
        Dim Cisco As torviniaCiscoCME.Equipment = Probe.Equipment
        IO.File.AppendAllText(EphoneFile, "4 MAC=0011.2233.4404 IP=127.0.0.1 Model=7945 Number=203 Username=cleo Password=pw4" & vbLf)
        Cisco.ProcessDirectory(ShowEphone())
        Dim Dir As dbPacket = Probe.WaitFor("EQUIPMENT", "Directory")
        Assert.Equal("203", Dir.SubPacket("Extensions").SubPackets.Cast(Of dbPacket).Single.Value("ShortName"))
    End Sub

    <Fact> Public Sub MonitoredLinesMakeAnswerAndClearACall()
        For Each s As String In {"201", "202"}
            Probe.Equipment.Monitor(s, "DE", "")
            Probe.WaitFor("DEVICE", "Update", "Device=" & s, "State=ONLINE")
        Next
        Assert.True(Probe.Command("Command=MakeCall", "Device=201", "Destination=202").Success)
        Dim sCall As String = Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=RINGBACK", "CalledTel=202").Value("Connection")
        Dim sRing As String = Probe.WaitFor("CONNECTION", "Update", "Device=202", "State=RINGING", "CallerTel=201").Value("Connection")
        Probe.Command("Command=Answer", "Device=202", "Connection=" & sRing)
        Probe.WaitFor("CONNECTION", "Update", "Device=202", "State=CONNECTED")
        Probe.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED", "Connection=" & sCall)
        Probe.Command("Command=Hangup", "Device=201", "Connection=" & sCall)
        Probe.WaitFor("CONNECTION", "Remove", "Device=201", "Connection=" & sCall)
        Probe.WaitFor("CONNECTION", "Remove", "Device=202", "Connection=" & sRing)
    End Sub
    ''' <summary>What the console answers to "show ephone" now.</summary>
    Private Shared Function ShowEphone() As String
        Using c As New Net.Sockets.TcpClient("127.0.0.1", 21541)
            Dim w As New IO.StreamWriter(c.GetStream()) With {.AutoFlush = True}
            w.Write("cisco" & vbCrLf & "cme" & vbCrLf & "show ephone" & vbCrLf & "exit" & vbCrLf)
            c.Client.Shutdown(Net.Sockets.SocketShutdown.Send)
            Return New IO.StreamReader(c.GetStream()).ReadToEnd()
        End Using
    End Function
End Class
