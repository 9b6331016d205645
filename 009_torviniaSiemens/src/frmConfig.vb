' Edits the IP and port held in the shared ConfigTemp packet. Loading fills the two text boxes
' from ConfigTemp, creating it first if absent; OK swaps in a new packet built from the boxes and
' closes with an OK result, while Cancel closes without touching ConfigTemp.
Option Strict Off
Option Explicit On
Friend Class frmConfig
	Inherits System.Windows.Forms.Form

	Private Sub frmConfig_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler
		
		If ConfigTemp Is Nothing Then
			ConfigTemp = New UCClient.dbPacket("Configuration")
		End If
		txtIp.Text = ConfigTemp.Value("IP")
		txtPort.Text = ConfigTemp.Value("Port")
		
		Exit Sub
ErrorHandler: 
		DealError(Err.Description & " @ devPBX.frmConfig.Form_Load")
		' Resume Next reports the error and carries on at the following statement, so one failed
		' field read does not stop the other.
		Resume Next
	End Sub
	
	Private Sub OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK.Click
        On Error GoTo ErrorHandler
		
		' A fresh packet replaces the old one, so values other than the three set below are not
		' carried over.
		ConfigTemp = New UCClient.dbPacket
		
		ConfigTemp.Value("Caption") = "Unify"
		ConfigTemp.Value("IP") = txtIp.Text
        ConfigTemp.Value("Port") = txtPort.Text

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
		
		Exit Sub
ErrorHandler: 
		DealError(Err.Description & " @ devPBX.frmConfig.OK_Click")
		Resume Next
	End Sub
	
	Private Sub cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel.Click
        On Error GoTo ErrorHandler
		
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
		
		Exit Sub
ErrorHandler: 
		DealError(Err.Description & " @ devPBX.frmConfig.Cancel_Click")
		Resume Next
	End Sub
	
	Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		
	End Sub
	
End Class
