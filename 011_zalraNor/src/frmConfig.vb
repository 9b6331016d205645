''' <summary>
''' The driver's settings dialog, which Configure shows modally. It edits the PBX address in
''' ConfigTemp; Cancel leaves ConfigTemp as it was.
''' </summary>
Friend Class frmConfig
    Inherits Form
    Private WithEvents txtIP As New TextBox With {.Left = 90, .Top = 12, .Width = 160}
    Private WithEvents OK As New Button With {.Text = "OK", .Left = 94, .Top = 44, .DialogResult = DialogResult.OK}
    Private WithEvents Cancel As New Button With {.Text = "Cancel", .Left = 175, .Top = 44, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "PBX configuration"
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Drawing.Size(264, 80)
        Controls.AddRange(New Control() {New Label With {.Text = "IP address:", .Left = 10, .Top = 15, .Width = 78}, txtIP, OK, Cancel})
        AcceptButton = OK : CancelButton = Cancel
    End Sub

    Private Sub frmConfig_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        txtIP.Text = ConfigTemp.Value("Ip")
    End Sub

    Private Sub OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK.Click
        ConfigTemp.Value("Ip") = txtIP.Text
    End Sub
End Class
