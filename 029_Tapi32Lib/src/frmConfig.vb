''' <summary>
''' Reads and writes a server name and two check-box flags under one fixed HKLM telephony registry
''' key. On load, each value is read with a default. The connect button trims and stores the values,
''' then reads the server back to check the write. Errors go to HandleError and Resume Next, so a
''' failing statement is skipped and the rest still run.
''' </summary>
Public Class frmConfig
    ''' <summary>
    ''' Load reads this once, so it must be set beforehand: True shows Panel1 and makes the form 200
    ''' tall instead of 125.
    ''' </summary>
    Friend TspMode As Boolean = False
    Friend Sub frmLoad_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        On Error GoTo ErrHandler
        GoTo Start
ErrHandler:
        HandleError("frmConfig.Load", Err)
        Resume Next
Start:
        txtServer.Text = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "Server", "Local"), String)
        txtServer.Text = Trim(txtServer.Text)
        chkNumberName.Checked = IsTrue(CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "NumberName", "0")))
        chkRepresentTransfer.Checked = IsTrue(CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "RepresentTransfer", "1")))
        ' If the whole key is absent, GetValue returns Nothing rather than the "Local" default,
        ' and Trim turns that into an empty string, so this fallback still yields "Local".
        If Len(txtServer.Text) = 0 Then
            txtServer.Text = "Local"
        End If
        Panel1.Visible = TspMode
        Me.Height = IIf((TspMode = True), 200, 125)
    End Sub

    Private Sub btnConnect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConnect.Click
        On Error GoTo ErrHandler
        GoTo Start
ErrHandler:
        HandleError("frmConfig.btnConnect_Click", Err)
        Resume Next
Start:
        txtServer.Text = Trim(txtServer.Text)
        If Len(txtServer.Text) = 0 Then
            txtServer.Text = "Local"
        End If
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "Server", txtServer.Text)
        ' CStr of a Boolean stores the text "True" or "False", which Load later passes to IsTrue.
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "NumberName", CStr(chkNumberName.Checked) & "")
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "RepresentTransfer", CStr(chkRepresentTransfer.Checked) & "")
        ' A SetValue that failed was skipped by Resume Next, so a mismatch here shows the server
        ' name was not stored; only the server value is checked this way.
        If (My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "Server", "") <> txtServer.Text) Then
            MsgBox("Could not store server name in registry. Please run as an administrator", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Tapi32")
        End If
    End Sub

End Class
