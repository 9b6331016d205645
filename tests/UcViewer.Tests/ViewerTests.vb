Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms
Imports UCClient
Imports Xunit

''' <summary>The viewer as it runs: frmMain on a window thread of its own, its session on the real server.</summary>
Public Class ViewerFixture
    Implements IDisposable
    ''' <summary>
    ''' Built once per test class through IClassFixture, so every ViewerTests test shares this
    ''' server and its database; for that reason each test makes its own equipment and filters on
    ''' it, keeping other tests' rows out of its grids.
    ''' </summary>
    Public ReadOnly Server As New UcServer(22450, "uc_srv3_viewer")
    ''' <summary>
    ''' Assigned on the window thread inside the thread's lambda; the test thread only reads it
    ''' after the ready event has been set.
    ''' </summary>
    Public Main As frmMain

    Public Sub New()
        ' Set before the window thread starts, so the server address is in place by the time
        ' frmMain is created.
        sServer = "127.0.0.1:" & Server.Port
        ' Set from the form's Shown event, so the form's handle exists before the test thread
        ' calls Invoke on it.
        Dim ready As New ManualResetEvent(False)
        ' Application.Run gives the form a message loop on this thread, which pumps every Invoke
        ' made by the tests.
        Dim t As New Thread(Sub()
                                Main = New frmMain
                                AddHandler Main.Shown, Sub() ready.Set()
                                Application.Run(Main)
                            End Sub)
        ' Windows Forms needs a single-threaded apartment for this thread; the file dialogs opened
        ' in the layout test depend on it.
        t.SetApartmentState(ApartmentState.STA)
        ' The fixture never closes Main, so a background thread keeps the message loop from
        ' holding the test process open after the run.
        t.IsBackground = True
        t.Start()
        ' The wait gives up after 20 seconds and its result is not checked.
        ready.WaitOne(20000)
        ' The result of this wait is not asserted; StartLogsInAsServiceShowsTheLinkAndReconnects
        ' checks the title itself.
        UcServer.WaitUntil(Function() Ui(Function() Main.Text) = "UC Viewer: Connected")
    End Sub

    ''' <summary>Runs f on the window thread.</summary>
    Public Function Ui(Of T)(f As Func(Of T)) As T
        ' Invoke blocks the test thread until f has run on the window thread and returns its
        ' result as an Object, which CType then converts; every read of a control in these tests
        ' goes through here.
        Return CType(Main.Invoke(f), T)
    End Function

    Public Sub Run(a As Action)
        Main.Invoke(a)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the server is stopped; the background window thread ends with the process.
        Server.Dispose()
    End Sub
End Class

Public Class ViewerTests
    Implements IClassFixture(Of ViewerFixture)
    Private ReadOnly fx As ViewerFixture
    Private ReadOnly srv As UcServer

    Public Sub New(f As ViewerFixture)
        fx = f
        srv = f.Server
    End Sub

    ''' <summary>
    ''' Sets the parent and shows the window on the window thread, then returns the same form so the
    ''' test can keep a reference to it.
    ''' </summary>
    Private Function Open(Of T As Form)(f As T) As T
        fx.Run(Sub()
                   f.MdiParent = fx.Main
                   f.Show()
               End Sub)
        Return f
    End Function

    ''' <summary>The cell of the row whose Tag is sId (the column by its name), or Nothing.</summary>
    Private Function Cell(g As DataGridView, sId As String, sColumn As String) As DataGridViewCell
        Return fx.Ui(Function()
                         ' Tags are compared with UCase on both sides, so an Id still matches if
                         ' its case differs; Nothing is returned while the row is missing, which
                         ' is why wait conditions use ?. on the result.
                         Dim r As DataGridViewRow = g.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(x) UCase(x.Tag) = UCase(sId))
                         Return If(r Is Nothing, Nothing, r.Cells(g.Columns(sColumn).Index))
                     End Function)
    End Function

    Private Function Deleted(g As DataGridView, sId As String) As Boolean
        ' A deleted row is not removed from the grid; it keeps its Tag and gets the header text
        ' "Deleted", so the asserts that follow can still read its colours.
        Return fx.Ui(Function() g.Rows.Cast(Of DataGridViewRow).Any(Function(x) UCase(x.Tag) = UCase(sId) AndAlso x.HeaderCell.Value = "Deleted"))
    End Function

    ''' <summary>A new equipment, whose devices the filter "EquipmentId=..." takes.</summary>
    Private Function NewEquipment() As String
        ' A fresh equipment per test, so the "EquipmentId=" filter shows only the devices this
        ' test creates.
        Return srv.Create("Equipment", "<Name>E</Name><ClassType>EP</ClassType>")
    End Function

    Private Function NewDevice(sEquipment As String, sShortName As String) As String
        Return srv.Create("Device", "<ShortName>" & sShortName & "</ShortName><ClassType>DE</ClassType><EquipmentId>" & sEquipment & "</EquipmentId>")
    End Function

    <Fact> Public Sub StartLogsInAsServiceShowsTheLinkAndReconnects()
        ' The viewer's service login shows up as a session whose Application is "UC Viewer"; the
        ' check polls because the login happens on the viewer's own schedule.
        Assert.True(UcServer.WaitUntil(Function() srv.Admin.Request("<Command>Get</Command><Entity>Session</Entity>").Contains("<Application>UC Viewer</Application>")))
        Assert.Equal("UC Viewer: Connected", fx.Ui(Function() fx.Main.Text))
        ' The Disconnected title has to appear while the server is down, inside whileDown; Restart
        ' then starts the server again and logs Admin in anew.
        srv.Restart(Sub() Assert.True(UcServer.WaitUntil(Function() fx.Ui(Function() fx.Main.Text) = "UC Viewer: Disconnected")))
        ' 40 seconds instead of the default 10, since the viewer only reconnects after the
        ' restarted server is up.
        Assert.True(UcServer.WaitUntil(Function() fx.Ui(Function() fx.Main.Text) = "UC Viewer: Connected", 40))
        ' Checks that the viewer logged in as a service again, not only that its title changed.
        Assert.True(UcServer.WaitUntil(Function() srv.Admin.Request("<Command>Get</Command><Entity>Session</Entity>").Contains("<Application>UC Viewer</Application>"), 40))
    End Sub

    <Fact> Public Sub MonitorWindowColoursRowsAsTheyAreAddedUpdatedAndRemoved()
        Dim sEq As String = NewEquipment()
        Dim d1 As String = NewDevice(sEq, "301")
        Dim f As frmTable = Open(New frmTable With {.Table = "Device", .Filter = "EquipmentId=" & sEq, .Fields = "Id,ShortName,State"})
        ' The row for d1 is in place before the window opens; ?. keeps the wait going until the
        ' first load has filled the grid.
        Assert.True(UcServer.WaitUntil(Function() Cell(f.Grid, d1, "ShortName")?.Value = "301"))
        ' Colours are compared through ToArgb because Color equality also compares whether a
        ' colour is named, so FromArgb(0, 255, 0) would not equal a named colour of the same
        ' value; rows from the first load are white.
        Assert.Equal(Color.White.ToArgb, Cell(f.Grid, d1, "ShortName").Style.BackColor.ToArgb)
        Dim d2 As String = NewDevice(sEq, "302")
        Assert.True(UcServer.WaitUntil(Function() Cell(f.Grid, d2, "ShortName")?.Value = "302"))
        ' A device created after the window opened is drawn green.
        Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb, Cell(f.Grid, d2, "ShortName").Style.BackColor.ToArgb)
        srv.Admin.Request("<Command>Set</Command><Entity>Device</Entity><Id>" & d1 & "</Id><Values><ShortName>311</ShortName></Values>")
        Assert.True(UcServer.WaitUntil(Function() Cell(f.Grid, d1, "ShortName").Value = "311"))
        ' An updated row turns yellow.
        Assert.Equal(Color.Yellow, Cell(f.Grid, d1, "ShortName").Style.BackColor)
        srv.Admin.Request("<Command>Delete</Command><Entity>Device</Entity><Id>" & d2 & "</Id>")
        ' The deleted row stays visible with its Deleted header, and its Id cell turns red.
        Assert.True(UcServer.WaitUntil(Function() Deleted(f.Grid, d2)))
        Assert.Equal(Color.Red, Cell(f.Grid, d2, "Id").Style.BackColor)
        fx.Run(Sub() f.Close())
    End Sub

    <Fact> Public Sub SnapshotIsRefreshedWithTheDifferencesDrawn()
        Dim sEq As String = NewEquipment()
        Dim d1 As String = NewDevice(sEq, "301"), d2 As String = NewDevice(sEq, "302")
        ' With Monitor off and SnapshotSecs 1, the window reads the table again every second
        ' instead of receiving events, so the colours come from the differences between one read
        ' and the next.
        Dim f As frmTable = Open(New frmTable With {.Table = "Device", .Monitor = False, .Filter = "EquipmentId=" & sEq, .Fields = "Id,ShortName", .SnapshotSecs = 1})
        Dim g As DataGridView = f.Grid
        ' d2 was created after d1, so once d2 shows, the first read contains both devices.
        Assert.True(UcServer.WaitUntil(Function() Cell(g, d2, "ShortName")?.Value = "302"))
        Assert.Equal(Color.White.ToArgb, Cell(g, d1, "ShortName").Style.BackColor.ToArgb)
        srv.Admin.Request("<Command>Set</Command><Entity>Device</Entity><Id>" & d1 & "</Id><Values><ShortName>311</ShortName></Values>")
        srv.Admin.Request("<Command>Delete</Command><Entity>Device</Entity><Id>" & d2 & "</Id>")
        Dim d3 As String = NewDevice(sEq, "303")
        ' The three changes may show up over more than one refresh, so a single wait covers all of
        ' them; d1 is already in the grid, so no ?. is needed for it.
        Assert.True(UcServer.WaitUntil(Function() Cell(g, d1, "ShortName").Value = "311" AndAlso Deleted(g, d2) AndAlso Cell(g, d3, "Id") IsNot Nothing))
        Assert.Equal(Color.Yellow, Cell(g, d1, "ShortName").Style.BackColor)
        Assert.Equal(Color.Red, Cell(g, d2, "Id").Style.BackColor)
        Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb, Cell(g, d3, "Id").Style.BackColor.ToArgb)
        fx.Run(Sub() f.Close())
    End Sub

    <Fact> Public Sub StatisticWindowShowsTheCallsAsTheyComeAndGo()
        Dim sDev As String = NewDevice(NewEquipment(), "301")
        Dim f As frmStatistic = Open(New frmStatistic With {.Table = "Call"})
        ' The columns are the server's schema of a call (that of its history), but Settings.
        Assert.True(UcServer.WaitUntil(Function() fx.Ui(Function() f.Grid.Columns.Contains("Direction") AndAlso f.Grid.Columns.Contains("DurationTotal"))))
        Assert.False(fx.Ui(Function() f.Grid.Columns.Contains("Settings")))
        ' Logs in as the service "Tel", the way a PBX host does; Using closes that connection at
        ' the end.
        Using h As Client = srv.Service("Tel")
            ' The host reports a ringing connection k1 on this test's device; the server turns it
            ' into a call, which the window lists as a row.
            h.Send("<Packet Type=""Event""><Event>Add</Event><Entity>Connection</Entity><Id>k1</Id><Values><DeviceId>" & sDev & "</DeviceId><HostCallId>X1</HostCallId><State>RINGING</State><Caller><Tel>0612345678</Tel></Caller><Called><Tel>301</Tel></Called></Values></Packet>")
            Dim sCall As String = ""
            Assert.True(UcServer.WaitUntil(Function()
                                               ' The server gives the call its Id, so the Id is
                                               ' read from the first row's Tag; the lambda writes
                                               ' sCall so the asserts after the wait can use it.
                                               sCall = fx.Ui(Function() f.Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Tag)).FirstOrDefault)
                                               ' Len of Nothing is 0, so an empty grid keeps the
                                               ' wait going.
                                               Return Len(sCall) > 0 AndAlso Cell(f.Grid, sCall, "Direction").Value = "I"
                                           End Function))
            Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb, Cell(f.Grid, sCall, "Direction").Style.BackColor.ToArgb)
            ' Removing k1 ends the call, and its row is marked Deleted instead of being dropped.
            h.Send("<Packet Type=""Event""><Event>Remove</Event><Entity>Connection</Entity><Id>k1</Id></Packet>")
            Assert.True(UcServer.WaitUntil(Function() Deleted(f.Grid, sCall)))
        End Using
        fx.Run(Sub() f.Close())
    End Sub

    <Fact> Public Sub SessionMonitorWaitsForTheNextSessionAndListsItsPackets()
        ' With SessionId "(", the label is expected to leave "(Id)" once the new connection c
        ' appears, and the test watches the Id it then shows.
        Dim f As frmSessMonitor = Open(New frmSessMonitor With {.SessionId = "("})
        Using c As New Client(srv.Port)
            Assert.True(UcServer.WaitUntil(Function() fx.Ui(Function() f.lblId.Text) <> "(Id)"))
            Dim sId As String = fx.Ui(Function() f.lblId.Text)
            ' Waits until the server has set Debug to 1 on that session before logging in, so the
            ' login and the request after it are recorded.
            Assert.True(UcServer.WaitUntil(Function() srv.Admin.Request("<Command>Get</Command><Entity>Session</Entity><Id>" & sId & "</Id>").Contains("<Debug>1</Debug>")))
            c.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
            Assert.True(UcServer.WaitUntil(Function() fx.Ui(Function() f.lblApplication.Text) = "Tests"))
            c.Request("<Command>Get</Command><Entity>Device</Entity>")
            ' Copies every cell value as a string on the window thread, so the test thread never
            ' touches the grid.
            Dim Rows = Function() fx.Ui(Function() f.Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells.Cast(Of DataGridViewCell).Select(Function(x) CStr(x.Value)).ToArray).ToArray)
            ' Waits for a Response row whose second column is "T2", then takes the matching
            ' Request row; Single throws if there are none or several.
            Assert.True(UcServer.WaitUntil(Function() Rows().Any(Function(r) r(0).EndsWith("Response") AndAlso r(1) = "T2")))
            Dim q As String() = Rows().Single(Function(r) r(0).EndsWith("Request") AndAlso r(1) = "T2")
            ' The fourth column holds the entity, in upper case.
            Assert.Equal("DEVICE", q(3))
            Assert.Contains("<Command>Get</Command>", q(4))
        End Using
        fx.Run(Sub() f.Close())
    End Sub

    ''' <summary>Answers the file dialog that the window thread shows next: types the path and presses its Open/Save button.</summary>
    Private Sub AnswerFileDialog(sPath As String)
        Dim dlg As Form = Nothing
        ' The dialog is open modally on the window thread; its modal loop still pumps messages, so
        ' this Invoke gets through while the dialog waits.
        Assert.True(UcServer.WaitUntil(Function()
                                           dlg = fx.Ui(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal))
                                           Return dlg IsNot Nothing
                                       End Function))
        fx.Run(Sub()
                   ' A breadth-first walk over the whole control tree: the children of each
                   ' control are added to the end of the list, and the loop stops once the index
                   ' reaches the list's length.
                   Dim all As New List(Of Control) From {dlg}
                   For i As Integer = 0 To Integer.MaxValue
                       If i >= all.Count Then Exit For
                       all.AddRange(all(i).Controls.Cast(Of Control))
                   Next
                   ' The first drop-down combo box is taken as the file-name box.
                   all.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = sPath
                   all.OfType(Of Button).First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
               End Sub)
    End Sub

    <Fact> Public Sub LayoutSavesTheTableWindowsAndOpensThemAgain()
        Dim t As frmTable = Open(New frmTable With {.Table = "Device", .Fields = "Id,ShortName"})
        Dim s As frmStatistic = Open(New frmStatistic With {.Table = "Call"})
        ' GetTempFileName creates an empty file whose path is used as the layout file; it is
        ' deleted at the end of the test.
        Dim sFile As String = IO.Path.GetTempFileName
        ' Setting the private file name through reflection lets Save write to the temporary file
        ' without opening a dialog.
        GetType(frmMain).GetField("sFilename", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(fx.Main, sFile)
        fx.Run(Sub()
                   ' PerformClick on a disabled menu item raises no Click, so the item is enabled
                   ' first.
                   fx.Main.SaveToolStripMenuItem.Enabled = True
                   fx.Main.SaveToolStripMenuItem.PerformClick()
                   ' The table window is closed after saving, so reopening the layout has to
                   ' create it again.
                   t.Close()
               End Sub)
        Dim layout As dbPacket = UCDatabase.StringToPacket(IO.File.ReadAllText(sFile))
        ' The file holds five sub-packets: four others and one for the table window, which is read
        ' through Form\Table.
        Assert.Equal(1, layout.SubPackets.Count - 4)
        Assert.Equal("Device", layout.Value("Form\Table"))
        ' BeginInvoke instead of Invoke, because Open shows a modal dialog and Invoke would block
        ' until that dialog closed; this way AnswerFileDialog can answer it.
        fx.Main.BeginInvoke(New Action(Sub() fx.Main.OpenLayoutToolStripMenuItem.PerformClick()))
        AnswerFileDialog(sFile)
        Dim tables As frmTable() = Nothing
        Assert.True(UcServer.WaitUntil(Function()
                                           tables = fx.Ui(Function() fx.Main.MdiChildren.OfType(Of frmTable).ToArray)
                                           ' Exactly one table window must be open, the reopened
                                           ' one, and it must have a MonitorId, which shows its
                                           ' monitor has started.
                                           Return tables.Length = 1 AndAlso Len(tables(0).MonitorId) > 0
                                       End Function))
        Assert.Equal("Id,ShortName", tables(0).Fields)
        ' Two columns, one for each of the saved fields "Id,ShortName".
        Assert.Equal(2, fx.Ui(Function() tables(0).Grid.ColumnCount))
        fx.Run(Sub()
                   tables(0).Close()
                   s.Close()
               End Sub)
        IO.File.Delete(sFile)
    End Sub
End Class
