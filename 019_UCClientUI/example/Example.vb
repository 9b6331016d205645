''' <summary>
''' The host's part of a client program, as the client executables (not in the repository) do it:
''' start the library with the settings, put up the tray menu, place the call page on a form and
''' pass the actions the controls raise on to the device.
''' Usage: UCClientUIExample server[:port] user password
''' </summary>
Public Module Example
    Public MainForm As Form
    Public CallPage As CallPage2
    Public WithEvents Tray As TrayMenu

    <STAThread>
    Public Sub Main(ByVal args() As String)
        Application.EnableVisualStyles()
        Dim xConfig As New dbPacket("Settings")
        xConfig.Value("Machine\Server") = IIf(args.Length > 0, args(0), "127.0.0.1")
        xConfig.Value("Machine\UserMode") = "SIMPLE"
        xConfig.Value("User\Username") = IIf(args.Length > 1, args(1), "")
        xConfig.Value("User\Password") = IIf(args.Length > 2, args(2), "")
        Start(xConfig)
        Application.Run(MainForm)
    End Sub

    ''' <summary>
    ''' Starts the library and its controls; bWait connects before returning.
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

        UCClientUi.Initialize("UC Client", "CLIENT", xConfig, bWait)

        Dim xMenu As New dbPacket("Menu")
        For Each sType As String In New String() {"MAKECALL", "SEPARATOR", "PROFILE", "FEATURE", "SEPARATOR", "HELP"}
            xMenu.Append(New dbPacket("Item", "Type=" & sType))
        Next
        Tray.Initialize("UC Client", xMenu, UCClientUi.Device)
        CallPage.Initialize(UCClientUi.Device)
    End Sub

    ''' <summary>
    ''' The actions the tray menu leaves to the host (the controls' actions reach it through
    ''' UCClientUi.RaiseAction, and it carries out the call commands itself): dialling goes to the
    ''' device; this host has no other screens to open.
    ''' </summary>
    Public Sub Tray_DoAction(ByVal sAction As String, ByVal xValues As dbPacket) Handles Tray.DoAction
        Select Case UCase(Strings.Left(sAction, InStr(sAction & "(", "(") - 1))
            Case "DIAL"
                CType(UCClientUi.Device, Interfaces.IDeviceTelephony).MakeCall(UCClientUi.GetParam(sAction, "Destination"), "")
        End Select
    End Sub
End Module
