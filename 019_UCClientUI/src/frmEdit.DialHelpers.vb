' Handles the edit form's dialing-integration buttons and keeps their Enable/Disable captions in
' step with the system. A click either flips a stored option, toggles a registry flag, opens a
' browser extension page, launches PhoneHelper.exe elevated to install or remove an integration,
' or rewrites per-user URL protocol handlers. Most buttons keep "1" in their Tag while their
' integration is on, and the click handler reads that Tag to pick the direction. DialCheckTimerUI
' rereads the registry to reset captions and Tags, then queues DialCheckTimer, which waits two
' seconds on a pool thread and calls it back on the UI thread, so the check repeats until m_Quit
' is set.
Imports Microsoft.Win32
Imports UCClient
Imports System.Threading

Partial Public Class frmEdit
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' One handler serves all nine buttons and tells them apart by control name. On any error it
    ''' reports through DealError and resumes at the next statement, so the remaining steps and the
    ''' final caption refresh still run.
    ''' </summary>
    Private Sub btnDialHandler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIENative.Click, btnLync.Click, btnCallTo.Click, btnTapiRequest.Click, btnTapiDriver.Click, btnOpera.Click, btnFirefox.Click, btnChrome.Click, btnIE.Click
        On Error GoTo ErrorHandler

        ' Drops the three-character prefix of the upper-cased name, e.g. "btnIENative" becomes
        ' "BTNIENATIVE" and then "IENATIVE", which is why every Case label is the bare upper-case
        ' suffix.
        Select Case Mid(UCase(sender.name), 4)

            Case "IENATIVE"
                If IsFalse(btnIENative.Tag) Then
                    btnIENative.Text = QT("Disable", False, "", "")
                    btnIENative.Tag = "1"
                Else
                    btnIENative.Text = QT("Enable", False, "", "")
                    btnIENative.Tag = "0"
                End If
                ' The saved option is True exactly when the Tag was just set to "1", so the
                ' caption and the stored value change together.
                m_DialOptions.Value("InternetOn", Nothing) = (btnIENative.Tag = "1")

            Case "IE"
                Dim isFlagSet As Integer
                Dim reg As RegistryKey

                ' Errors are ignored while the key is found or created, so any failure leaves reg
                ' as Nothing and the check below exits without toggling anything.
                On Error Resume Next
                reg = Nothing
                ' Opens the 64-bit view for writing; if the per-extension key is missing, it is
                ' created under Settings and then reopened, because CreateSubKey's result is
                ' closed right away.
                reg = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry64).OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Ext\Settings\{D40C654D-7C51-4EB3-95B2-1E23905C2A2D}", True)
                If reg Is Nothing Then
                    reg = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry64).OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Ext\Settings", True)
                    reg.CreateSubKey("{D40C654D-7C51-4EB3-95B2-1E23905C2A2D}").Close()
                    reg.Close()
                    reg = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry64).OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Ext\Settings\{D40C654D-7C51-4EB3-95B2-1E23905C2A2D}", True)
                End If

                On Error GoTo ErrorHandler
                If reg Is Nothing Then
                    Exit Sub
                End If

                ' A missing Flags value reads as 0.
                isFlagSet = reg.GetValue("Flags", 0)
                ' Toggles between exactly &H400 and 1: a value of 0 or any other value becomes
                ' &H400, and only &H400 itself becomes 1. The refresh later tests only the &H400
                ' bit.
                If (isFlagSet = &H400) Then
                    reg.SetValue("Flags", 1)
                Else
                    reg.SetValue("Flags", &H400)
                End If


                reg.Close()

            Case "CHROME"
                ' These three cases only open an extension page in the default browser; they
                ' change no local state, so the refresh leaves these buttons' captions alone.
                System.Diagnostics.Process.Start("https://chrome.google.com/webstore/detail/telephone-number-detectio/oolkfddhhccdciigjigaghblnlkbgjki")

            Case "OPERA"
                System.Diagnostics.Process.Start("https://addons.opera.com/en-gb/extensions/details/telephone-number-detection/?display=en")

            Case "FIREFOX"
                System.Diagnostics.Process.Start("https://addons.mozilla.org/en-us/firefox/addon/telephone-number-detection/")

            Case "TAPIDRIVER"
                Dim psi As New ProcessStartInfo("PhoneHelper.exe")
                ' A Tag of "1" means the refresh found the driver installed, so the click asks the
                ' helper to uninstall it.
                If IsTrue(btnTapiDriver.Tag) Then
                    psi.Arguments = "UninstallTAPI"
                Else
                    psi.Arguments = "InstallTAPI"
                End If
                ' The "runas" verb asks Windows for elevation, and a verb only takes effect when
                ' shell execute is used.
                psi.UseShellExecute = True
                psi.Verb = "runas"
                Process.Start(psi)


            Case "TAPIREQUEST"
                Dim psi As New ProcessStartInfo("PhoneHelper.exe")
                If IsTrue(btnTapiRequest.Tag) Then
                    psi.Arguments = "UninstallDialer"
                Else
                    psi.Arguments = "InstallDialer"
                End If
                psi.UseShellExecute = True
                psi.Verb = "runas"
                Process.Start(psi)


            Case "LYNC"
                Dim psi As New ProcessStartInfo("PhoneHelper.exe")
                If IsTrue(btnLync.Tag) Then
                    psi.Arguments = "UninstallLync"
                Else
                    ' The branding setting picks which caption text goes into the InstallLync
                    ' argument; both choices pass gAppDisplayName to QT.
                    If IsTrue(GetBrandingText("DialingLyncName", "0")) Then
                        psi.Arguments = "InstallLync(" & QT("Call using <1>", False, gAppDisplayName, "")
                    Else
                        psi.Arguments = "InstallLync(" & QT("Call using deskphone", False, gAppDisplayName, "")
                    End If
                End If
                psi.UseShellExecute = True
                psi.Verb = "runas"
                Process.Start(psi)

            Case "CALLTO"
                Dim reg As RegistryKey
                Dim regCallTo As RegistryKey
                Dim strCMDDial As String
                Dim strCMDDialUI As String
                Dim strCMDHangup As String

                ' Registers the helper's full path under the per-user App Paths key so the shell
                ' can resolve the bare "PhoneHelper.exe" name used by the elevated launches above.
                reg = My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\PhoneHelper.exe")
                If Not reg Is Nothing Then
                    reg.SetValue("", My.Application.Info.DirectoryPath & "\PhoneHelper.exe")
                    reg.Close()
                End If

                reg = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Classes", True)
                strCMDDial = My.Application.Info.DirectoryPath & "\PhoneHelper.exe Dial(%1)"
                strCMDDialUI = My.Application.Info.DirectoryPath & "\PhoneHelper.exe DialUI(%1)"
                strCMDHangup = My.Application.Info.DirectoryPath & "\PhoneHelper.exe Hangup(%1)"
                ' When the handlers are currently on, the Dial and Hangup commands are blanked.
                ' The refresh compares the callto command with the Dial command, so after this
                ' click it shows Enable again.
                If IsTrue(btnCallTo.Tag) Then
                    strCMDDial = ""
                    strCMDHangup = ""
                End If
                If Not reg Is Nothing Then
                    ' Each protocol needs an empty "URL Protocol" value on its root key plus a
                    ' shell\open\command default value. The Dial, CallTo and Tel commands use
                    ' Dial(%1), skype uses DialUI(%1), and Hangup uses Hangup(%1); %1 receives the
                    ' full link.
                    regCallTo = reg.CreateSubKey("Dial")
                    If Not regCallTo Is Nothing Then
                        regCallTo.SetValue("URL Protocol", "")
                        regCallTo.Close()
                    End If

                    regCallTo = reg.CreateSubKey("Dial\Shell\Open\Command")
                    If Not regCallTo Is Nothing Then
                        regCallTo.SetValue("", strCMDDial)
                        regCallTo.Close()
                    End If

                    regCallTo = reg.CreateSubKey("skype")
                    If Not regCallTo Is Nothing Then
                        regCallTo.SetValue("URL Protocol", "")
                        regCallTo.Close()
                    End If

                    regCallTo = reg.CreateSubKey("skype\Shell\Open\Command")
                    If Not regCallTo Is Nothing Then
                        ' The skype command always gets the DialUI string, because only the Dial
                        ' and Hangup strings are blanked.
                        regCallTo.SetValue("", strCMDDialUI)
                        regCallTo.Close()
                    End If

                    regCallTo = reg.CreateSubKey("CallTo")
                    If Not regCallTo Is Nothing Then
                        regCallTo.SetValue("URL Protocol", "")
                        regCallTo.Close()
                    End If

                    regCallTo = reg.CreateSubKey("CallTo\Shell\Open\Command")
                    If Not regCallTo Is Nothing Then
                        regCallTo.SetValue("", strCMDDial)
                        regCallTo.Close()
                    End If

                    regCallTo = reg.CreateSubKey("Tel")
                    If Not regCallTo Is Nothing Then
                        regCallTo.SetValue("URL Protocol", "")
                        regCallTo.Close()
                    End If

                    regCallTo = reg.CreateSubKey("Tel\Shell\Open\Command")
                    If Not regCallTo Is Nothing Then
                        regCallTo.SetValue("", strCMDDial)
                        regCallTo.Close()
                    End If

                    regCallTo = reg.CreateSubKey("Hangup")
                    If Not regCallTo Is Nothing Then
                        regCallTo.SetValue("URL Protocol", "")
                        regCallTo.Close()
                    End If

                    regCallTo = reg.CreateSubKey("Hangup\Shell\Open\Command")
                    If Not regCallTo Is Nothing Then
                        regCallTo.SetValue("", strCMDHangup)
                        regCallTo.Close()
                    End If

                    reg.Close()
                End If

        End Select

        ' Refreshes every caption right away instead of waiting for the next two-second poll.
        DialCheckTimerUI()
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmEdit.btnDialHandler_Click")
        Resume Next
    End Sub
    Sub LineEventHandler(ByVal hDevice As Short, ByVal dwMessage As Short, ByVal dwInstance As Short, ByVal dwParam1 As Short, ByVal dwParam2 As Short, ByVal dwParam3 As Short)

    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread, so it may not touch controls. After the pause it hands
    ''' DialCheckTimerUI to the UI thread through BeginInvoke, and it ends the polling chain once
    ''' m_Quit is set.
    ''' </summary>
    Sub DialCheckTimer(ByVal state As Object)
        On Error GoTo ErrorHandler
        Thread.Sleep(2000)

        If m_Quit Then Exit Sub
        BeginInvoke(New Delegate_NoArgs(AddressOf DialCheckTimerUI))
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmEdit.DialCheckTimer")
        Resume Next
    End Sub

    Sub DialCheckTimerUI()
        Dim reg As RegistryKey


        On Error GoTo ErrorHandler
        ' GetTapi decides the TAPI driver state; the Tag set here is what the click handler reads.
        If GetTapi() Then
            btnTapiDriver.Text = QT("Disable", False, "", "")
            btnTapiDriver.Tag = "1"
        Else
            btnTapiDriver.Text = QT("Enable", False, "", "")
            btnTapiDriver.Tag = "0"
        End If

        ' If this key is missing, the button reads Enable and the later checks and the requeue
        ' still run.
        reg = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry64).OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Telephony\HandoffPriorities")
        ' The request-handler button reads as on only when RequestMakeCall names PhoneHelper.exe,
        ' compared without regard to case.
        If Not reg Is Nothing AndAlso UCase(reg.GetValue("RequestMakeCall", "")) = "PHONEHELPER.EXE" Then

            btnTapiRequest.Text = QT("Disable", False, "", "")
            btnTapiRequest.Tag = "1"
        Else
            btnTapiRequest.Text = QT("Enable", False, "", "")
            btnTapiRequest.Tag = "0"
        End If
        If Not reg Is Nothing Then reg.Close()

        reg = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry64).OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Ext\Settings\{D40C654D-7C51-4EB3-95B2-1E23905C2A2D}", False)
        ' Only the &H400 bit decides the caption, so the value 1 written by the click handler
        ' reads as Enable. This button's Tag is not used.
        btnIE.Text = IIf(reg.GetValue("Flags", 0) And &H400, QT("Disable", False, "", ""), QT("Enable", False, "", ""))
        reg.Close()

        ' The CallTo button reads as on only when the callto command equals this install's
        ' Dial(%1) command, ignoring case, so a handler pointing at another folder reads as off.
        If UCase(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Classes\callto\shell\open\command", "", "")) = UCase(My.Application.Info.DirectoryPath & "\PhoneHelper.exe Dial(%1)") Then
            btnCallTo.Text = QT("Disable", False, "", "")
            btnCallTo.Tag = "1"
        Else
            btnCallTo.Text = QT("Enable", False, "", "")
            btnCallTo.Tag = "0"
        End If


        ' Looks in four places, each of two key paths first in the 64-bit and then in the 32-bit
        ' view, and stops at the first one found. If none exists, the button keeps its current
        ' caption and Tag.
        reg = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64).OpenSubKey("SOFTWARE\Microsoft\Office\15.0\Lync\SessionManager\Apps\{08AD8261-D480-4381-A676-FD7F9B96CA5B}")
        If reg Is Nothing Then
            reg = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32).OpenSubKey("SOFTWARE\Microsoft\Office\15.0\Lync\SessionManager\Apps\{08AD8261-D480-4381-A676-FD7F9B96CA5B}")
        End If
        If reg Is Nothing Then
            reg = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64).OpenSubKey("SOFTWARE\Microsoft\Communicator\SessionManager\Apps\{08AD8261-D480-4381-A676-FD7F9B96CA5B}")
        End If
        If reg Is Nothing Then
            reg = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32).OpenSubKey("SOFTWARE\Microsoft\Communicator\SessionManager\Apps\{08AD8261-D480-4381-A676-FD7F9B96CA5B}")
        End If

        If Not reg Is Nothing Then
            ' Any non-empty Path value counts as installed.
            If Len(reg.GetValue("Path", "")) > 0 Then
                btnLync.Text = QT("Disable", False, "", "")
                btnLync.Tag = "1"
            Else
                btnLync.Text = QT("Enable", False, "", "")
                btnLync.Tag = "0"
            End If
            reg.Close()
        End If


        ' Queues the next check. Every run queues one more, so the loop goes on until
        ' DialCheckTimer sees m_Quit.
        ThreadPool.QueueUserWorkItem(AddressOf DialCheckTimer)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmEdit.DialCheckTimerUI")
        Resume Next
    End Sub


End Class
