' Dialog for editing the LG settings kept in the shared ConfigTemp packet. On load it copies
' PBXFullType, IP and TrunkAccess into the controls. OK builds a new packet from the controls and
' closes with DialogResult.OK. Cancel closes without changing ConfigTemp.
Option Explicit On
Imports UCClient

Friend Class frmConfig
    Inherits System.Windows.Forms.Form

    Private Sub frmConfig_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        On Error GoTo errHandler

        ' Any PBXFullType other than exactly "LG IPECS" selects the LDK option.
        radLDK.Checked = ConfigTemp.Value("PBXFullType") <> "LG IPECS"
        radIpecs.Checked = ConfigTemp.Value("PBXFullType") = "LG IPECS"
        txtIp.Text = CStr(ConfigTemp.Value("IP"))
        txtTrunk.Text = CStr(ConfigTemp.Value("TrunkAccess"))

        Exit Sub
errHandler:
        DealError(Err.Description & " @ devPBX.frmConfig.Form_Load")
        ' The error is reported and execution carries on, so the other controls still get filled.
        Resume Next
    End Sub


    Private Sub OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK.Click

        On Error GoTo errHandler

        ' A new packet replaces the old one, so any key not set below is dropped.
        ConfigTemp = New dbPacket

        ConfigTemp.Value("Caption") = "LG"
        ConfigTemp.Value("PBXFullType") = IIf(radLDK.Checked, "LG LDK", "LG IPECS")

        ConfigTemp.Value("IP") = txtIp.Text
        ConfigTemp.Value("TrunkAccess") = txtTrunk.Text

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()


        Exit Sub
errHandler:
        DealError(Err.Description & " @ devPBX.frmConfig.OK_Click")
        Resume Next
    End Sub


    Private Sub cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel.Click
        On Error GoTo errHandler
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
        Exit Sub
errHandler:
        DealError(Err.Description & " @ devPBX.frmConfig.Cancel_Click")
        Resume Next
    End Sub


End Class
