''' <summary>
''' Edits the IP and trunk access settings held in the shared ConfigTemp packet. Load copies both
''' into the text boxes. OK replaces ConfigTemp with the typed values and closes with
''' DialogResult.OK. Cancel closes without touching it.
''' </summary>
Friend Class frmConfig
	
    Private Sub frmConfig_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo frmConfig_LoadError

        txtIp.Text = CStr(ConfigTemp.Value("IP"))
        txtTrunk.Text = CStr(ConfigTemp.Value("TrunkAccess"))

        Exit Sub

frmConfig_LoadError:
        DealError(Err.Description & " @ devPBX.frmConfig.Form_Load")
        ' Resume Next keeps going past the failing line, so one bad value still lets the other box
        ' fill.
        Resume Next

    End Sub

    Private Sub OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK.Click
        On Error GoTo OK_Click_Error

        ' A new packet replaces the old one, so keys beyond these three are not carried over.
        ConfigTemp = New UCClient.dbPacket
        With ConfigTemp
            .Value("Caption") = "Avaya IP Office"
            .Value("IP") = txtIp.Text
            .Value("TrunkAccess") = txtTrunk.Text
        End With

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

        Exit Sub

OK_Click_Error:
        DealError(Err.Description & " @ devPBX.frmConfig.OK_Click")
        Resume Next
    End Sub

    Private Sub cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel.Click
        On Error GoTo Cancel_Click_Error

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
        Exit Sub

Cancel_Click_Error:
        DealError(Err.Description & " @ devPBX.frmConfig.Cancel_Click")
        Resume Next
    End Sub


End Class
