''' <summary>
''' Edits the Port and TrunkAccess settings held in EquipmentGlobal.ConfigTemp. On load, the two
''' stored values fill the text boxes. OK rebuilds ConfigTemp from the boxes and closes with
''' DialogResult.OK, while Cancel closes with DialogResult.Cancel and leaves ConfigTemp as it was.
''' Each handler sends errors to DealError, tagged with its own name.
''' </summary>
Friend Class frmConfig
	Inherits System.Windows.Forms.Form

	Private Sub frmConfig_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

		On Error GoTo PROC_ERR

		txtPort.Text = CStr(EquipmentGlobal.ConfigTemp.Value("Port", Nothing))
		txtTrunk.Text = CStr(EquipmentGlobal.ConfigTemp.Value("TrunkAccess", Nothing))

PROC_EXIT:
		Exit Sub

PROC_ERR:
		Call DealError(Err.Description & " @ devPBX.frmConfig.Form_Load")
		Resume PROC_EXIT

	End Sub

	Private Sub OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK.Click

		On Error GoTo PROC_ERR

		' A fresh packet replaces the old one, so any other keys ConfigTemp held are dropped and
		' only Caption, Port and TrunkAccess remain.
		EquipmentGlobal.ConfigTemp = New UCClient.dbPacket
		EquipmentGlobal.ConfigTemp.Value("Caption", Nothing) = "uaCSTA Handsets"
		EquipmentGlobal.ConfigTemp.Value("Port", Nothing) = txtPort.Text
		EquipmentGlobal.ConfigTemp.Value("TrunkAccess", Nothing) = txtTrunk.Text

		DialogResult = System.Windows.Forms.DialogResult.OK
		Close()

PROC_EXIT:
		Exit Sub

PROC_ERR:
		Call DealError(Err.Description & " @ devPBX.frmConfig.OK_Click")
		Resume PROC_EXIT

	End Sub

	Private Sub cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel.Click

		On Error GoTo PROC_ERR

		DialogResult = System.Windows.Forms.DialogResult.Cancel
		Close()

PROC_EXIT:
		Exit Sub

PROC_ERR:
		Call DealError(Err.Description & " @ devPBX.frmConfig.Cancel_Click")
		Resume PROC_EXIT

	End Sub

End Class
