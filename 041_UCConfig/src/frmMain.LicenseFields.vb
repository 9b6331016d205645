' Supports the main configuration form's license, directory-sync, site and support controls.
' ValidateLicenseFields checks the customer license fields before they are used, marking each
' failing field red and making it editable again. tapiSerial_TextChanged applies a local check
' digit to the 8-character serial, and ServiceRelease posts that serial and a user id to the web
' service. The remaining handlers trigger server commands through gSession, open local documents
' or the test dialog, and keep the dirty flag and button state in step with edits. Every routine
' uses On Error, and most report through DealError and then resume at the next statement.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports System.Text
Imports UCClient


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Re-runs the current search whenever the call list refreshes, so new rows are filtered the
    ''' same way. Len used as the condition is non-zero, and therefore True, for any non-empty
    ''' search text.
    ''' </summary>
    Private Sub lstCalls_Updated(sender As Object, e As EventArgs) Handles lstCalls.Updated
        On Error GoTo PROC_ERR

        If Len(tsCall.SearchText) Then

            ts_SearchChanged(tsCall, tsCall.SearchText)
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description + "  @  " + "frmMain.lstCalls_Updated")
        Resume Next

    End Sub

    ''' <summary>
    ''' Starts from True and lets each failing check clear it, so a single False means at least one
    ''' field is bad. Every check runs with no early exit, so all bad fields are marked in one pass.
    ''' </summary>
    Function ValidateLicenseFields() As Boolean
        On Error GoTo PROC_ERR

        ValidateLicenseFields = True

        ' Labels are reset first so that a field corrected since the last attempt loses its red
        ' marking.
        licLabAddress.ForeColor = Color.Black
        licLabTown.ForeColor = Color.Black
        licLabContact.ForeColor = Color.Black
        licLabCountry.ForeColor = Color.Black
        licLabCustomer.ForeColor = Color.Black
        licLabEmail.ForeColor = Color.Black
        licLabTelephone.ForeColor = Color.Black
        licLabSerial.ForeColor = Color.Black

        If Len(Trim(licAddress.Text)) < 5 Then
            licLabAddress.ForeColor = Color.Red
            ValidateLicenseFields = False
            ' A failing field is unlocked so the user can correct it. Country is a control that is
            ' enabled rather than made writable.
            licAddress.ReadOnly = False
        End If
        If Len(Trim(licTown.Text)) < 3 Then
            licLabTown.ForeColor = Color.Red
            ValidateLicenseFields = False
            licTown.ReadOnly = False
        End If
        If Len(Trim(licContact.Text)) < 4 Then
            licLabContact.ForeColor = Color.Red
            ValidateLicenseFields = False
            licContact.ReadOnly = False
        End If
        If Len(Trim(licCountry.Text)) < 2 Then
            licLabCountry.ForeColor = Color.Red
            ValidateLicenseFields = False
            licCountry.Enabled = True
        End If
        If Len(Trim(licCustomer.Text)) < 2 Then
            licLabCustomer.ForeColor = Color.Red
            ValidateLicenseFields = False
            licCustomer.ReadOnly = False
        End If
        ' This is only a loose email test: both characters anywhere in the text pass, so "a.b@c"
        ' is accepted.
        If InStr(Trim(licEmail.Text), "@") = 0 Or InStr(Trim(licEmail.Text), ".") = 0 Then
            licLabEmail.ForeColor = Color.Red
            ValidateLicenseFields = False
            licEmail.ReadOnly = False
        End If
        If Len(Trim(licTelephone.Text)) < 8 Then
            licLabTelephone.ForeColor = Color.Red
            ValidateLicenseFields = False
            licTelephone.ReadOnly = False
        End If
        ' Accepts any trimmed 8-character serial, or the exact text "TRIAL". The TRIAL match is
        ' case-sensitive and is compared without trimming.
        If (Len(Trim(licSerial.Text)) <> 8) And (licSerial.Text <> "TRIAL") Then
            licLabSerial.ForeColor = Color.Red
            ValidateLicenseFields = False
            licSerial.ReadOnly = False
        End If

        ' One message covers every failure, because the red labels already show which fields need
        ' attention.
        If Not ValidateLicenseFields Then MsgBox(QT("Please correct the information that is marked in red and try again.", False, "", ""), MsgBoxStyle.Exclamation, gAppDisplayName)

PROC_EXIT:
        Exit Function

PROC_ERR:
        DealError(Err.Description + "  @  " + "frmMain.ValidateLicenseFields")
        Resume Next
    End Function

    ''' <summary>
    ''' Keeps Tag equal to the current country text, so the value can be read from Tag.
    ''' </summary>
    Private Sub licCountry_TextChanged(sender As Object, e As EventArgs) Handles licCountry.TextChanged
        On Error GoTo PROC_ERR

        licCountry.Tag = licCountry.Text

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description + "  @  " + "frmMain.licCountry_TextChanged")
        Resume Next

    End Sub

    Private Sub siteLocGuess_Click(sender As Object, e As EventArgs)

        On Error GoTo PROC_ERR


PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description + "  @  " + "frmMain.siteLocGuess_Click")
        Resume Next

    End Sub

    Private Sub btnEula_Click(sender As Object, e As EventArgs) Handles btnEula.Click

        On Error GoTo PROC_ERR

        Process.Start(My.Application.Info.DirectoryPath & "\Eula.pdf")

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  btnEula_Click")
        Resume Next
    End Sub

    Private Sub licHelp_Click(sender As Object, e As EventArgs) Handles licHelp.Click

        On Error GoTo PROC_ERR

        UCClientUI.Help.ShowHelpPage(1023)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  licHelp_Click")
        Resume Next

    End Sub

    ''' <summary>
    ''' Any edit to the directory credentials, or to the activation checkbox, marks the settings as
    ''' unsaved and enables the save and cancel buttons.
    ''' </summary>
    Private Sub ad_TextChanged(sender As Object, e As EventArgs) Handles adUsername.TextChanged, adPassword.TextChanged, adDomain.TextChanged, adActivate.CheckedChanged
        On Error GoTo PROC_ERR

        bDirty = True
        adButtons.Enabled = True

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description + "  @  " + "ad_TextChanged")
        Resume Next
    End Sub

    Private Sub adForceNow_Click(sender As Object, e As EventArgs) Handles adForceNow.Click
        On Error GoTo PROC_ERR

        Dim xRes As dbResult

        ' Asks the server to resynchronise users now. The returned result is not examined here.
        xRes = gSession.dbCommand("SYSTEMPAGE", "RefreshUsers", New UCClient.dbValues("Id=USERSYNC"))

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description + "  @  " + "adForceNow_Click")
        Resume Next
    End Sub

    Private Sub calForceNow_Click(sender As Object, e As EventArgs) Handles calForceNow.Click
        On Error GoTo PROC_ERR

        Dim xRes As dbResult

        ' Same pattern as adForceNow_Click, but requests a calendar availability refresh.
        xRes = gSession.dbCommand("SYSTEMPAGE", "RefreshAvailability", New UCClient.dbValues("Id=CALENDAR"))

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description + "  @  " + "adForceNow_Click")
        Resume Next
    End Sub

    Private Sub siteDialExplain_Click(sender As Object, e As EventArgs) Handles siteDialExplain.Click

    End Sub

    ''' <summary>
    ''' Opens the test dialog for the site whose id is held in siteSave.Tag.
    ''' </summary>
    Private Sub siteTest_Click(sender As Object, e As EventArgs) Handles siteTest.Click
        On Error GoTo PROC_ERR

        Dim frm As New frmTest

        frm.TestDialog(siteSave.Tag, Me)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description + "  @  " + "adForceNow_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Counts configured sites among the equipment panel's controls. The "(New site)" placeholder
    ''' is skipped, as is any entry whose text ends with the translated "(Remote)" suffix, for
    ''' example "Branch (Remote)". A control is counted only if its Tag is non-empty.
    ''' </summary>
    Function CountSites() As Integer
        On Error GoTo PROC_ERR

        Dim o As Control
        Dim s As String = QT("(Remote)", False, "", "")

        CountSites = 0
        For Each o In gEquipPanel.ItemPanel.Controls
            If o.Text = QT("(New site)", False, "", "") Then
                Continue For
            End If
            If Strings.Right(o.Text, Len(s)) = s Then
                Continue For
            End If
            ' Appending "" turns a Nothing Tag into an empty string, so untagged controls are
            ' skipped without raising an error.
            If Len(o.Tag & "") Then
                CountSites += 1
            End If
        Next o

PROC_EXIT:
        Exit Function

PROC_ERR:
        DealError(Err.Description + "  @  " + "frmMain.CountSites")
        Resume Next
    End Function

    Private Delegate Sub Delegate_adCompare_Result(ByVal xResult As dbResult)

    ''' <summary>
    ''' Both radio buttons share this handler. Mode 1 uses domain, username and password labels, and
    ''' the other mode relabels the same three fields as tenant, application id and secret.
    ''' </summary>
    Private Sub adMode_CheckedChanged(sender As Object, e As EventArgs) Handles adMode1.CheckedChanged, adMode2.CheckedChanged
        On Error GoTo PROC_ERR

        If adMode1.Checked Then
            lAdDomain.Text = QT("&Domain:", True, "", "")
            lAdUsername.Text = QT("&Username:", True, "", "")
            lAdPassword.Text = QT("&Password:", True, "", "")
        Else
            lAdDomain.Text = QT("&Tenant:", True, "", "")
            lAdUsername.Text = QT("&Application Id:", True, "", "")
            lAdPassword.Text = QT("&Secret:", True, "", "")
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description + "  @  " + "frmMain.adMode_CheckedChanged")
        Resume Next
    End Sub

    Private Sub btnSupport_Click(sender As Object, e As EventArgs) Handles btnSupport.Click
        On Error GoTo PROC_ERR

        ' Opens the branding-supplied RemoteSupport value through the shell.
        Process.Start(GetBrandingText("RemoteSupport", ""))

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description + "  @  " + "btnSupport_Click")
        Resume Next
    End Sub

    Private Sub btnNotices_Click(sender As Object, e As EventArgs) Handles btnNotices.Click
        On Error GoTo PROC_ERR

        Process.Start(My.Application.Info.DirectoryPath & "\Notice.txt")

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  btnNotices_Click")
        Resume Next
    End Sub


    ''' <summary>
    ''' The last of 8 characters is a check digit. Characters 1 to 7 are mapped to their 1-based
    ''' position in a 35-symbol alphabet with no zero, then weighted 1,3,1,3,1,3,1 and summed. The
    ''' sum is reduced with Mod 35 and then 1 is added. Example: "1111111?" gives 4×1 + 3×3 = 13,
    ''' then (13 Mod 35) + 1 = 14, which is "E", so "1111111E" shows a tick. CompareMethod.Text also
    ''' accepts lowercase letters.
    ''' </summary>
    Private Sub tapiSerial_TextChanged(sender As Object, e As EventArgs) Handles tapiSerial.TextChanged
        On Error GoTo PROC_ERR

        If Len(Trim(tapiSerial.Text)) = 8 Then
            ' The buttons are enabled as soon as the length is 8, whether or not the check digit
            ' matches.
            tapButtons.Enabled = True

            Dim lTotal As Integer
            lTotal = InStr("123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(tapiSerial.Text, 1, 1), CompareMethod.Text)
            lTotal += InStr("123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(tapiSerial.Text, 2, 1), CompareMethod.Text) * 3
            lTotal += InStr("123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(tapiSerial.Text, 3, 1), CompareMethod.Text)
            lTotal += InStr("123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(tapiSerial.Text, 4, 1), CompareMethod.Text) * 3
            lTotal += InStr("123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(tapiSerial.Text, 5, 1), CompareMethod.Text)
            lTotal += InStr("123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(tapiSerial.Text, 6, 1), CompareMethod.Text) * 3
            lTotal += InStr("123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(tapiSerial.Text, 7, 1), CompareMethod.Text)
            lTotal = (lTotal Mod 35) + 1

            If lTotal = InStr("123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(tapiSerial.Text, 8, 1), CompareMethod.Text) Then
                tapiSerialValid.Image = My.Resources.Tick16
            Else
                tapiSerialValid.Image = My.Resources.Cross16
            End If

        ElseIf Len(Trim(tapiSerial.Text)) > 0 Then
            tapiSerialValid.Image = Nothing
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description + "  @  " + "tapiSerial_TextChanged")
        Resume Next

    End Sub

    ''' <summary>
    ''' Returns a FAILURE result with MISSINGPARAMETER when the user id or the serial is empty after
    ''' trimming. Otherwise the serial and version details are posted to the service check endpoint
    ''' as form values.
    ''' </summary>
    Friend Function ServiceRelease(ByVal sUser As String) As dbResult
        Dim bResponse() As Byte
        Dim xParams As System.Collections.Specialized.NameValueCollection
        Dim xWeb As WebClient
        Dim sError As String = ""
        Dim xPacket As dbPacket

        On Error GoTo PROC_ERR

        sUser = Trim(sUser)
        If Len(sUser) = 0 Then
            Return New dbResult("FAILURE", "MISSINGPARAMETER")
        End If

        ' Trimming writes back into the control itself, which also raises tapiSerial_TextChanged.
        tapiSerial.Text = Trim(tapiSerial.Text)
        If Len(tapiSerial.Text) = 0 Then
            Return New dbResult("FAILURE", "MISSINGPARAMETER")
        End If

        xWeb = New WebClient
        xParams = New System.Collections.Specialized.NameValueCollection

        If Len(sUser) > 0 Then
            xParams.Add("UserId", sUser)
        End If
        xParams.Add("PartnerId", GetBrandingText("PartnerId", ""))
        xParams.Add("Server", "")
        xParams.Add("LocationCountry", "")
        xParams.Add("LocationArea", "")
        xParams.Add("Serial", tapiSerial.Text)
        ' Version is sent as "Major.Minor", for example "3.2", and the revision is sent
        ' separately.
        xParams.Add("Version", CStr(My.Application.Info.Version.Major) & "." & CStr(My.Application.Info.Version.Minor))
        xParams.Add("Revision", CStr(My.Application.Info.Version.Revision))
        xParams.Add("Release", "1")

        bResponse = xWeb.UploadValues("https://www.renmevel.example/servicecheck.ws", xParams)
        xPacket = Nothing
        ' If UploadValues throws, the handler resumes at the next statement with bResponse still
        ' Nothing. The request then ends here as TIMEOUT, carrying the message the handler put in
        ' sError.
        If bResponse Is Nothing Then
            Return New dbResult("FAILURE", "TIMEOUT", sError)
        End If

        ' The response bytes are decoded as ASCII before being parsed into a packet.
        xPacket = UCDatabase.StringToPacket(Encoding.ASCII.GetString(bResponse))

PROC_EXIT:
        Exit Function

PROC_ERR:
        ' The selected socket error codes get a fixed user message containing a "<1>" placeholder.
        ' Any other error is kept as its description and reported through DealError.
        Select Case Err.LastDllError
            Case 10060
                sError = "<1> can't connect to the server. Please check your internet connection. If your connection is fine, please contact your maintainer."
            Case 11004
                sError = "<1> has no internet access. Please check your internet connection."
            Case 11001
                sError = "<1> has no internet access. Please check your internet connection."
            Case Else
                sError = Err.Description
                DealError(sError & "  @  ServiceRelease")
        End Select
        Resume Next
    End Function

    Public Delegate Sub Delegate_LicenseWebResult(ByVal xValues As dbValues)

    Public Delegate Sub Delegate_State_Updated(ByVal sMonitor As String, ByVal Packet As dbPacket)

End Class
