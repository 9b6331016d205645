' Runs the MDI main window of a viewer that keeps a client session to a server and hosts table,
' statistic and session-monitor child windows. On load it registers itself in gfrmMain, may take
' the server name from the command line, and starts an auto-connecting session. A timer then
' retries the connection while it is down, and Connected shows the state in the title bar. Layouts
' are saved and reopened as XML built with dbPacket: a root packet holds the main window bounds,
' plus one "Form" subpacket per table window. sFilename is shared by open, save and save-as, so
' plain Save writes to the last chosen file.
Imports System.Xml
Imports UCClient
Imports System.IO

Public Class frmMain

    ''' <summary>
    ''' Has the same signature as Connected, so Connected can be wrapped in this delegate.
    ''' </summary>
    Public Delegate Sub Connected_Delegate(bConn As Boolean)

    ''' <summary>
    ''' Holds the path of the current layout file. It stays Nothing until a layout is opened or a
    ''' save-as succeeds, and it pre-fills both file dialogs.
    ''' </summary>
    Dim sFilename As String

    Public Sub Connected(bConn As Boolean)
        ' Every handler here uses this pattern. The GoTo skips the handler on a normal run; on a
        ' runtime error, DealError gets the message tagged with the method name, and Resume Next
        ' carries on after the failing statement.
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  frmMain.Connected")
        Resume Next
L1:
        ' Only changes the window caption; this method has no other effect.
        If bConn = True Then
            Text = "UC Viewer: Connected"
        Else
            Text = "UC Viewer: Disconnected"
        End If

    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  frmMain.Load")
        Resume Next
L1:
        gfrmMain = Me
        If My.Application.CommandLineArgs.Count > 0 Then
            ' An argument containing a dash counts as an option, not a server. For example,
            ' "host1" replaces sServer but "-x" leaves it unchanged.
            If InStr(My.Application.CommandLineArgs(0), "-") = 0 Then
                sServer = My.Application.CommandLineArgs(0)
            End If
        End If

        ' Starts the session with whatever sServer holds at this point, so the command-line
        ' override must come first.
        scSession.AutoConnectService(sServer, "UC Viewer", "SVC", "")
    End Sub

    Private Sub NewWindow_Click(sender As Object, e As EventArgs) Handles NewWindow.Click
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  frmMain.NewWindow_Click")
        Resume Next
L1:

        Dim frmT As New frmTable
        frmT.MdiParent = Me
        frmT.Show()
    End Sub

    Private Sub CascadeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CascadeToolStripMenuItem.Click
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  frmMain.CascadeToolStripMenuItem_Click")
        Resume Next
L1:

        LayoutMdi(MdiLayout.Cascade)
    End Sub

    Private Sub TilehorizontallyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TilehorizontallyToolStripMenuItem.Click
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  frmMain.TilehorizontallyToolStripMenuItem_Click")
        Resume Next
L1:

        LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    Private Sub TileverticallyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TileverticallyToolStripMenuItem.Click
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  frmMain.TileverticallyToolStripMenuItem_Click")
        Resume Next
L1:

        LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Private Sub About_Click(sender As Object, e As EventArgs) Handles mnuAbout.Click
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  frmMain.About_Click")
        Resume Next
L1:

        Dim frmA As New frmAbout
        frmA.Show(Me)
    End Sub

    Private Sub OpenLayoutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenLayoutToolStripMenuItem.Click
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  frmMain.OpenLayoutToolStripMenuItem_Click")
        Resume Next
L1:

        'Come from a file
        Dim xdDoc As New XmlDocument
        Dim subDB As dbPacket

        OpenDlg.FileName = sFilename
        ' Cancelling returns before any window is closed or sFilename changes.
        If OpenDlg.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

        ' A filename is about to exist, so plain Save becomes usable.
        SaveToolStripMenuItem.Enabled = True

        Dim frmT As frmTable
        ' Closes only frmTable children; statistic and session-monitor windows stay open and are
        ' not part of the layout.
        For Each frmT In MdiChildren.OfType(Of frmTable)
            frmT.Close()
        Next

        sFilename = OpenDlg.FileName
        xdDoc.Load(sFilename)
        Dim db As New dbPacket(xdDoc.DocumentElement)
        ' Missing values fall back to the defaults given. For example, a layout without Height
        ' gives the main window a height of 2000.
        Top = db.Value("Top", 0)
        Left = db.Value("Left", 0)
        Height = db.Value("Height", 2000)
        Width = db.Value("Width", 5000)
        For Each subDB In db.SubPackets
            ' The name match ignores case, so "Form" and "FORM" both create a window. Subpackets
            ' with any other name are skipped.
            If UCase(subDB.Name) = "FORM" Then
                frmT = New frmTable
                frmT.Top = subDB.Value("Top", 0)
                frmT.Left = subDB.Value("Left", 0)
                frmT.Height = subDB.Value("Height", 100)
                frmT.Width = subDB.Value("Width", 300)
                frmT.Table = subDB.Value("Table", "")
                frmT.Monitor = subDB.Value("Monitor", 0)
                frmT.Filter = subDB.Value("Filter", "")
                frmT.Fields = subDB.Value("Fields", "")
                ' Every setting is assigned before MdiParent and Show below.
                frmT.SnapshotSecs = subDB.Value("SnapshotSecs", 3)

                frmT.MdiParent = Me
                frmT.Show()
            End If
        Next

    End Sub

    Private Sub SaveLayoutasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveLayoutasToolStripMenuItem.Click
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  frmMain.OpenLayoutToolStripMenuItem_Click")
        Resume Next
L1:

        SaveDlg.FileName = sFilename
        If SaveDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            sFilename = SaveDlg.FileName
            ' Reuses plain Save to write the layout to the newly chosen path.
            SaveToolStripMenuItem_Click(sender, e)
        End If
    End Sub

    Private Sub SaveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveToolStripMenuItem.Click
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  frmMain.OpenLayoutToolStripMenuItem_Click")
        Resume Next
L1:

        SaveToolStripMenuItem.Enabled = True

        ' The root is named "Layout" and each child "Form". This matches the case-insensitive
        ' "FORM" check when the file is reopened.
        Dim db As New dbPacket("Layout")

        db.Value("Top") = Me.Top
        db.Value("Left") = Me.Left
        db.Value("Height") = Me.Height
        db.Value("Width") = Me.Width

        Dim frmT As frmTable
        Dim subDB As dbPacket
        For Each frmT In MdiChildren.OfType(Of frmTable)
            subDB = New dbPacket("Form")
            subDB.Value("Top") = frmT.Top
            subDB.Value("Left") = frmT.Left
            subDB.Value("Height") = frmT.Height
            subDB.Value("Width") = frmT.Width
            subDB.Value("Table") = frmT.Table
            subDB.Value("Monitor") = frmT.Monitor
            subDB.Value("Filter") = frmT.Filter
            subDB.Value("Fields") = frmT.Fields
            subDB.Value("SnapshotSecs") = frmT.SnapshotSecs
            db.Append(subDB)
        Next

        ' FileMode.Create replaces any existing file at this path. UTF8.GetBytes adds no
        ' byte-order mark.
        Dim FS As New FileStream(sFilename, FileMode.Create)
        Dim b() As Byte = System.Text.Encoding.UTF8.GetBytes(db.OuterXml)
        FS.Write(b, 0, b.Length)
        FS.Close()

    End Sub

    ''' <summary>
    ''' End stops the whole process at once; it does not close each form in turn.
    ''' </summary>
    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  frmMain.ExitToolStripMenuItem_Click")
        Resume Next
L1:

        End
    End Sub

    Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles Timer.Tick
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  frmMain.Timer_Tick")
        Resume Next
L1:

        ' Retries on every tick while the session is down, using the same sServer that was chosen
        ' at load.
        If Not scSession.Connected Then scSession.Connect(sServer, "Connect")
    End Sub

    Private Sub NewStatistic_Click(sender As Object, e As EventArgs) Handles NewStatistic.Click
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  frmMain.NewStatistic_Click")
        Resume Next
L1:

        Dim frmS As New frmStatistic
        frmS.MdiParent = Me
        frmS.Show()
    End Sub

    Private Sub NewSession_Click(sender As Object, e As EventArgs) Handles NewSession.Click
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  frmMain.NewSession_Click")
        Resume Next
L1:

        Dim frmSM As New frmSessMonitor
        frmSM.MdiParent = Me
        frmSM.Show()
    End Sub
End Class
