''' <summary>
''' The host's part of a client program, as the client executables (not in the repository) do it:
''' start the library with the settings, put up the tray menu, place the call page on a form and
''' pass the actions the controls raise on to the device.
''' With -admin it logs in as the admin program (041) does instead (AutoLogin, resource ADMINISTRATOR)
''' and places the controls that need only the session: presence, call history, contacts, and the
''' pickers in a menu.
''' Usage: UCClientUIExample [-admin] server[:port] user password
''' </summary>
Public Module Example
    Public MainForm As Form
    Public CallPage As CallPage2
    Public WithEvents Tray As TrayMenu
    Public Config As dbPacket

    <STAThread>
    Public Sub Main(ByVal args() As String)
        Application.EnableVisualStyles()
        Dim lArgs As New List(Of String)(args)
        Dim bAdmin As Boolean = lArgs.Remove("-admin")
        lArgs.RemoveAll(Function(s) s.StartsWith("-"))
        Config = New dbPacket("Settings")
        Config.Value("Machine\Server") = IIf(lArgs.Count > 0, lArgs(0), "127.0.0.1")
        Config.Value("Machine\UserMode") = "SIMPLE"
        Config.Value("User\Username") = IIf(lArgs.Count > 1, lArgs(1), "")
        Config.Value("User\Password") = IIf(lArgs.Count > 2, lArgs(2), "")
        If bAdmin Then
            If Not StartAdmin(Config).Success Then Exit Sub
        Else
            Start(Config, True)
        End If
        Application.Run(MainForm)
    End Sub

    ''' <summary>
    ''' Starts the library and its controls; bWait connects before returning (on this thread, so
    ''' that the tray's balloons show under Mono, which shows none from another thread).
    ''' </summary>
    Public Sub Start(ByVal xConfig As dbPacket, Optional ByVal bWait As Boolean = False)
        MainForm = New Form
        MainForm.Text = "UC Client"
        MainForm.ClientSize = New Size(420, 560)
        Tray = New TrayMenu
        MainForm.Controls.Add(Tray)
        CallPage = New CallPage2
        CallPage.Dock = DockStyle.Fill
        MainForm.Controls.Add(CallPage)
        AddHandler CallPage.DoAction, AddressOf UCClientUi.RaiseAction
        MainForm.CreateControl()

        Dim xMenu As New dbPacket("Menu")
        For Each sType As String In New String() {"MAKECALL", "SEPARATOR", "PROFILE", "FEATURE", "SEPARATOR", "HELP"}
            xMenu.Append(New dbPacket("Item", "Type=" & sType))
        Next
        xMenu.Append(New dbPacket("Item", "Type=CUSTOM,Text=Settings,Action=Settings"))
        ' The tray first, with the session's device, so that the log-in's balloons have an icon.
        Tray.Initialize("UC Client", xMenu, UCClientUi.Session.CommonDevice)
        UCClientUi.Initialize("UC Client", "CLIENT", xConfig, bWait)
        CallPage.Initialize(UCClientUi.Device)
    End Sub

    ''' <summary>
    ''' The actions the tray menu leaves to the host (the controls' actions reach it through
    ''' UCClientUi.RaiseAction, and it carries out the call commands itself): dialling goes to the
    ''' device, Settings opens the settings dialog and keeps what it returns.
    ''' </summary>
    Public Sub Tray_DoAction(ByVal sAction As String, ByVal xValues As dbPacket) Handles Tray.DoAction
        Select Case UCase(Strings.Left(sAction, InStr(sAction & "(", "(") - 1))
            Case "DIAL"
                CType(UCClientUi.Device, Interfaces.IDeviceTelephony).MakeCall(UCClientUi.GetParam(sAction, "Destination"), "")
            Case "SETTINGS"
                Dim r As dbResult = UCClientUi.Configure("UC Client", Config)
                If r.Success Then Config = r.Packet
        End Select
    End Sub

    ''' <summary>
    ''' Logs in as the admin program does and places the controls that read the server through the
    ''' session alone; the pickers are in the menu and show what was picked.
    ''' </summary>
    Public Function StartAdmin(ByVal xConfig As dbPacket) As dbResult
        UCClientUi.InitializeLocal("UC Client", xConfig)
        Dim r As dbResult = UCClientUi.AutoLogin(xConfig.Value("Machine\Server"), "UC Client", xConfig.Value("User\Username"), xConfig.Value("User\Password"), "ADMINISTRATOR")
        If Not r.Success Then Return r
        ' The peers picker reads through the common device, which reads through the session.
        UCClientUi.devCommon.SetProperty("Session", UCClientUi.Session)

        MainForm = New Form
        MainForm.Text = "UC Client (administrator)"
        MainForm.ClientSize = New Size(760, 560)
        Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
        Dim presence As New PresenceList
        Dim history As New CallHistory
        Dim contacts As New Contacts
        For Each c As Control In New Control() {presence, history, contacts}
            Dim page As New TabPage(c.GetType.Name)
            c.Dock = DockStyle.Fill
            page.Controls.Add(c)
            tabs.TabPages.Add(page)
        Next
        Dim menu As New MenuStrip
        menu.Items.Add("Settings", Nothing, Sub() UCClientUi.Configure("UC Client", Config))
        menu.Items.Add("Select user", Nothing, Sub() ShowPicked(UCClientUi.SelectEntity("USER", "Select a user", Nothing)))
        menu.Items.Add("Select group", Nothing, Sub() ShowPicked(UCClientUi.SelectGroup("Select a group")))
        menu.Items.Add("Select peers", Nothing, Sub() ShowPicked(UCClientUi.SelectPeers("USER", Nothing, True)))
        MainForm.Controls.Add(tabs)
        MainForm.Controls.Add(menu)
        ' Once the form is shown, each on its page in view, so that the controls lay out at their size.
        AddHandler MainForm.Shown, Sub()
                                       tabs.SelectedIndex = 2
                                       contacts.Initialize(New dbFilter("All"))
                                       tabs.SelectedIndex = 1
                                       history.Initialize("CallHistory", New dbFilter("All"))
                                       tabs.SelectedIndex = 0
                                       presence.Initialize("DEVICE", New dbFilter("All"))
                                   End Sub
        Return r
    End Function

    Private Sub ShowPicked(ByVal r As dbResult)
        Dim sPicked As String = r.ErrorCode
        If r.Success Then
            sPicked = r.Packet.Value("Name", "")
            For Each xEntity As dbPacket In r.Packet.SubPacket("Entities").SubPackets
                sPicked &= xEntity.Value("Name", "") & ";"
            Next
        End If
        MainForm.Text = "UC Client (administrator): " & sPicked
    End Sub
End Module
