' Lets the user edit an IP setting held in the shared ConfigTemp packet. Load fills the text box
' from ConfigTemp. OK replaces ConfigTemp with a new packet holding a fixed caption and the typed
' IP, then closes with an OK result. Cancel closes without touching ConfigTemp.
Imports UCClient

Friend Class frmConfig
    Inherits Form
    Private Sub frmConfig_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        ' Errors after Begin are reported by dealerror, and Resume Next then runs the
        ' following statement.
        On Error GoTo dealerror
        GoTo Begin
dealerror:
        Call DealError(Err.Description & " @ devPBX.frmConfig.Form_Load")
        Resume Next
Begin:
        txtIP.Text = CStr(ConfigTemp.Value("IP"))
    End Sub
    Private Sub OK_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles OK.Click
        On Error GoTo dealerror
        GoTo Begin
dealerror:
        Call DealError(Err.Description & " @ devPBX.frmConfig.OK_Click")
        Resume Next
Begin:
        ' A fresh packet replaces the old one, so any other keys the previous ConfigTemp held are
        ' dropped.
        ConfigTemp = New dbPacket
        ConfigTemp.Value("Caption") = "Nortel"
        ConfigTemp.Value("IP") = txtIP.Text
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub cancel_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Cancel.Click
        On Error GoTo dealerror
        GoTo Begin
dealerror:
        Call DealError(Err.Description & " @ devPBX.frmConfig.Cancel_Click")
        Resume Next
Begin:
        ' ConfigTemp is left as it was, so the caller still sees the values from before the dialog
        ' opened.
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
