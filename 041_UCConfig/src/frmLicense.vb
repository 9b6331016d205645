' Collects a serial and unlock code in a modal dialog and writes them back into the license packet
' passed in. ShowRegister fills the fields, picks a web link or a phone message, then blocks on
' ShowDialog until the OK or Cancel handler sets DialogResult and closes the form. The TextChanged
' handler keeps OK disabled until both codes have acceptable lengths.
Imports UCClient.UCAssembly
Imports UCClientUI.UCClientUI

Partial Public Class frmLicense
#Region "FORM Event Handlers"

    Public Function ShowRegister(ByVal xLicense As UCClient.dbPacket) As UCClient.dbPacket
        ' Errors go to L0, which reports them and resumes at the next statement; the GoTo L1 skips
        ' that handler on the normal path.
        On Error GoTo L0
        GoTo L1
L0:
        DealError(Err.Description & "  @  frmLicense.ShowUpgrade")
        Resume Next
L1:
        Dim xReg As String

        xReg = GetBrandingText("LicensingWeb", "")    'NOBRND

        ' Site code is the enterprise id with dashes removed, cut to 12 characters and uppercased,
        ' e.g. "ab-cd" gives "ABCD".
        txtSite.Text = UCase(Mid(Replace(gEnterpriseId, "-", ""), 1, 12))
        txtSerial.Text = xLicense.Value("Serial")

        ' A serial that already has 8 characters is locked against editing.
        txtSerial.ReadOnly = (Len(txtSerial.Text) = 8)

        If Len(xReg) > 0 Then
            Label1.Text = QT("For instructions on how to register please visit:")
            Link.Text = xReg
        Else
            xReg = GetBrandingText("SupportTel", "+44 20 7946 0000")    'NOBRND
            Label1.Text = QT("Please telephone the registration hotline on <1>. Operating hours are <2>.",
                                False, xReg, GetBrandingText("SupportHours", "Monday to Friday 9h00 to 17h00"))   'NOBRND
            Link.Text = ""
        End If

        Me.ShowDialog()


        ' Cancel or closing the form returns Nothing and leaves the packet unchanged, so callers
        ' must check for it.
        If Me.DialogResult <> DialogResult.OK Then Return Nothing

        ' Zeros in the serial become the letter O, while in the unlock code letters O or o become
        ' zeros after dashes are dropped, e.g. "1O2-3" gives "1023".
        xLicense.Value("Serial") = UCase(Replace(txtSerial.Text, "0", "O", 1, -1, CompareMethod.Text))
        xLicense.Value("Unlock") = UCase(Replace(Replace(txtUnlock.Text, "-", ""), "O", "0", 1, -1, CompareMethod.Text))
        Return xLicense

    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        On Error GoTo L0
        GoTo L1
L0:
        DealError(Err.Description & "  @  frmLicense.OK_Button_Click")
        Resume Next
L1:
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        On Error GoTo L0
        GoTo L1
L0:
        DealError(Err.Description & "  @  frmLicense.Cancel_Button_Click")
        Resume Next
L1:
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub txt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSerial.TextChanged,
                                                                                                     txtUnlock.TextChanged
        On Error GoTo L0
        GoTo L1
L0:
        DealError(Err.Description & "  @  frmLicense.txt_TextChanged")
        Resume Next
L1:
        ' The 19-character unlock length is checked before the dashes are removed in ShowRegister.
        If (UCase(txtSerial.Text) = "TRIAL" Or Len(txtSerial.Text) = 8) And Len(txtUnlock.Text) = 19 Then
            btnOk.Enabled = True
        Else
            btnOk.Enabled = False
        End If
    End Sub

    Private Sub frmLicense_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo L0
        GoTo L1
L0:
        DealError(Err.Description & "  @  frmLicense.Load")
        Resume Next
L1:
        Me.Text = QT(Me.Text)
        UCClientUi.Translate(Panel1)
    End Sub

    Private Sub Link_Click(sender As Object, e As EventArgs) Handles Link.Click
        On Error GoTo L0
        GoTo L1
L0:
        DealError(Err.Description & "  @  frmLicense.Link_Click")
        Resume Next
L1:
        ' Link.Text holds the LicensingWeb value set in ShowRegister.
        System.Diagnostics.Process.Start(Link.Text)
    End Sub

#End Region
End Class
