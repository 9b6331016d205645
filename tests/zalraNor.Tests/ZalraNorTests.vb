Imports Xunit

''' <summary>
''' 011 against the stand-in MiTAI library and console (stubs/PbxApi): stations 201-203, group 500,
''' agents 3001 and 3002, login ctiuser/secret. One switch per process, so the jobs run one after
''' another in this class.
''' </summary>
Public Class ZalraNorTests
    ''' <summary>
    ''' Each call builds a new driver with the console ports and the login. The sIp argument lets
    ''' the refusal test aim it at an address where the switch answers SXERR_SERVER_UNAVAILABLE.
    ''' </summary>
    Private Shared Function Probe(Optional sIp As String = "127.0.0.1") As EquipmentProbe
        Return New EquipmentProbe(New zalraNor.Equipment, "Ip=" & sIp, "MitelPort=22010", "Lpr1Port=22011", "User=ctiuser", "Password=secret")
    End Function

    ''' <summary>
    ''' The helper connects and waits for CONNECTED, then monitors each device in turn, waiting for
    ''' its ONHOOK update before moving to the next, so a test starts with every line idle and
    ''' watched.
    ''' </summary>
    Private Shared Function Connected(ParamArray aDevices() As String) As EquipmentProbe
        Dim p As EquipmentProbe = Probe()
        Assert.True(p.Equipment.Connect().Pending)
        p.WaitFor("EQUIPMENT", "Update", "Values\State=CONNECTED")
        For Each s As String In aDevices
            p.Equipment.Monitor(s, "DE", "")
            p.WaitFor("DEVICE", "Update", "Device=" & s, "State=ONHOOK")
        Next
        Return p
    End Function

    <Fact> Public Sub ConnectOpensThePbxWithItsMonitorsAndReportsARefusal()
        Dim p As EquipmentProbe = Probe("192.0.2.1")
        ' The refused open is reported in this order: an Information event with the error text,
        ' then DISCONNECTED, then RESTARTING.
        p.Equipment.Connect()
        p.WaitFor("EQUIPMENT", "Information", "Values\Text=Open:SXERR_SERVER_UNAVAILABLE")
        p.WaitFor("EQUIPMENT", "Update", "Values\State=DISCONNECTED")
        p.WaitFor("EQUIPMENT", "Update", "Values\State=RESTARTING")
        ' A second driver on the default address must report SX_OK for both the ACD and the trunk
        ' monitors before it reports CONNECTED.
        p = Probe()
        p.Equipment.Connect()
        p.WaitFor("EQUIPMENT", "Information", "Values\Text=Monitor ACD:SX_OK")
        p.WaitFor("EQUIPMENT", "Information", "Values\Text=Monitor Trunks:SX_OK")
        p.WaitFor("EQUIPMENT", "Update", "Values\State=CONNECTED")
        ' Only one switch runs per process, so each test disconnects its driver before it ends.
        p.Equipment.Disconnect()
    End Sub

    <Fact> Public Sub DirectoryIsPrintedFromTheConsoleToThePrinterPort()
        ' The console runs as its own process. Its first two ports match MitelPort and Lpr1Port in
        ' Probe, and it is given the same configuration file that the probe uses.
        Dim psi As New ProcessStartInfo(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "mitel-console"), "22010 22011 22012") With {.UseShellExecute = False, .RedirectStandardError = True}
        psi.EnvironmentVariables("PBX_STANDIN_CONF") = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", "PbxApi", "pbx-standin.conf")
        Dim Console As Process = Process.Start(psi)
        Try
            ' The console is up once it names its ports.
            Assert.StartsWith("mitel-console: console on", Console.StandardError.ReadLine())
            Dim p As EquipmentProbe = Probe()
            ' GetDirectory answers Pending, and the directory then arrives over four Directory
            ' events.
            Assert.True(p.Equipment.GetDirectory().Pending)
            Dim Found As New Dictionary(Of String, String)
            ' Each event's subpackets are the groups. Entries are merged under "Group:ShortName",
            ' so an entry that appears in more than one event is counted once and keeps its last
            ' name.
            For i As Integer = 1 To 4
                For Each Group As dbPacket In p.WaitFor("EQUIPMENT", "Directory").SubPackets
                    For Each Item As dbPacket In Group.SubPackets
                        Found(Group.Name & ":" & Item.Value("ShortName")) = Item.Value("Name")
                    Next
                Next
            Next
            ' The keys are sorted, so the order of the events does not matter, and no other group
            ' or entry may appear.
            Assert.Equal({"Agents:3001", "Agents:3002", "Extensions:201", "Extensions:202", "Extensions:203"}, Found.Keys.OrderBy(Function(s) s).ToArray)
            Assert.Equal("Dana", Found("Agents:3001"))
        Finally
            ' The console is killed in Finally, so the process ends even when an assertion fails.
            Console.Kill()
        End Try
    End Sub

    <Fact> Public Sub CallIsMadeAnsweredHeldRetrievedTransferredAndCleared()
        Dim p As EquipmentProbe = Connected("201", "202", "203")
        ' With this driver MakeCall answers Pending, whereas the TAPI drivers report Success at
        ' once.
        Assert.True(p.Command("Command=MakeCall", "Device=201", "Destination=202").Pending)
        ' The caller's connection first appears in DIALTONE, and that id is kept through RINGBACK,
        ' where the called name Bob is added.
        Dim sCaller As String = p.WaitFor("CONNECTION", "Update", "Device=201", "State=DIALTONE").Value("Connection")
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=RINGBACK", "Connection=" & sCaller, "CalledTel=202", "CalledName=Bob")
        Dim sCalled As String = p.WaitFor("CONNECTION", "Update", "Device=202", "State=RINGING", "CallerTel=201", "CallerName=Alice").Value("Connection")
        p.Command("Command=Answer", "Device=202", "Connection=" & sCalled)
        p.WaitFor("CONNECTION", "Update", "Device=202", "State=CONNECTED", "Connection=" & sCalled)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED", "Connection=" & sCaller)

        ' Held, the caller's connection is kept as its held id, and retrieved under its own again.
        Dim sHeld As String = Left(sCaller, InStr(sCaller, "-")) & "H201"
        ' The held id keeps everything up to and including the first "-" of the caller's id and
        ' adds H201; for example, an id of 7-201 would be held as 7-H201.
        p.Command("Command=Hold", "Device=201", "Connection=" & sCaller)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=HELD", "Connection=" & sHeld)
        p.Command("Command=Unhold", "Device=201", "Connection=" & sHeld)
        ' Unhold is sent on the held id. The driver then removes sCaller and raises sCaller again
        ' as CONNECTED, with the held id as its PreviousConnection.
        p.WaitFor("CONNECTION", "Remove", "Device=201", "Connection=" & sCaller)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED", "Connection=" & sCaller, "PreviousConnection=" & sHeld)

        ' Consultation to 203, answered, then transferred: 202 and 203 talk.
        Assert.True(p.Command("Command=SetupTransfer", "Device=201", "Connection=" & sCaller, "Destination=203").Pending)
        ' Given a Destination, SetupTransfer dials the consultation itself. The original call
        ' moves to HeldXfer under the held id, and sCaller is reused for the consultation ringing
        ' 203.
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=HeldXfer", "Connection=" & sHeld)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=RINGBACK", "Connection=" & sCaller, "CalledTel=203")
        Dim sConsulted As String = p.WaitFor("CONNECTION", "Update", "Device=203", "State=RINGING", "CallerTel=201").Value("Connection")
        p.Command("Command=Answer", "Device=203", "Connection=" & sConsulted)
        p.WaitFor("CONNECTION", "Update", "Device=201", "State=CONNECTED", "Connection=" & sCaller)
        ' Only sCaller is named. Both of 201's connections are removed, and 202 and 203 each see
        ' the other as RemoteTel.
        p.Command("Command=TransferComplete", "Device=201", "Connection=" & sCaller)
        p.WaitFor("CONNECTION", "Remove", "Device=201", "Connection=" & sCaller)
        p.WaitFor("CONNECTION", "Remove", "Device=201", "Connection=" & sHeld)
        p.WaitFor("CONNECTION", "Update", "Device=202", "State=CONNECTED", "Connection=" & sCalled, "RemoteTel=203")
        p.WaitFor("CONNECTION", "Update", "Device=203", "State=CONNECTED", "Connection=" & sConsulted, "RemoteTel=202")

        p.Command("Command=Hangup", "Device=202", "Connection=" & sCalled)
        p.WaitFor("CONNECTION", "Remove", "Device=202", "Connection=" & sCalled)
        p.WaitFor("CONNECTION", "Remove", "Device=203", "Connection=" & sConsulted)
        ' A second hang-up on a connection that has already been removed must not report Success.
        Assert.False(p.Command("Command=Hangup", "Device=202", "Connection=" & sCalled).Success)
        p.Equipment.Disconnect()
    End Sub

    <Fact> Public Sub BlindTransferCompletesOnItsConsultation()
        Dim p As EquipmentProbe = Connected("201", "202", "203")
        p.Command("Command=MakeCall", "Device=201", "Destination=202")
        Dim sCaller As String = p.WaitFor("CONNECTION", "Update", "Device=201", "State=DIALTONE").Value("Connection")
        Dim sCalled As String = p.WaitFor("CONNECTION", "Update", "Device=202", "State=RINGING", "CallerTel=201").Value("Connection")
        p.Command("Command=Answer", "Device=202", "Connection=" & sCalled)
        p.WaitFor("CONNECTION", "Update", "Device=202", "State=CONNECTED", "Connection=" & sCalled)
        ' Completed on its consultation call: 203 rings from 201, 202 leaves, and 201's hang-up ends it.
        Assert.True(p.Command("Command=TransferBlind", "Device=202", "Connection=" & sCalled, "Destination=203").Pending)
        Dim sTarget As String = p.WaitFor("CONNECTION", "Update", "Device=203", "State=RINGING", "CallerTel=201", "Cause=TransferInvoked").Value("Connection")
        p.WaitFor("CONNECTION", "Remove", "Device=202", "Connection=" & sCalled)
        ' 201's hang-up is sent on its own original connection, and ending it removes 203's
        ' ringing connection.
        p.Command("Command=Hangup", "Device=201", "Connection=" & sCaller)
        p.WaitFor("CONNECTION", "Remove", "Device=203", "Connection=" & sTarget)
        p.Equipment.Disconnect()
    End Sub

    ''' <summary>A 60-column form row with the texts at their columns; the driver drops the character after each line break.</summary>
    Private Shared Function Row(ParamArray a() As Object) As String
        ' The row starts as 60 spaces, and each (column, text) pair overwrites text at that
        ' 0-based column; for example, Row(45, "|", 46, "301") puts "|" at 45 and "301" at 46-48.
        Dim s As New Text.StringBuilder(Space(60))
        For i As Integer = 0 To a.Length - 1 Step 2
            ' Remove followed by Insert keeps the row at 60 characters as long as each text fits
            ' inside it.
            s.Remove(a(i), Len(a(i + 1))).Insert(a(i), a(i + 1))
        Next
        Return vbCrLf & s.ToString
    End Function

    ''' <summary>
    ''' The console forms as the driver reads them by column (each row counted from its second
    ''' character): single line sets need "|" before the number, multiline sets an IP or DNI type,
    ''' agents a "|" at 24, and trunks one of three kinds.
    ''' </summary>
    <Fact> Public Sub FormsAreParsedByTheirColumns()
        Dim e As New zalraNor.Equipment
        Dim Events As New List(Of dbPacket)
        ' The list is locked both when the handler adds to it and when the test reads it.
        AddHandler e.EquipmentEvent, Sub(p)
                                         SyncLock Events
                                             Events.Add(p)
                                         End SyncLock
                                     End Sub
        ' Of the three rows, only 301, with its "|", is kept, and it is marked Analog; 302 lacks
        ' the "|", and the "Number" row is not kept either.
        e.ProcessDirectory("Single", Row(45, "|", 46, "301") & Row(45, " ", 46, "302") & Row(45, "|", 46, "Number"))
        ' Rows typed IP Line or DNI are kept. The DNI row with number 0 and the Analog row are
        ' dropped.
        e.ProcessDirectory("Extension", Row(16, "| IP Line", 28, "401") & Row(16, "| DNI", 28, "402") & Row(16, "| DNI", 28, "0") & Row(16, "| Analog", 28, "403"))
        ' 3001, with "|" at 24, is kept with its name Dana; 3002 has its "|" at 23 and is dropped.
        e.ProcessDirectory("Agent", Row(3, "3001", 24, "|", 26, "Dana") & Row(3, "3002", 23, "|", 26, "Eli"))
        ' The Universal E1 and Hybrid trunks are listed as L7 and L8 with their kind as Name; the
        ' Analog trunk is dropped.
        e.ProcessDirectory("Trunk", Row(16, "|Universal E1", 36, "7") & Row(16, "|Hybrid", 36, "8") & Row(16, "|Analog", 36, "9"))
        ' The test waits 300 ms before it reads the collected events.
        Threading.Thread.Sleep(300)
        Dim Listed = Function(sGroup As String) As String
                         SyncLock Events
                             ' Each entry of the group, taken from every Directory event, becomes
                             ' its ShortName, plus "a" when Analog is 1, plus "=Name" when it has
                             ' a name; the results are sorted and joined with commas, for example
                             ' "3001=Dana".
                             Return String.Join(",", Events.Where(Function(p) p.Value("Event") = "Directory").SelectMany(Function(p) p.SubPacket(sGroup).SubPackets.Cast(Of dbPacket)).Select(Function(x) x.Value("ShortName") & If(x.Value("Analog") = "1", "a", "") & If(Len(x.Value("Name")) > 0, "=" & x.Value("Name"), "")).OrderBy(Function(s) s))
                         End SyncLock
                     End Function
        Assert.Equal("301a,401,402", Listed("Extensions"))
        Assert.Equal("3001=Dana", Listed("Agents"))
        Assert.Equal("L7=Universal E1,L8=Hybrid", Listed("Trunks"))
    End Sub
End Class
