' Handles the license page of the configuration form: it checks the serial number's check
' character as the user types, registers online, by phone or as a trial, and releases a serial.
' Online registration copies the fields into a dbValues packet and hands it to LicenseWeb on a
' thread-pool thread. That thread calls the registration service, checks any 16-character code it
' gets back, and marshals the outcome to LicenseWebResult on the UI thread, which resets the
' buttons. The shared state includes bDirty, m_Registered and m_CurrentPage, which ItemClick
' reloads. The file also handles the grdAD toolbar, whose rows are applied one at a time through
' DoAction.
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports System.Runtime.InteropServices
Imports UCConfig.basUCConfig
Imports System.DirectoryServices.Protocols
Imports System.Threading
Imports UCClient

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Runs on every edit of the license fields. It marks the page dirty and recomputes which
    ''' registration buttons are enabled, and LicenseWebResult also calls it with Nothing arguments
    ''' after a failed attempt.
    ''' </summary>
    Private Sub lic_TextChanged(sender As Object, e As EventArgs) Handles licAddress.TextChanged, licCustomer.TextChanged, licTelephone.TextChanged, _
          licContact.TextChanged, licSerial.TextChanged, licMaintName.TextChanged, licEmail.TextChanged, licCountry.SelectedIndexChanged
        Dim nTotal As Integer

        On Error GoTo eh

        ' An 8-character serial is checked against its last character. Each of the first seven
        ' characters is looked up case-insensitively in the 35-character alphabet, with weights
        ' 1,3,1,3,1,3,1. The sum is reduced with Mod 35 and then increased by 1, giving a position
        ' from 1 to 35. For example, "1111111E" sums to 1+3+1+3+1+3+1=13, and 13 Mod 35 + 1 = 14,
        ' which is "E", so it shows a tick. A character not in the alphabet, such as "0", counts
        ' as 0.
        If Len(Trim(licSerial.Text)) = 8 Then
            nTotal = InStr(1, "123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(licSerial.Text, 1, 1), vbTextCompare)
            nTotal = nTotal + (InStr(1, "123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(licSerial.Text, 2, 1), vbTextCompare) * 3)
            nTotal = nTotal + InStr(1, "123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(licSerial.Text, 3, 1), vbTextCompare)
            nTotal = nTotal + (InStr(1, "123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(licSerial.Text, 4, 1), vbTextCompare) * 3)
            nTotal = nTotal + InStr(1, "123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(licSerial.Text, 5, 1), vbTextCompare)
            nTotal = nTotal + (InStr(1, "123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(licSerial.Text, 6, 1), vbTextCompare) * 3)
            nTotal = nTotal + InStr(1, "123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(licSerial.Text, 7, 1), vbTextCompare)
            nTotal = (nTotal Mod 35) + 1
            If nTotal = InStr(1, "123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(licSerial.Text, 8, 1), vbTextCompare) Then
                picSerialValid.Image = My.Resources.Tick16
            Else
                picSerialValid.Image = My.Resources.Cross16
            End If
        ElseIf Len(Trim(licSerial.Text)) > 0 Then
            picSerialValid.Image = Nothing
        End If

        bDirty = True

        licRegisterPhone.Enabled = True
        ' The trial button stays usable only while the serial is blank or already holds the
        ' "TRIAL" placeholder.
        licRegisterTrial.Enabled = (Len(Trim(licSerial.Text)) = 0) Or (licSerial.Text = "TRIAL")
        licRegisterWeb.Enabled = True

        licRegisterTrial.Visible = Not m_Registered
        licRelease.Visible = m_Registered

        Exit Sub

eh:
        Common.DealError(Err.Description & "  @  btnLic_Click")
        Resume Next

    End Sub

    ''' <summary>
    ''' Deletes the stored license and blanks the stored serial, then shows a release code. The step
    ''' cannot be undone, so the confirmation defaults to Cancel.
    ''' </summary>
    Private Sub licRelease_Click(sender As Object, e As EventArgs) Handles licRelease.Click
        Dim sCode As String

        On Error GoTo eh

        If MsgBox(QT("Are you sure that you want to release this serial number? This action cannot be reversed."), MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.OkCancel, gAppDisplayName) <> MsgBoxResult.Ok Then Exit Sub
        Dim v As New dbValues
        gSession.dbDelete("SYSTEMPAGE", New dbFilter("ID=LICENSE"))
        v.Value("Serial", True) = ""
        licSerial.Text = ""
        ' bDirty is cleared before the reload and again after it, because clearing licSerial fires
        ' lic_TextChanged, which sets it back to True.
        bDirty = False
        gSession.dbSet("SYSTEMPAGE", New dbFilter("ID=REGISTRATION"), v, New dbOptions("CanCreate"))
        ItemClick(m_CurrentPage)
        bDirty = False
        picSerialValid.Image = Nothing
        Randomize()
        ' Takes the last 4 hex digits of a random value of up to 24 bits, then puts the two-digit
        ' day of the month in the middle. For example, "A1B2C3" on day 5 becomes "B2" & "05" &
        ' "C3" = "B205C3".
        sCode = Microsoft.VisualBasic.Right("000000" & Hex(Rnd() * 16777215), 4)
        sCode = Mid(sCode, 1, 2) & Microsoft.VisualBasic.Right("0" & CStr(Now.Day), 2) & Mid(sCode, 3, 2)
        MsgBox(QT("Your release code is") & ": " & sCode, vbOKOnly, gAppDisplayName)
        Exit Sub

eh:
        Common.DealError(Err.Description & "  @  licRelease_Click")
        Resume Next

    End Sub

    Private Sub licRegisterTrial_Click(sender As Object, e As EventArgs) Handles licRegisterTrial.Click

        On Error GoTo eh

        ' Puts the placeholder serial in place and reuses the online path, passing this button as
        ' the sender so that it is the one disabled and relabelled while the request runs.
        licSerial.Text = "TRIAL"

        licRegisterWeb_Click(licRegisterTrial, Nothing)

        Exit Sub

eh:
        Common.DealError(Err.Description & "  @  licRegisterTrial_Click")
        Resume Next

    End Sub

    Private Sub licRegisterWeb_Click(sender As Object, e As EventArgs) Handles licRegisterWeb.Click
        Dim s As String

        On Error GoTo eh

        Dim v As New dbValues

        licSerial.Text = UCase(licSerial.Text)

        ' In TAPI configuration mode every address field gets a fixed placeholder, and validation
        ' and the confirmation prompt are skipped.
        If gTapiConfig Then

            licCustomer.Text = "TAPI Trial"
            licAddress.Text = "TAPI Trial"
            licAddress2.Text = "TAPI Trial"
            licTown.Text = "TAPI Trial"
            licProvince.Text = "TAPI Trial"
            licAddress.Text = "TAPI Trial"
            licCustomer.Text = "TAPI Trial"
            licPostalcode.Text = "TAPI Trial"
            licCountry.Text = "TAPI Trial"
            licTelephone.Text = "TAPI Trial"
            licEmail.Text = "TAPI Trial"

        Else

            If Not ValidateLicenseFields() Then Exit Sub

            If Not m_Registered Then
                s = QT("You are about to register. It is essential that the registration information is correct.  Please confirm this information or press 'Cancel' and correct it:") & vbNewLine & vbNewLine & _
                    QT("Customer name") & ": " & vbTab & licCustomer.Text & vbNewLine & QT("Contact") & ": " & vbTab & vbTab & licContact.Text & vbNewLine & QT("Telephone") & ": " & vbTab & licTelephone.Text
                If MsgBox(s, MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.OkCancel, gAppDisplayName) <> MsgBoxResult.Ok Then
                    ' On cancel, a trial placeholder is removed so that the serial box does not
                    ' keep "TRIAL".
                    If licSerial.Text = "TRIAL" Then licSerial.Text = ""
                    Exit Sub
                End If

                licRegisterPhone.Enabled = False
                licRegisterTrial.Enabled = False
            End If
        End If

        ' The serial box is locked while the request runs. LicenseWebResult unlocks it only on
        ' failure.
        licSerial.ReadOnly = True

        sender.Enabled = False
        sender.Text = QT("Please wait") & "..."

        v.Value("Customer") = Trim(licCustomer.Text)
        v.Value("Address") = Trim(licAddress.Text)
        v.Value("Address2") = Trim(licAddress2.Text)
        v.Value("Town") = Trim(licTown.Text)
        v.Value("Province") = Trim(licProvince.Text)
        v.Value("PostalCode") = Trim(licPostalcode.Text)
        ' The country is sent from the combo's Tag, not its displayed text.
        v.Value("Country") = licCountry.Tag
        v.Value("Contact") = Trim(licContact.Text)
        v.Value("Telephone") = Trim(licTelephone.Text)
        v.Value("Email") = Trim(licEmail.Text)
        v.Value("Serial") = Trim(licSerial.Text)
        v.Value("Maintainer") = Trim(licMaintName.Text)
        v.Value("PbxMac") = Trim(licPbxMac.Text)

        ' The request runs off the UI thread. The packet v is its only input, so the worker never
        ' reads controls directly.
        ThreadPool.QueueUserWorkItem(AddressOf LicenseWeb, v)

        Exit Sub

eh:
        Common.DealError(Err.Description & "  @  licRegisterWeb_Click")
        Resume Next

    End Sub

    ''' <summary>
    ''' Phone registration hands the serial to the frmLicense dialog. The dialog returns Nothing on
    ''' cancel, or a packet holding the serial and unlock code to check with ValidateLicense.
    ''' </summary>
    Private Sub licRegisterPhone_Click(sender As Object, e As EventArgs) Handles licRegisterPhone.Click
        Dim frm As frmLicense
        Dim s As String
        Dim v As dbPacket

        On Error GoTo eh

        Dim vLicDetails As New dbPacket
        frm = New frmLicense

        If Not gTapiConfig Then
            If Not ValidateLicenseFields() Then Exit Sub

            licSerial.Text = UCase(licSerial.Text)

            ' The confirmation appears only when the sender is this button.
            If UCase(sender.name) = "LICREGISTERPHONE" Then
                s = QT("You are about to register. It is essential that the registration information is correct.  Please confirm this information or press 'Cancel' and correct it:") & vbNewLine & vbNewLine & _
                    QT("Customer name") & ": " & vbTab & licCustomer.Text & vbNewLine & QT("Contact") & ": " & vbTab & vbTab & licContact.Text & vbNewLine & QT("Telephone") & ": " & vbTab & licTelephone.Text
                If MsgBox(s, MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.OkCancel, gAppDisplayName) <> MsgBoxResult.Ok Then Exit Sub
            End If
        End If
        vLicDetails.Value("Serial") = licSerial.Text
        v = frm.ShowRegister(vLicDetails)

        If v Is Nothing Then Exit Sub

        If Not ValidateLicense(v.Value("Serial"), v.Value("Unlock")) Then
            ' On a rejected unlock code, the serial from the dialog is copied back so that the
            ' user can try again with it.
            licSerial.Text = v.Value("Serial")
            MsgBox(QT("An invalid unlock code was entered. Please try again."), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, gAppDisplayName)
        Else
            MsgBox(QT("License code accepted"), vbInformation Or vbOKOnly, gAppDisplayName)
            bDirty = False
            ItemClick(m_CurrentPage)
        End If

        Exit Sub

eh:
        Common.DealError(Err.Description & "  @  licRegisterPhone_Click")
        Resume Next

    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. It must not touch controls, so the result goes back through
    ''' BeginInvoke.
    ''' </summary>
    Sub LicenseWeb(state As Object)

        Dim sReply() As String
        Dim xValues As dbValues
        Dim sEnterpriseId As String
        Dim sPartnerId As String

        On Error GoTo eh

        Dim RegService As New GalnotecReg.GalnotecReg()

        xValues = CType(state, dbValues)

        ' The enterprise id is sent without hyphens, cut to its first 12 characters and
        ' upper-cased.
        sEnterpriseId = UCase(Mid(Replace(gEnterpriseId, "-", ""), 1, 12))
        sPartnerId = libBranding.GetBrandingText("PartnerId", "")

        RegService.AllowAutoRedirect = True

        ReDim sReply(0)
        sReply = RegService.RegisterUC(CStr(xValues.Value("Serial")), _
                                 CStr(xValues.Value("Customer")), _
                                 CStr(xValues.Value("Contact")), _
                                 CStr(xValues.Value("Address")), _
                                 CStr(xValues.Value("Address2")), _
                                 CStr(xValues.Value("Town")), _
                                 CStr(xValues.Value("PostalCode")), _
                                 CStr(xValues.Value("Country")), _
                                 CStr(xValues.Value("Telephone")), _
                                 CStr(xValues.Value("Email")), _
                                 CStr(xValues.Value("Maintainer")), _
                                 sEnterpriseId, _
                                 sPartnerId, _
                                 "2.6." & CStr(12) & "." & CStr(17148) & "",
                                 CStr(xValues.Value("Province")), _
                                 CStr(xValues.Value("PbxMac")))

        ' A 16-character reply entry is treated as a license code and checked against the serial
        ' locally. If it fails, the whole reply is replaced by one "#"-prefixed message, which
        ' makes the outcome below a failure.
        For Each s As String In sReply

            If Len(s) = 16 Then
                If Not ValidateLicense(xValues.Value("Serial"), s) Then
                    ReDim sReply(0)
                    sReply(0) = "#" & QT("There was a problem.") & " " & QT("Please use one of the other registration methods instead.")
                End If
            End If
        Next

        ' The first reply entry decides the result: 16 characters means success, and anything else
        ' becomes the failure description with "#" removed. An empty or missing reply is reported
        ' as a server problem.
        If sReply.Length >= 1 AndAlso sReply(0) IsNot Nothing Then
            If Len(sReply(0)) = 16 Then
                xValues.Value("Result") = "SUCCESS"
            Else
                xValues.Value("Result") = "FAIL"
                xValues.Value("Description") = QT(Replace(sReply(0), "#", ""))
            End If
        Else
            xValues.Value("Result") = "FAIL"
            xValues.Value("Description") = QT("There was a problem contacting the registration server.")
        End If

        BeginInvoke(New Delegate_LicenseWebResult(AddressOf LicenseWebResult), xValues)

        Exit Sub

eh:
        Common.DealError(Err.Description & "  @  LicenseWeb")
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after an online or trial request and restores the button captions that
    ''' were replaced with "Please wait".
    ''' </summary>
    Sub LicenseWebResult(xValues As dbValues)

        On Error GoTo eh

        licRegisterWeb.Text = QT("&Refresh licenses", True)
        licRegisterWeb.Enabled = True
        licRegisterWeb.Text = QT("Register &online", True)
        licRegisterTrial.Text = QT("&Register for trial", True)

        If xValues.Value("Result") <> "SUCCESS" Then
            ' Recomputes the button states after a failure. This also sets bDirty, because the
            ' form data still has not been saved as registered.
            lic_TextChanged(Nothing, Nothing)
            MsgBox(xValues.Value("Description") & vbNewLine & vbNewLine & QT("Please use one of the other registration methods instead."), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, gAppDisplayName)
            licSerial.ReadOnly = False
            If licSerial.Text = "TRIAL" Then licSerial.Text = ""
        Else
            bDirty = False
            ' On success, the current page is reloaded so that it shows the new license state.
            ItemClick(m_CurrentPage)
        End If

        Exit Sub

eh:
        Common.DealError(Err.Description & "  @  LicenseWebResult")
        Resume Next
    End Sub

    Private Sub pbxPicture_Resize(sender As Object, e As EventArgs) Handles pbxPicture.Resize

        On Error GoTo eh

        ' Below 200 pixels wide the picture is scaled down to fit. At 200 pixels or more it is
        ' centred at its natural size.
        pbxPicture.SizeMode = CType(IIf(pbxPicture.Width < 200, PictureBoxSizeMode.Zoom, PictureBoxSizeMode.CenterImage), PictureBoxSizeMode)

        Exit Sub

eh:
        Common.DealError(Err.Description & "  @  pbxPicture_Resize")
        Resume Next

    End Sub

    ''' <summary>
    ''' Applies the toolbar command to the visible, selected rows, with the toolbar disabled so that
    ''' it cannot be re-entered while DoEvents runs.
    ''' </summary>
    Private Sub tsAD_ButtonClick(sender As Object, sButton As String) Handles tsAD.ButtonClick
        Dim s As String
        Dim x As dbPacket

        On Error GoTo eh

        tsAD.Enabled = False

        ' Goes from the last row down to the first, so RemoveAt never shifts rows that have not
        ' been visited yet.
        For i As Integer = grdAD.Rows.Count - 1 To 0 Step -1

            If grdAD.Rows(i).Visible Then
                If grdAD.Rows(i).Selected Then
                    Select Case UCase(sButton)
                        Case "REMOVE"
                            grdAD.Rows.RemoveAt(i)

                        Case "DOSELECTED"
                            x = CType(grdAD.Rows(i).Tag, dbPacket)
                            ' An empty result means the change was applied, and the row is
                            ' removed. Otherwise the message goes into the last column and the row
                            ' stays, deselected.
                            s = DoAction(x)
                            If Len(s) > 0 Then
                                grdAD.Rows(i).Cells(grdAD.ColumnCount - 1).Value = s
                                grdAD.Rows(i).Selected = False
                            Else
                                grdAD.Rows.RemoveAt(i)
                            End If

                    End Select
                    Application.DoEvents()
                End If
            End If
        Next

        grdAD.ClearSelection()

        tsAD.Enabled = True

        Exit Sub

eh:
        Common.DealError(Err.Description & "  @  tsAD_ButtonClick")
        Resume Next

    End Sub

    ''' <summary>
    ''' Applies one queued change and returns "" on success or a message on failure. A packet with
    ''' no Id fails at once.
    ''' </summary>
    Function DoAction(xAction As dbPacket) As String
        Dim sId As String
        Dim sField As String
        Dim v As dbValues

        On Error GoTo eh

        sId = CStr(xAction.Value("Id"))
        sField = CStr(xAction.Value("Field"))

        If Len(sId) = 0 Then
            DoAction = QT("Error")
            Exit Function
        End If

        Select Case UCase(xAction.Value("Action"))
            Case "CHANGEAD"
                ' The returned string is used as the row result, so an empty return means success.
                DoAction = AD.SetADField(ad2Username.Text, ad2Password.Text, sId, sField, xAction.Value("NewValue"))

            Case "CHANGEUC"
                v = New dbValues
                v.Value(sField) = xAction.Value("NewValue")
                If Not gSession.dbSet("DEVICE", New dbFilter("Id", sId), v).Success Then DoAction = QT("Error")
                ' A successful dbSet leaves the return value unset, so it is turned into "" to
                ' report success to the caller.
                If DoAction Is Nothing Then DoAction = ""

            Case Else
                DoAction = QT("Error")

        End Select

        Exit Function

eh:
        ' Any runtime error reports "Error", so the row stays in the grid with that message.
        DoAction = QT("Error")
        Common.DealError(Err.Description & "  @  DoAction")
        Resume Next

    End Function

End Class
