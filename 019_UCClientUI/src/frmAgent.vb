' Shows a modal dialog that collects agent, group and PIN values and passes them to a telephony
' device to log an agent in or out. AttemptLoginOut reads the device's capabilities to choose
' which input panels appear, then shows the form, and the OK and Cancel handlers set the dialog
' result that closes it. Each routine jumps past its error block to Finish; an error jumps back to
' report through DealError.
Imports UCClient

Class frmAgent

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        On Error GoTo Failed
        GoTo Finish
Failed:
        DealError(Err.Description & "  @  frmAgent.OK_Click")
        Resume Next
Finish:
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        On Error GoTo Failed
        GoTo Finish
Failed:
        DealError(Err.Description & "  @  frmAgent.Cancel_Click")
        Resume Next
Finish:
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Public Function AttemptLoginOut(ByVal frmParent As System.Windows.Forms.Form, _Device As Interfaces.IDeviceTelephony, sCommand As String) As dbResult
        On Error GoTo Failed
        GoTo Finish
Failed:
        DealError(Err.Description & "  @  frmAgent.AttemptLoginOut")
        ' An error anywhere after this point lands here and returns a FAILURE result carrying the
        ' error text, instead of raising it.
        AttemptLoginOut = New dbResult("FAILURE", Err.Description)
        Exit Function
Finish:

        Dim _Capabilities As dbPacket = CType(_Device.GetProperty("Capabilities"), dbPacket)
        ' The capability key is built from the command, so "Logout" reads "AgentLogout", whose
        ' text lists the fields that action needs.
        Dim sCapabilities As String = _Capabilities.Value("Agent" & sCommand)

        ' Each panel appears only if its field name occurs in the capability text, compared
        ' without regard to case.
        pnlAgent.Visible = (InStr(sCapabilities, "AgentId", vbTextCompare) > 0) = True
        pnlGroup.Visible = (InStr(sCapabilities, "AcdGroup", vbTextCompare) > 0) = True
        pnlPassword.Visible = (InStr(sCapabilities, "Pin", vbTextCompare) > 0) = True

        If gTranslate IsNot Nothing Then
            Me.RightToLeft = gTranslate.RightToLeft
            Me.RightToLeftLayout = (gTranslate.RightToLeft <> System.Windows.Forms.RightToLeft.No)
        End If

        Dim attemptResult = Me.ShowDialog(frmParent)
        txtUser.Text = Trim(txtUser.Text)
        txtGroup.Text = Trim(txtGroup.Text)
        txtPassword.Text = Trim(txtPassword.Text)

        ' Closing by any route other than OK, such as Cancel, returns ABORTED without calling the
        ' device.
        If attemptResult <> System.Windows.Forms.DialogResult.OK Then
            Return New dbResult("FAILURE", "ABORTED")
        End If


        Dim aResult As dbResult
        ' Only "LOGOUT", in any letter case, logs out; every other command value logs in and sends
        ' the PIN.
        Select Case UCase(sCommand)
            Case "LOGOUT"
                aResult = _Device.AgentLogout(txtUser.Text, txtGroup.Text)
            Case Else
                aResult = _Device.AgentLogin(txtUser.Text, txtGroup.Text, txtPassword.Text)
        End Select

        AttemptLoginOut = aResult
    End Function

    Private Sub frmAgent_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo Failed
        GoTo Finish
Failed:
        DealError(Err.Description & "  @  frmAgent.Load")
        Resume Next
Finish:
        Translate(Me)

        If Me.txtUser.Visible = True Then
            Me.txtUser.Focus()
        ElseIf Me.txtGroup.Visible = True Then
            Me.txtGroup.Focus()
        End If

        ShowHelp(Me, 0)
    End Sub
End Class
