' Edits the IP address and trunk access settings held in EquipmentGlobal.ConfigTemp. Loading the
' form copies them into the text boxes, OK writes a fresh packet and closes with DialogResult OK,
' and Cancel closes with DialogResult Cancel, leaving ConfigTemp as it was.
Imports UCClient

Friend Class frmConfig
	
	
	Private Sub frmConfig_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		On Error GoTo Form_Load_Error
		
		txtIp.Text = CStr(EquipmentGlobal.ConfigTemp.Value("IP", Nothing))
		txtTrunk.Text = CStr(EquipmentGlobal.ConfigTemp.Value("TrunkAccess", Nothing))
		
		
Exit Sub
Form_Load_Error: 
		DealError(Err.Description & " @ devPBX.frmConfig.Form_Load")
		Resume Next

	End Sub
	
	Private Sub OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK.Click
		On Error GoTo OK_Click_Error
		
		' A new packet replaces the old one, so only the caption, IP and trunk access keys are
		' kept; any other key that ConfigTemp held is dropped.
		EquipmentGlobal.ConfigTemp = New dbPacket
		EquipmentGlobal.ConfigTemp.Value("Caption", Nothing) = "Avaya IP Office"
		EquipmentGlobal.ConfigTemp.Value("IP", Nothing) = txtIp.Text
		EquipmentGlobal.ConfigTemp.Value("TrunkAccess", Nothing) = txtTrunk.Text
		
		DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Close()
		
Exit Sub
OK_Click_Error: 
		DealError(Err.Description & " @ devPBX.frmConfig.OK_Click")
		Resume Next

	End Sub
	
	Private Sub cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel.Click
		On Error GoTo Cancel1_Click_Error
		
		DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Close()
		
Exit Sub
Cancel1_Click_Error: 
		DealError(Err.Description & " @ devPBX.frmConfig.Cancel_Click")
		Resume Next

	End Sub
End Class
