Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms
Imports UCClient
Imports Xunit

''' <summary>The viewer as it runs: frmMain on a window thread of its own, its session on a fake server.</summary>
Public Class ViewerFixture
    Implements IDisposable
    Public ReadOnly Server As New FakeUcServer
    Public Main As frmMain

    Public Sub New()
        sServer = "127.0.0.1:" & Server.Port
        Dim ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                Main = New frmMain
                                AddHandler Main.Shown, Sub() ready.Set()
                                Application.Run(Main)
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ready.WaitOne(20000)
    End Sub

    ''' <summary>Runs f on the window thread.</summary>
    Public Function Ui(Of T)(f As Func(Of T)) As T
        Return CType(Main.Invoke(f), T)
    End Function

    Public Sub Run(a As Action)
        Main.Invoke(a)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Dispose()
    End Sub
End Class

Public Class ViewerTests
    Implements IClassFixture(Of ViewerFixture)
    Private ReadOnly fx As ViewerFixture
    Private ReadOnly srv As FakeUcServer

    Public Sub New(f As ViewerFixture)
        fx = f
        srv = f.Server
    End Sub

    Private Function Open(Of T As Form)(f As T) As T
        fx.Run(Sub()
                   f.MdiParent = fx.Main
                   f.Show()
               End Sub)
        Return f
    End Function

    Private Function MonitorOf(sEntity As String) As String
        Return CStr(srv.WaitFor("Monitor", sEntity).Value("MonitorId"))
    End Function

    Private Sub Push(sMonitorId As String, sEvent As String, sId As String, Optional sValues As String = "")
        srv.Send("<Packet Type=""Event""><Event>" & sEvent & "</Event><MonitorId>" & sMonitorId & "</MonitorId><Id>" & sId & "</Id><Values><Id>" & sId & "</Id>" & sValues & "</Values></Packet>")
    End Sub

    Private Function Cell(g As DataGridView, iRow As Integer, iCol As Integer) As DataGridViewCell
        Return fx.Ui(Function() If(g.Rows.Count > iRow, g.Rows(iRow).Cells(iCol), Nothing))
    End Function

    <Fact> Public Sub StartLogsInAsServiceShowsTheLinkAndReconnects()
        Assert.Equal("UC Viewer", srv.WaitFor("LoginService").Value("Application"))
        Assert.True(FakeUcServer.WaitUntil(Function() fx.Ui(Function() fx.Main.Text) = "UC Viewer: Connected"))
        SyncLock srv.Received
            srv.Received.Clear()
        End SyncLock
        srv.Drop()
        Assert.True(FakeUcServer.WaitUntil(Function() fx.Ui(Function() fx.Main.Text) = "UC Viewer: Disconnected"))
        Assert.NotNull(srv.WaitFor("LoginService"))
        Assert.True(FakeUcServer.WaitUntil(Function() fx.Ui(Function() fx.Main.Text) = "UC Viewer: Connected"))
    End Sub

    <Fact> Public Sub MonitorWindowColoursRowsAsTheyAreAddedUpdatedAndRemoved()
        Dim f As frmTable = Open(New frmTable With {.Table = "Device", .Fields = "Id,ShortName,State"})
        Dim sMon As String = MonitorOf("Device")
        Assert.Equal(f.MonitorId, sMon)
        Push(sMon, "ADD", "d1", "<ShortName>201</ShortName>")
        Assert.True(FakeUcServer.WaitUntil(Function() Cell(f.Grid, 0, 1)?.Value = "201"))
        Assert.Equal("", Cell(f.Grid, 0, 2).Value)
        Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb, Cell(f.Grid, 0, 1).Style.BackColor.ToArgb)
        Push(sMon, "UPDATE", "d1", "<ShortName>202</ShortName>")
        Assert.True(FakeUcServer.WaitUntil(Function() Cell(f.Grid, 0, 1).Value = "202"))
        Assert.Equal(Color.Yellow, Cell(f.Grid, 0, 1).Style.BackColor)
        Push(sMon, "REMOVE", "d1")
        Assert.True(FakeUcServer.WaitUntil(Function() fx.Ui(Function() f.Grid.Rows(0).HeaderCell.Value) = "Deleted"))
        Assert.Equal(Color.Red, Cell(f.Grid, 0, 0).Style.BackColor)
        fx.Run(Sub() f.Close())
    End Sub

    <Fact> Public Sub SnapshotIsRefreshedWithTheDifferencesDrawn()
        Dim iGets As Integer = 0
        srv.Reply = Function(p)
                        If UCase(p.Value("Command")) <> "GET" OrElse UCase(p.Value("Entity")) <> "CALL" Then Return Nothing
                        iGets += 1
                        Return UCDatabase.StringToPacket("<Packet><Result>SUCCESS</Result><Entities>" &
                            If(iGets = 1, "<Entity><Id>c1</Id><State>RINGING</State></Entity><Entity><Id>c2</Id><State>RINGING</State></Entity>",
                                          "<Entity><Id>c1</Id><State>CONNECTED</State></Entity><Entity><Id>c3</Id><State>DIALING</State></Entity>") & "</Entities></Packet>")
                    End Function
        Dim f As frmTable = Open(New frmTable With {.Table = "Call", .Monitor = False, .Fields = "Id,State", .SnapshotSecs = 1})
        Assert.True(FakeUcServer.WaitUntil(Function() iGets >= 2 AndAlso fx.Ui(Function() f.Grid.Rows.Count) = 3))
        Dim g As DataGridView = f.Grid
        Assert.Equal("CONNECTED", Cell(g, 0, 1).Value)
        Assert.Equal(Color.Yellow, Cell(g, 0, 1).Style.BackColor)
        Assert.Equal("Deleted", fx.Ui(Function() g.Rows(1).HeaderCell.Value))
        Assert.Equal(Color.Red, Cell(g, 1, 0).Style.BackColor)
        Assert.Equal("c3", UCase(Cell(g, 2, 0).Value).ToLower)
        Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb, Cell(g, 2, 0).Style.BackColor.ToArgb)
        srv.Reply = Nothing
        fx.Run(Sub() f.Close())
    End Sub

    <Fact> Public Sub StatisticWindowFollowsTheCallsOfItsEntity()
        srv.Reply = Function(p) If(UCase(p.Value("Command")) = "GETSCHEMA", UCDatabase.StringToPacket("<Packet><Result>SUCCESS</Result><Schema><Field>Id</Field><Field>State</Field></Schema></Packet>"), Nothing)
        Dim f As frmStatistic = Open(New frmStatistic With {.Table = "Connection"})
        Dim sMon As String = MonitorOf("Connection")
        Assert.Equal(2, fx.Ui(Function() f.Grid.ColumnCount))
        Push(sMon, "ADD", "k1", "<State>RINGING</State>")
        Assert.True(FakeUcServer.WaitUntil(Function() Cell(f.Grid, 0, 1)?.Value = "RINGING"))
        Push(sMon, "REMOVE", "k1")
        Assert.True(FakeUcServer.WaitUntil(Function() fx.Ui(Function() f.Grid.Rows(0).HeaderCell.Value) = "Deleted"))
        srv.Reply = Nothing
        fx.Run(Sub() f.Close())
    End Sub

    <Fact> Public Sub SessionMonitorWaitsForTheNextSessionAndListsItsPackets()
        Dim f As frmSessMonitor = Open(New frmSessMonitor With {.SessionId = "("})
        Dim sMon As String = MonitorOf("SESSION")
        Push(sMon, "ADD", "S2", "<Application>UCHttp</Application>")
        Dim d As dbPacket = srv.WaitFor("Debug", "Session")
        Assert.Equal("S2", d.Value("Filter\Id"))
        Assert.Equal(sMon, d.Value("MonitorId"))
        srv.Send("<Packet><Event>DEBUG</Event><MonitorId>" & sMon & "</MonitorId><Direction>Request</Direction><Values><Debug><Command>Get</Command><Entity>Device</Entity><RequestId>7</RequestId></Debug></Values></Packet>")
        Assert.True(FakeUcServer.WaitUntil(Function() fx.Ui(Function() f.Grid.Rows.Count) > 0 AndAlso Cell(f.Grid, 0, 3).Value = "DEVICE"))
        Assert.Equal("7", Cell(f.Grid, 0, 1).Value)
        Assert.Contains("<Command>Get</Command>", CStr(Cell(f.Grid, 0, 4).Value))
        fx.Run(Sub() f.Close())
    End Sub

    ''' <summary>Answers the file dialog that the window thread shows next: types the path and presses its Open/Save button.</summary>
    Private Sub AnswerFileDialog(sPath As String)
        Dim dlg As Form = Nothing
        Assert.True(FakeUcServer.WaitUntil(Function()
                                               dlg = fx.Ui(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal))
                                               Return dlg IsNot Nothing
                                           End Function))
        fx.Run(Sub()
                   Dim all As New List(Of Control) From {dlg}
                   For i As Integer = 0 To Integer.MaxValue
                       If i >= all.Count Then Exit For
                       all.AddRange(all(i).Controls.Cast(Of Control))
                   Next
                   all.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = sPath
                   all.OfType(Of Button).First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
               End Sub)
    End Sub

    <Fact> Public Sub LayoutSavesTheTableWindowsAndOpensThemAgain()
        Dim t As frmTable = Open(New frmTable With {.Table = "Device", .Fields = "Id,ShortName"})
        srv.Reply = Function(p) If(UCase(p.Value("Command")) = "GETSCHEMA", UCDatabase.StringToPacket("<Packet><Result>SUCCESS</Result><Schema><Field>Id</Field></Schema></Packet>"), Nothing)
        Dim s As frmStatistic = Open(New frmStatistic With {.Table = "Call"})
        Dim sFile As String = IO.Path.GetTempFileName
        GetType(frmMain).GetField("sFilename", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(fx.Main, sFile)
        fx.Run(Sub()
                   fx.Main.SaveToolStripMenuItem.Enabled = True
                   fx.Main.SaveToolStripMenuItem.PerformClick()
                   t.Close()
               End Sub)
        Dim layout As dbPacket = UCDatabase.StringToPacket(IO.File.ReadAllText(sFile))
        Assert.Equal(1, layout.SubPackets.Count - 4)
        Assert.Equal("Device", layout.Value("Form\Table"))
        fx.Main.BeginInvoke(New Action(Sub() fx.Main.OpenLayoutToolStripMenuItem.PerformClick()))
        AnswerFileDialog(sFile)
        Dim tables As frmTable() = Nothing
        Assert.True(FakeUcServer.WaitUntil(Function()
                                               tables = fx.Ui(Function() fx.Main.MdiChildren.OfType(Of frmTable).ToArray)
                                               Return tables.Length = 1 AndAlso Len(tables(0).MonitorId) > 0
                                           End Function))
        Assert.Equal("Id,ShortName", tables(0).Fields)
        Assert.Equal(2, fx.Ui(Function() tables(0).Grid.ColumnCount))
        srv.Reply = Nothing
        fx.Run(Sub()
                   tables(0).Close()
                   s.Close()
               End Sub)
        IO.File.Delete(sFile)
    End Sub
End Class
