''' <summary>
''' Edits the connection settings held in the shared ConfigTemp packet. Loading copies its IP, trunk
''' access and OsLink values into the controls. OK rebuilds ConfigTemp from the controls and closes
''' with DialogResult.OK, while Cancel closes with DialogResult.Cancel and leaves ConfigTemp as it
''' was. The checkbox also switches the address label's wording, and every handler reports errors
''' through DealError and then resumes.
''' </summary>
Friend Class frmConfig
    Inherits System.Windows.Forms.Form

    Private Sub frmConfig_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrHandler
        txtIp.Text = ConfigTemp.Value("IP")
        txtTrunk.Text = ConfigTemp.Value("TrunkAccess")
        chkHostOS.Checked = IsTrue(ConfigTemp.Value("OsLink", "1"))

        Exit Sub
ErrHandler:
        DealError(Err.Description & " @ devPBX.frmConfig.Form_Load")
        ' Resume Next carries on after the failing statement, so one unreadable value does not
        ' stop the remaining fields from loading.
        Resume Next
    End Sub

    Private Sub OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK.Click
        On Error GoTo ErrHandler
        ' ConfigTemp is replaced rather than updated, so any key not written below is lost from
        ' the saved settings.
        ConfigTemp = New UCClient.dbPacket
        ConfigTemp.Value("Caption") = "Samsung OfficeServ"
        ' The checkbox state is stored as the text "1" or "0", which the load handler passes back
        ' through IsTrue.
        ConfigTemp.Value("OsLink", True) = IIf(chkHostOS.Checked, "1", "0")
        ConfigTemp.Value("IP") = txtIp.Text
        ConfigTemp.Value("TrunkAccess") = txtTrunk.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
        Exit Sub
ErrHandler:
        DealError(Err.Description & " @ devPBX.frmConfig.OK_Click")
        Resume Next
    End Sub


    Private Sub cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel.Click
        On Error GoTo ErrHandler
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
        Exit Sub
ErrHandler:
        DealError(Err.Description & " @ devPBX.frmConfig.Cancel_Click")
        Resume Next
    End Sub

    Private Sub chkHostOs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHostOS.CheckedChanged
        On Error GoTo ErrHandler

        If chkHostOS.Checked Then
            eLabel.Text = "PBX &IP address:"
        Else
            eLabel.Text = "OS Link &IP address:"
        End If
        Exit Sub
ErrHandler:
        DealError(Err.Description & " @ devPBX.chkHostOs_CheckedChanged")
        Resume Next
    End Sub

    Private Sub Label2_Click(sender As System.Object, e As System.EventArgs) Handles Label2.Click

    End Sub
End Class
