' Startup form that picks the interface language, loads branding and translations, then connects
' in one of three ways. The special or Tapi build shows a server box, MDI mode connects to the
' service and hides, and the standard build logs in to a remote server or checks the local service
' first. Connecting is asynchronous: btnStart_Click and btnConnect_Click begin a connect, and
' Connected takes a dbResult, opening gfrmMain or queuing ConnectRetry. Handlers share gServer,
' gProductName and gMdiCommand. Each handler's error branch calls DealError and resumes at the
' next statement, so a failing step is skipped.
Imports UCClient
Imports System.Threading
Imports System.Threading.Thread
Imports System.ServiceProcess

Public Class frmLoad
        Inherits System.Windows.Forms.Form
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" _
      (ByVal hWnd As Integer, ByVal wMsg As Short, _
       ByVal wParam As UShort, ByVal lParam As Integer) As Integer

    Friend Sub frmLoad_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo er

        Dim Ass As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()

        UCClientUI.UCClientUi.CheckNotTurkish()

        gfrmLoad = Me

        ' The language from the registry comes first, and a -Language= switch below can override
        ' it.
        gDefaultLanguage = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Language", "UC", "")

        ' The process command line is appended after a space, so later searches cover both the
        ' existing gMdiCommand text and the real arguments.
        gMdiCommand = gMdiCommand & " " & Command()
        If InStr(gMdiCommand, "-Language=", CompareMethod.Text) > 0 Then
            ' Example: for "srv1 -Language=de -x", Mid gives "de -x" and Left cuts at the first
            ' space to give "de". Appending " " lets a switch at the very end, such as "fr", still
            ' yield "fr".
            gDefaultLanguage = Mid$(gMdiCommand, InStr(gMdiCommand, "-Language=", CompareMethod.Text) + 10)
            gDefaultLanguage = Strings.Left(gDefaultLanguage, InStr(gDefaultLanguage & " ", " ") - 1)
        End If

        ' Assembly loads that fail in this domain are passed to CurrentDomain_AssemblyResolve.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CurrentDomain_AssemblyResolve

        libBranding.LoadBranding()
        ' Used only when neither the registry nor the switch gave a language: DefaultLanguage
        ' branding text, then ConfigLanguage, then the translator's default.
        If Len(gDefaultLanguage) = 0 Then gDefaultLanguage = libBranding.GetBrandingText("DefaultLanguage", libBranding.GetBrandingText("ConfigLanguage", UCClientUI.UCClientUi.gTranslate.GetDefaultLanguage))
        ' In MDI mode gfrmMain is not created here, which is why the icon line below tests it for
        ' Nothing.
        If gRunAsMdi = False Then gfrmMain = New frmMain
        Dim lIcon As Bitmap = libBranding.GetBrandingImage("UCCONFIG32")
        If Not lIcon Is Nothing Then
            Me.Icon = Drawing.Icon.FromHandle(lIcon.GetHicon())
            If gfrmMain IsNot Nothing Then gfrmMain.Icon = Drawing.Icon.FromHandle(lIcon.GetHicon())
        End If

        Dim lRes As UCClient.dbResult
        Dim lPacket As New dbPacket
        ' InitializeLocal receives the chosen language in a dbPacket under the key "Language".
        lPacket.Value("Language") = gDefaultLanguage
        UCClientUI.UCClientUi.InitializeLocal(gProductName, lPacket)
        ' The country falls back from DefaultCountry to ConfigCountry and then to "44".
        gDefaultCountry = libBranding.GetBrandingText("DefaultCountry", libBranding.GetBrandingText("ConfigCountry", "44"))
        UCClientUI.UCClientUi.Translate(Me)
        UCClientUI.UCClientUi.Translate(gfrmMain)

        InitVars()

        ' Val of the Beta value, which defaults to "0" when missing; any nonzero number sets
        ' gBeta.
        If Not (Val(My.Computer.Registry.GetValue( _
          "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", _
         "Beta", "0")) = 0) Then gBeta = True

        ' Special branding uses ConfigCaption as the title, or else the ConfigSpecial text itself.
        ' It shows the Tapi panel with the saved server, which defaults to "local".
        If Len(libBranding.GetBrandingText("ConfigSpecial", "")) <> 0 Then
            gProductName = libBranding.GetBrandingText("ConfigCaption", libBranding.GetBrandingText("ConfigSpecial", ""))
            Me.Text = gProductName

            pnlStandard.Visible = False
            pnlTapi.Visible = True
            Me.Height = 80
            txtServer.Text = My.Computer.Registry.GetValue( _
          "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", _
         "Server", "local")

        Else
            ' Without special branding, Tapi mode is chosen when the file name of the running
            ' assembly contains "Tapi", ignoring case.
            If InStr(FileEnd(Ass.CodeBase), "Tapi", CompareMethod.Text) > 0 Then
                gProductName = "UC Tapi " & _
                QT("Configuration", False, "", "")
                Me.Text = gProductName
                pnlStandard.Visible = False
                pnlTapi.Visible = True
                Me.Height = 80
                txtServer.Text = My.Computer.Registry.GetValue( _
              "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", _
             "Server", "local")

            Else
                pnlStandard.Visible = True
                pnlTapi.Visible = False
                Me.Height = 80

                ' The server is whatever comes before the first " -". Appending " -" guarantees a
                ' match, so " srv1 -noservice" gives "srv1" and a plain " srv1" gives "srv1" too.
                ' A "." means the local machine.
                gServer = Trim$(Mid$(gMdiCommand, 1, InStr(gMdiCommand & " -", " -") - 1))
                If gServer = "." Then gServer = ""

                ' MDI mode stores the service connect result in gMdiRes and skips the rest of the
                ' flow.
                If gRunAsMdi Then
                    gMdiRes = gSession.AutoConnectService(gServer, gProductName, "SVC", "")
                    Me.Hide()
                    Return
                End If

                Dim ID As System.Security.Principal.WindowsIdentity
                Dim Principal As System.Security.Principal.WindowsPrincipal

                If Len(gServer) > 0 Then
                    ' Running remote
                    If InStr(Command(), "-tenantmaster", CompareMethod.Text) > 0 Then
                        gServer = ""
                        lRes = gSession.AutoConnectService(gServer, gProductName, "SVC", "")
                    Else
                        lRes = UCClientUI.UCClientUi.AutoLogin(gServer, gProductName, "", "", "ADMINISTRATOR")
                    End If

                    ' Any failure ends the application, but the message is skipped when the code
                    ' is NOERROR.
                    If lRes.Success = False Then
                        If lRes.ErrorCode <> "NOERROR" Then
                            MsgBox(QT("Could not connect to server", False, "", "") & ": " & gServer & vbCrLf & vbCrLf & lRes.ErrorText, vbCritical, gAppDisplayName)
                        End If
                        End
                    End If

                    gfrmMain.Show()
                    Me.Close()

                ElseIf InStr(gMdiCommand, "-noservice", CompareMethod.Text) > 0 Then
                    btnStart_Click(Nothing, Nothing)

                ElseIf serviceUC.Status = ServiceControllerStatus.Stopped Then
                    Label1.Text = QT("The <1> server is not running.", False, libBranding.GetBrandingText("SuiteDisplayName", "Go Connect"), "")
                    btnStart.Visible = True
                    Me.Height = 100

                    ID = System.Security.Principal.WindowsIdentity.GetCurrent()
                    Principal = New System.Security.Principal.WindowsPrincipal(ID)
                    If Not (Principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)) Then
                        btnStart.FlatStyle = FlatStyle.System
                        SendMessage(btnStart.Handle, Win32.BCM_SETSHIELD, 0&, -1&)
                    End If
                Else
                    btnStart_Click(Nothing, Nothing)
                End If
            End If
        End If


        Exit Sub
er:     DealError(Err.Description & "  @  " & "frmLoad.Load")
        Resume Next

    End Sub

    ''' <summary>
    ''' Load also calls this directly with Nothing arguments, both for -noservice and when the
    ''' service is already running.
    ''' </summary>
    Private Sub btnStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
      Handles btnStart.Click

        ' Only the error branch sets lError. Resume Next then continues to the label code, which
        ' shows the "administrator" hint.
        Dim lError As String = ""
        On Error GoTo er

        ' "net start UCServer" runs elevated. Process.Start returns without waiting, so the
        ' connect below begins at once.
        If InStr(gMdiCommand, "-noservice", CompareMethod.Text) <= 0 AndAlso serviceUC.Status = ServiceControllerStatus.Stopped Then
            Dim lStart As New System.Diagnostics.ProcessStartInfo("Net")
            lStart.Arguments = "Start UCServer"
            lStart.UseShellExecute = True
            lStart.Verb = "runas"
            System.Diagnostics.Process.Start(lStart)
        End If

        Me.Height = 115
        If Len(lError) > 0 Then
            Label1.Text = lError & vbCrLf & QT("Try again as an administrator.", False, "", "")
        Else
            Label1.Text = QT("Connecting to <1> server...", False, libBranding.GetBrandingText("SuiteDisplayName", "Go Connect"), "")
        End If
        btnStart.Visible = False
        btnClose.Visible = True
        Progress.Visible = True

        ' A tenant id of "*" or an empty server connects to the local service. A named server uses
        ' AutoConnect as ADMINISTRATOR.
        If gTenantId = "*" Then
            gServer = ""
            gSession.AutoConnectService(gServer, gProductName, "SVC", "", "CONNECT")
        ElseIf Len(gServer) = 0 Then
            gSession.AutoConnectService(gServer, gProductName, "SVC", "", "CONNECT")
        Else
            gSession.AutoConnect(gServer, gProductName, "", "", "ADMINISTRATOR", "CONNECT")
        End If

        Exit Sub
er:     lError = Err.Description
        DealError(lError & "  @  " & "frmLoad.btnStart_Click")
        Resume Next
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
      Handles btnClose.Click
        On Error GoTo er

        End
        Exit Sub
er:     DealError(Err.Description & "  @  " & "frmLoad.btnClose_Click")
        Resume Next
    End Sub

    Public Sub Connected(ByVal Result As dbResult)
        On Error GoTo er

        ' On success the main form replaces this one.
        If Result.Success Then
            gfrmMain.Show()
            Me.Close()
        Else
            ' TIMEOUT, and NOTAVAILABLE with a local (empty) server, fail silently. Other errors
            ' show a message. Every failure queues ConnectRetry on the thread pool.
            If Result.ErrorCode = "TIMEOUT" Then
                ' Do nothing
            ElseIf Result.ErrorCode = "NOTAVAILABLE" And Len(gServer) = 0 Then
                ' Do nothing

            Else
                MsgBox(QT("Could not connect to server", False, "", "") & ": " & gServer & vbCrLf & vbCrLf & Result.ErrorText, vbCritical, gAppDisplayName)
            End If
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf ConnectRetry)
        End If
        Exit Sub
er:     DealError(Err.Description & "  @  " & "frmLoad.Connected")
        Resume Next
    End Sub

    Public Sub ConnectRetry(ByVal state As Object)
        On Error GoTo er
        ' Runs on a pool thread, waits 4000 ms, then calls AutoConnect as ADMINISTRATOR for any
        ' gServer value, including an empty one.
        Sleep(4000)
        gSession.AutoConnect(gServer, gProductName, "", "", "ADMINISTRATOR", "CONNECT")
        Exit Sub
er:     DealError(Err.Description & "  @  " & "frmLoad.ConnectRetry")
        Resume Next
    End Sub

    Private Sub btnConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        On Error GoTo er

        gServer = txtServer.Text
        My.Computer.Registry.SetValue( _
          "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", _
         "Server", gServer)
        If UCase$(gServer) = "LOCAL" Then gServer = "127.0.0.1"

        gSession.AutoConnect(gServer, gProductName, "", "", "ADMINISTRATOR", "CONNECT")

        Exit Sub
er:     DealError(Err.Description & "  @  " & "frmLoad.btnConnect_Click")
        Resume Next
    End Sub


End Class
