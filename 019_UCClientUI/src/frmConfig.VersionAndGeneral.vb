Imports UCClient.Interfaces
Imports UCClient

Imports System
Imports System.IO
Imports System.Xml
Imports System.Threading
Imports System.Net
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Security.Principal

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles events on the configuration form for several areas: social device rows, mobility and
    ''' softphone options, device mode, audio device selection, contact-field warnings and the
    ''' version tab. VersionCheck, FileCheck and DownloadNewVersion run off the UI thread and pass
    ''' their results through BeginInvoke to the matching Complete methods, which update controls on
    ''' the UI thread. Updating takes two clicks. The first click, while btnVerUpdate.Tag is empty,
    ''' downloads from the URL stored in lUpdate.Tag. DownloadNewVersionComplete then puts the local
    ''' file path in that Tag, so the next click launches it. m_Loading suppresses license prompts
    ''' while settings are loaded, and every handler logs errors through DealError and resumes at
    ''' the next statement.
    ''' </summary>
    Private Sub setSoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles setSocAdd.Click, setSocEdit.Click, setSocDelete.Click
        Dim wDevice As IDevice
        Dim wResult As dbResult, wRow As Integer
        Dim wDeviceOSC As IDevice
        Dim wResult2 As dbResult, wPacket As dbPacket
        On Error GoTo ErrorHandler
        ' The three buttons are told apart by their upper-cased Name. sender is late-bound, so any
        ' control wired to this handler must expose Name.
        Select Case UCase(sender.name)
            Case "SETSOCADD"
                ' A fresh devOSC device opens its configuration with no packet. On success, the
                ' returned packet gets a new Id, the fixed ShortName and an empty Caption before
                ' SetSocRow fills the new row. If the DLL cannot be loaded, the handler returns
                ' without changes.
                wDevice = CreateNetObjectFrom(My.Application.Info.DirectoryPath & "\devOSC.dll", "devOSC.device")
                If wDevice Is Nothing Then Exit Sub

                wDevice.SetProperty("Translation", gTranslate)
                wDevice.SetProperty("Branding", Branding)
                wResult = wDevice.Configure(Nothing)
                If wResult.Success Then
                    wRow = grdSocial.Rows.Add(resBlank)
                    wResult.Packet.Value("Id", Nothing) = GetGuid(False)
                    wResult.Packet.Value("ShortName", Nothing) = "devOSC.device"
                    wResult.Packet.Value("Caption", Nothing) = ""
                    SetSocRow(wRow, wResult.Packet)
                End If

            Case "SETSOCEDIT"
                wDeviceOSC = CreateNetObjectFrom(My.Application.Info.DirectoryPath & "\devOSC.dll", "devOSC.device")
                If wDeviceOSC Is Nothing Then Exit Sub

                ' Edit assumes a row is selected and reads the packet stored in that row's Tag.
                ' The packet's existing Id is copied back, so the same row is rewritten rather
                ' than a new entry made.
                wPacket = grdSocial.SelectedRows(0).Tag
                wResult2 = wDeviceOSC.Configure(wPacket)
                If wResult2.Success Then
                    wResult2.Packet.Value("Id", Nothing) = wPacket.Id
                    wResult2.Packet.Value("ShortName", Nothing) = "devOSC.device"
                    wResult2.Packet.Value("Caption", Nothing) = ""
                    SetSocRow(grdSocial.SelectedRows(0).Index, wResult2.Packet)
                End If

            Case "SETSOCDELETE"
                grdSocial.Rows.Remove(grdSocial.SelectedRows(0))
                ' The selection handler is called directly with Nothing arguments so that anything
                ' depending on the current selection is refreshed after the row is removed.
                grdSocial_SelectionChanged(Nothing, Nothing)

        End Select

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.setSoc_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Disposes the controls nested inside each direct child of pnlCRMOptions, then clears the
    ''' panel's collection. The direct children are only removed by Clear; they are not disposed
    ''' here.
    ''' </summary>
    Public Sub DisposeCrmControls()
        Dim wCntrl As Control
        Dim wControl As Control

        On Error GoTo ErrorHandler
        For Each wCntrl In pnlCRMOptions.Controls
            For Each wControl In wCntrl.Controls
                wControl.Dispose()
            Next
        Next
        pnlCRMOptions.Controls.Clear()
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.DisposeCrmControls")
        Resume Next
    End Sub

    ''' <summary>
    ''' Each mobility text box drives its own enable box: non-empty text ticks it and empty text
    ''' unticks it. A change of tick then raises mobEnable_CheckedChanged.
    ''' </summary>
    Private Sub mobDevice_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mobDevice.TextChanged, mobDevice2.TextChanged
        On Error GoTo ErrorHandler
        If sender Is mobDevice2 Then
            mobEnable2.Checked = Len(mobDevice2.Text) > 0
        End If
        If sender Is mobDevice Then
            mobEnable.Checked = Len(mobDevice.Text) > 0
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.mobMobexDevice_TextChanged")
        Resume Next
    End Sub

    ''' <summary>
    ''' Shared by both softphone boxes. When a box is ticked outside loading, a license value equal
    ''' to "SOFTPHONE" shows the required-license message. Otherwise a failed CheckLicense shows the
    ''' SIP-extension message. The box stays ticked either way.
    ''' </summary>
    Private Sub setSoftphone_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles setSoftphone.CheckStateChanged, mobSoftphone.CheckedChanged
        On Error GoTo ErrorHandler
        If sender.checked And Not m_Loading Then
            If m_SoftphoneLicense = "SOFTPHONE" Then
                MsgBox(QT("The '<1>' license is required for this feature.", False, GetBrandingText("License-" & m_SoftphoneLicense, m_SoftphoneLicense), ""), MsgBoxStyle.Exclamation, gAppDisplayName & ": " & QT("Softphone", False, "", ""))
            ElseIf Not CheckLicense(m_SoftphoneLicense, "Softphone", False) Then
                MsgBox(QT("A SIP extension account is required on the telephone system to use this feature.", False, "", ""), MsgBoxStyle.Exclamation, gAppDisplayName)
            End If
        End If

        ' Desktop and mobile softphone exclude each other: ticking setSoftphone disables and
        ' unticks mobSoftphone. Audio stays visible if either box remains ticked, so setSoftphone
        ' off with mobSoftphone on gives ShowAudio(True).
        mobSoftphone.Enabled = Not setSoftphone.Checked : If Not mobSoftphone.Enabled Then mobSoftphone.Checked = False
        ShowAudio(setSoftphone.Checked Or mobSoftphone.Checked)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.setSoftphone_CheckStateChanged")
        Resume Next
    End Sub

    Public Sub ShowAudio(ByVal bShow As Boolean)
        On Error GoTo ErrorHandler
        m_GeneralSection.ShowItem("Audio", bShow)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.ShowAudio")
        Resume Next
    End Sub

    Private Sub mobEnable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mobEnable.CheckedChanged, mobEnable2.CheckedChanged
        On Error GoTo ErrorHandler
        ' Skipped while loading, so restoring saved values raises no license check. Only ticking
        ' checks the mobility license, and the Boolean result is not used here.
        If m_Loading Then Exit Sub
        If sender.checked Then CheckLicense(m_MobilityLicense, "Mobility", False)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.mobEnable_CheckedChanged")
        Resume Next
    End Sub

    Private Sub setDeviceMode2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles setDeviceMode2.CheckedChanged
        On Error GoTo ErrorHandler
        ' The license check runs only when mode 2 becomes selected while cmbMode is enabled. The
        ' result of CheckLicense is discarded.
        If Not setDeviceMode2.Checked Then Exit Sub
        If Not cmbMode.Enabled Then Exit Sub
        CheckLicense(m_CitrixLicense, "", False)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.setDeviceMode2_CheckedChanged")
        Resume Next
    End Sub

    Private Sub setDeviceMode1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles setDeviceMode1.CheckedChanged
        On Error GoTo ErrorHandler
        ' The Created guard keeps the warning from appearing while the form is built. The message
        ' box result is not read, so the selection stands.
        If Not setDeviceMode1.Created Then Exit Sub
        If Not setDeviceMode1.Checked Then Exit Sub
        MsgBox(QT("Switching to this mode makes settings the same for all users on this computer.", False, "", "") & " " & _
               QT("Are you sure you want to continue?", False, GetBrandingText("License-" & m_CitrixLicense, m_CitrixLicense), ""), MsgBoxStyle.Exclamation, gAppDisplayName)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.setDeviceMode1_CheckedChanged")
        Resume Next
    End Sub

#Region "Version"
    'This function runs in a separate thread
    Public Sub VersionCheck(ByVal state As Object)
        Dim sProd As String
        Dim wDoc As New System.Xml.XmlDocument
        Dim xVersion As dbPacket

        On Error GoTo ErrorHandler
        ' The product parameter is the module name cut at its first dot, e.g. "UCClient.exe" gives
        ' "UCClient". Appending "." before InStr guarantees a match, so a name without a dot is
        ' used whole.
        sProd = Process.GetCurrentProcess.MainModule.ModuleName.ToString

        ' Resume Next swallows load failures, so an unreachable or invalid response leaves wDoc
        ' empty. state is the base URL, and the local version numbers are sent as query
        ' parameters.
        On Error Resume Next
        wDoc.Load(state & "?product=" & Microsoft.VisualBasic.Left(sProd, InStr(sProd & ".", ".") - 1) & "&major=" & Major & "&minor=" & Minor & "&revision=" & Revision & "&brandnumber=" & m_Brandnumber)
        On Error GoTo ErrorHandler
        ' The form may have closed while the request was pending, and BeginInvoke on a disposed
        ' form would throw.
        If Me.IsDisposed Then Exit Sub
        xVersion = StringToPacket(wDoc.OuterXml)
        ' An empty packet still reaches VersionCheckComplete, where a missing Revision reads as
        ' the default 0 and the update label is blanked.
        If xVersion Is Nothing Then xVersion = New dbPacket
        Me.BeginInvoke(New Delegate_VersionCheckComplete(AddressOf VersionCheckComplete), xVersion)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.VersionCheck")
        Resume Next
    End Sub


    Delegate Sub Delegate_VersionCheckComplete(ByVal xVersion As dbPacket)
    Public Sub VersionCheckComplete(ByVal xVersion As dbPacket)
        Dim sMajor As String, fMinor As Single, fRev As Single, fBrand As Single

        On Error GoTo ErrorHandler
        sMajor = xVersion.Value("Major", "")
        fMinor = xVersion.Value("Minor", 0)
        fRev = xVersion.Value("Revision", 0)
        fBrand = Val(xVersion.Value("BrandNumber", Nothing))
        lUpdate.Tag = xVersion.Value("UpdateUrl", Nothing)
        ' The button is shown whenever the server supplies an UpdateUrl. Later branches may hide
        ' it or show it again.
        btnVerUpdate.Visible = Len(lUpdate.Tag) > 0

        ' A server revision of 0 is treated as no answer: the label is cleared and the button
        ' keeps its UpdateUrl-based visibility.
        If fRev = 0 Then
            lUpdate.Text = ""
            Exit Sub
        End If

        ' A newer release means a higher revision, or the same revision with a higher brand
        ' number. Example: local revision 5 brand 2 against server 5 brand 3 offers
        ' "Major.Minor.5.3". Major and Minor are not part of this test.
        If fRev > Revision Or (fRev = Revision And fBrand > m_Brandnumber) Then
            lUpdate.Text = QT("A new version (<1>) is available for download.", False, CStr(sMajor & "." & CStr(fMinor) & "." & CStr(fRev) & IIf(fBrand > 0, "." & CStr(fBrand), "")), "")
            Exit Sub
        End If

        ' From here on no newer release exists, so the button is hidden unless the command line
        ' contains "-ForceUpdate", compared case-insensitively.
        btnVerUpdate.Visible = InStr(Command(), "-ForceUpdate", vbTextCompare) > 0
        ' Example: local 5/2 against server 5/2 reports up to date. A local brand of 0 also counts
        ' as matching here.
        If fRev = Revision And (m_Brandnumber = 0 Or fBrand = m_Brandnumber) Then
            lUpdate.Text = QT("This version is up to date.", False, "", "")

        ElseIf Minor > fMinor Or Revision > fRev Or m_Brandnumber > fBrand Then
            lUpdate.Text = QT("This version is newer than the official released version.", False, "", "") & _
                " (" & sMajor & "." & CStr(fMinor) & "." & CStr(fRev) & IIf(fBrand > 0, "." & CStr(fBrand), "") & ")"
            If IsTrue(xVersion.Value("ForceDowngrade", Nothing)) Then
                btnVerUpdate.Visible = True
            End If
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.VersionCheckComplete")
        Resume Next
    End Sub

    'This function runs in a separate thread
    Public Sub FileCheck(ByVal state As Object)
        Dim wPaths As ReadOnlyCollection(Of String)
        Dim xFiles As New dbPacket
        Dim xFile As dbPacket
        Dim sPath, sFile As String

        On Error GoTo ErrorHandler
        ' CodeBase is a file URI. After GetDirectoryName the result starts with "file:\", which is
        ' stripped to leave a plain folder path for GetFiles.
        sPath = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.GetName().CodeBase)
        sPath = Replace(sPath, "file:\", "", , , vbTextCompare)

        ' Only top-level .dll and .exe files are listed, and a file whose FileVersionInfo result
        ' is Nothing is left out.
        wPaths = My.Computer.FileSystem.GetFiles(sPath, FileIO.SearchOption.SearchTopLevelOnly, "*.dll", "*.exe")
        For Each sFile In wPaths
            xFile = FileVersionInfo(sFile)
            If Not xFile Is Nothing Then xFiles.Append(xFile)
        Next

        ' Delegate_VersionCheckComplete is reused because its signature (one dbPacket) matches
        ' FileCheckComplete.
        Me.BeginInvoke(New Delegate_VersionCheckComplete(AddressOf FileCheckComplete), xFiles)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.FileCheck")
        Resume Next
    End Sub

    Delegate Sub Delegate_FileCheckComplete(ByVal xFiles As dbPacket)
    ''' <summary>
    ''' Appends one row per sub-packet (icon, name, version, modified date) to whatever rows verGrid
    ''' already holds.
    ''' </summary>
    Public Sub FileCheckComplete(ByVal xFiles As dbPacket)
        Dim xFile As dbPacket

        On Error GoTo ErrorHandler
        For Each xFile In xFiles.SubPackets
            verGrid.Rows.Add( _
                GetBrandingImage("Versions16"), _
                xFile.Value("Name", Nothing), _
                xFile.Value("Version", Nothing), _
                xFile.Value("DateModified", "") _
            )
        Next
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.FileCheckComplete")
        Resume Next
    End Sub

    Private Sub btnVerUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVerUpdate.Click
        On Error GoTo ErrorHandler
        If Len(btnVerUpdate.Tag) > 0 Then
            Dim wStartInfo As ProcessStartInfo

            wStartInfo = New ProcessStartInfo
            ' Shell execution with the "runas" verb requests elevation. A Nothing result from
            ' Process.Start means no process handle was returned. When a process does start, the
            ' tray menu is told to quit the application.
            wStartInfo.FileName = btnVerUpdate.Tag
            wStartInfo.UseShellExecute = True
            wStartInfo.Verb = "runas"

            If Process.Start(wStartInfo) Is Nothing Then
                MsgBox(QT("Could not upgrade. Please speak to your administrator.", False, "", ""), MsgBoxStyle.Exclamation, gAppDisplayName)
            Else
                gTrayMenu.RaiseAction("Quit", Nothing)
            End If

        Else
            ' The button is disabled during the download so a second click cannot start another
            ' one. The URL comes from lUpdate.Tag, set by VersionCheckComplete.
            btnVerUpdate.Enabled = False
            btnVerUpdate.Text = QT("Downloading", False, "", "")

            ThreadPool.QueueUserWorkItem(AddressOf DownloadNewVersion, lUpdate.Tag)
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.btnVerUpdate_Click")
        Resume Next
    End Sub

    'This function runs in a separate thread
    Public Sub DownloadNewVersion(ByVal state As Object)
        Dim sVersion As String = CStr(state)
        Dim wFile As String
        Dim wClient As New WebClient
        On Error GoTo ErrorHandler

        ' The installer is saved in the user's Internet cache folder. Its name is the application
        ' name plus the first eight characters of GetGuid(True), so repeated downloads get
        ' distinct names.
        wFile = Environment.GetFolderPath(Environment.SpecialFolder.InternetCache) & "\" & gAppName & "-" & Microsoft.VisualBasic.Left(GetGuid(True), 8) & ".exe"
        ' DownloadFile blocks only this worker thread; the form remains responsive.
        wClient.DownloadFile(sVersion, wFile)
        If Me.IsDisposed Then Exit Sub
        Me.BeginInvoke(New Delegate_DownloadNewVersionComplete(AddressOf DownloadNewVersionComplete), wFile)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.DownloadNewVersion")
        Resume Next
    End Sub

    Delegate Sub Delegate_DownloadNewVersionComplete(ByVal sfile As String)

    ''' <summary>
    ''' Runs on the UI thread. Putting the file path in btnVerUpdate.Tag switches the next click to
    ''' the launch branch.
    ''' </summary>
    Public Sub DownloadNewVersionComplete(ByVal sfile As String)
        Dim AdminUser As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim AdminPrincipal As WindowsPrincipal = New WindowsPrincipal(AdminUser)

        On Error GoTo ErrorHandler
        btnVerUpdate.Text = QT("Upd&ate", False, "", "")
        btnVerUpdate.Tag = sfile
        btnVerUpdate.Enabled = True
        ' For users outside the Administrators role, the button shows the UAC shield.
        ' BCM_SETSHIELD shows the shield only on a button with FlatStyle.System, so the style is
        ' set first.
        If Not AdminPrincipal.IsInRole(WindowsBuiltInRole.Administrator) Then
            'Put on User Account Control (UAC) Icon
            btnVerUpdate.FlatStyle = FlatStyle.System
            Win32.SendMessage(btnVerUpdate.Handle, Win32.BCM_SETSHIELD, 0&, -1)
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.DownloadNewVersionComplete")
        Resume Next
    End Sub

    Private Sub btnEula_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEula.Click
        On Error GoTo ErrorHandler
        ' Opens the file through its shell association, so viewing depends on whatever program
        ' handles .pdf files.
        Process.Start(My.Application.Info.DirectoryPath & "\Eula.pdf")
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  btnEula_Click")
        Resume Next
    End Sub

    Private Sub btnNotice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNotice.Click
        On Error GoTo ErrorHandler
        Process.Start(My.Application.Info.DirectoryPath & "\Notice.txt")
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  btnNotice_Click")
        Resume Next
    End Sub
#End Region

#Region "General"
    Private Sub setAppCache_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles setAppCache.CheckedChanged
        On Error GoTo ErrorHandler
        ' The refresh frequency can be edited only while caching is ticked.
        setAppFrequency.Enabled = setAppCache.Checked
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  setAppCache_CheckedChanged")
        Resume Next
    End Sub

    Private Sub setSoftphone_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles setSoftphone.CheckedChanged
        On Error GoTo ErrorHandler
        ' Password fields appear only while the desktop softphone is ticked. This runs alongside
        ' the CheckStateChanged handler on the same box.
        pnlPassword.Visible = setSoftphone.Checked
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  setSoftphone_CheckedChanged")
        Resume Next
    End Sub

    Private Sub mobSoftphone_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mobSoftphone.CheckedChanged
        On Error GoTo ErrorHandler
        pnlPassword2.Visible = mobSoftphone.Checked
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  mobSoftphone_CheckedChanged")
        Resume Next
    End Sub

    Private Sub btnAudio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMicrophone.Click, btnSpeaker.Click, btnRinger.Click, btnCamera.Click
        Dim wCaption As String
        Dim wDevice As IDevice

        On Error GoTo ErrorHandler
        ' A new SIP device is created on each click and used only to show its device picker.
        wDevice = UCClient.AccountManagementGlobal.CreateDevice("devSip.dll", "devSip.Device")
        If wDevice Is Nothing Then Exit Sub

        Select Case sender.name
            Case "btnMicrophone" : wCaption = setMicrophone.Text
            Case "btnSpeaker" : wCaption = setSpeaker.Text
            Case "btnRinger" : wCaption = setRinger.Text
            Case "btnCamera" : wCaption = setCamera.Text
            ' Any other sender leaves without touching a field.
            Case Else : Exit Sub
        End Select

        wDevice.SetProperty("Translation", gTranslate)
        ' Mid$(name, 4) drops "btn", so btnSpeaker sends "DeviceSelect:Speaker:" followed by the
        ' current text. A Nothing result leaves the field unchanged.
        wCaption = wDevice.GetProperty("DeviceSelect:" & Mid$(sender.name, 4) & ":" & wCaption)
        If wCaption Is Nothing Then Exit Sub
        Select Case sender.name
            Case "btnMicrophone" : setMicrophone.Text = wCaption
            Case "btnSpeaker" : setSpeaker.Text = wCaption
            Case "btnRinger" : setRinger.Text = wCaption
            Case "btnCamera" : setCamera.Text = wCaption
        End Select
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.btnAudio_Click")
        Resume Next
    End Sub

    Private Sub setNameEmailDdi_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles setForename.TextChanged, setSurname.TextChanged, setEmail.TextChanged, setDdi.TextChanged
        On Error GoTo ErrorHandler
        ' Each warning icon's Tag holds the Boolean result and Visible follows it. Names shorter
        ' than two characters are flagged.
        setForenameWarn.Tag = Len(setForename.Text) < 2
        setForenameWarn.Visible = IsTrue(setForenameWarn.Tag)
        setSurnameWarn.Tag = Len(setSurname.Text) < 2
        setSurnameWarn.Visible = IsTrue(setSurnameWarn.Tag)
        setEmailWarn.Tag = Len(setEmail.Text) = 0 Or InStr(setEmail.Text, "@") = 0 Or InStr(setEmail.Text, ".") = 0 Or InStr(setEmail.Text, ".") > Len(setEmail.Text) - 2
        setEmailWarn.Visible = IsTrue(setEmailWarn.Tag)
        ' DigitsOnly strips the other characters, and fewer than six digits raises the DDI
        ' warning; "01 23 4" yields five digits and is flagged.
        setDdiWarn.Tag = Len(DigitsOnly(setDdi.Text, False)) < 6
        setDdiWarn.Visible = IsTrue(setDdiWarn.Tag)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.setNameEmailDdi_TextChanged")
        Resume Next
    End Sub

#End Region

End Class
