' Edits the IP, port and community settings in the shared ConfigTemp packet: load fills the text
' boxes from it, OK replaces it with a packet built from them plus a fixed caption, and Cancel
' leaves it untouched.
Option Explicit On

Friend Class frmConfig
    Inherits System.Windows.Forms.Form

    Private Sub frmConfig_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler
        ' If the shared packet has been set to Nothing, one built with the "Configuration"
        ' argument is used instead.
        If ConfigTemp Is Nothing Then
            ConfigTemp = New UCClient.dbPacket("Configuration")
        End If

        txtIp.Text = ConfigTemp.Value("IP")
        txtPort.Text = ConfigTemp.Value("Port")
        txtCommunity.Text = ConfigTemp.Value("Community")


        Exit Sub
' Errors go to DealError tagged with where they happened, and Resume Next then continues after the
' failing statement.
ErrorHandler:

        Call UCClient.DealError(Err.Description & " @ devPBX.frmConfig.Form_Load")
        Resume Next
    End Sub
    Private Sub OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK.Click
        On Error GoTo ErrorHandler

        ' The packet is replaced rather than edited, so keys read at load are not carried over
        ' unless set again below.
        ConfigTemp = New UCClient.dbPacket

        ConfigTemp.Value("Caption") = "Solvimex"
        ConfigTemp.Value("IP") = txtIp.Text
        ConfigTemp.Value("Port") = txtPort.Text
        ConfigTemp.Value("Community") = txtCommunity.Text

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

        Exit Sub
ErrorHandler:

        Call UCClient.DealError(Err.Description & " @ devPBX.frmConfig.OK_Click")
        Resume Next
    End Sub
    Private Sub cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel.Click
        On Error GoTo ErrorHandler

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

        Exit Sub
ErrorHandler:

        Call UCClient.DealError(Err.Description & " @ devPBX.frmConfig.Cancel_Click")
        Resume Next
    End Sub
    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
End Class
