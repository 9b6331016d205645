' Dialog that edits the Asterisk connection settings held in EquipmentGlobal.ConfigTemp. Loading
' fills the text boxes from that packet. OK replaces the packet with a new one built from the
' boxes and closes with an OK result, while Cancel closes with a Cancel result and leaves the
' packet alone.
Imports UCClient
Imports UCClient.modMain
Imports UCClient.modLanguage
Class frmConfig

    Private Sub frmConfig_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo E0

        ' Jumps past the handler on the normal path. An error sends control to E0, which reports
        ' it through DealError and resumes at the statement after the one that failed.
        GoTo E1
E0:
        DealError(Err.Description & " @ " & "devPBX.frmConfig.Form_Load")
        Resume Next
E1:

        txtOCI.Text = EquipmentGlobal.ConfigTemp("IP")
        txtPort.Text = EquipmentGlobal.ConfigTemp("Port")
        txtUser.Text = EquipmentGlobal.ConfigTemp("User")
        txtPassword.Text = EquipmentGlobal.ConfigTemp("Password")
        txtTrunk.Text = EquipmentGlobal.ConfigTemp("TrunkAccess")

    End Sub

    Private Sub OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK.Click
        On Error GoTo E0

        GoTo E1
E0:
        DealError(Err.Description & " @ " & "devPBX.frmConfig.OK_Click")
        Resume Next
E1:

        ' Because a fresh packet is built, any earlier keys not set below are not carried over,
        ' and Caption is always reset.
        EquipmentGlobal.ConfigTemp = New dbPacket
        EquipmentGlobal.ConfigTemp("Caption") = "Asterisk"
        EquipmentGlobal.ConfigTemp("IP") = txtOCI.Text
        EquipmentGlobal.ConfigTemp("Port") = txtPort.Text
        EquipmentGlobal.ConfigTemp("User") = txtUser.Text
        EquipmentGlobal.ConfigTemp("Password") = txtPassword.Text
        EquipmentGlobal.ConfigTemp("TrunkAccess") = txtTrunk.Text

        ' Lets the code that opened the dialog tell an OK from a Cancel.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel.Click
        On Error GoTo E0

        GoTo E1
E0:
        DealError(Err.Description & " @ " & "devPBX.frmConfig.Cancel_Click")
        Resume Next
E1:
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub


End Class
