' Dialog that edits the driver configuration held in ConfigTemp. Load copies IP and TrunkAccess
' into the text boxes, OK rebuilds ConfigTemp from them, and Cancel leaves it untouched.
' DialogResult tells the caller which of these happened.
Imports torviniaIPOffice1.TapiEquipment

Partial Friend Class frmConfig

    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub frmConfig_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        On Error GoTo HandleError

        txtIp.Text = ConfigTemp.Value("IP", Nothing)
        txtTrunk.Text = ConfigTemp.Value("TrunkAccess", Nothing)

TidyUpAndExit:
        Exit Sub

HandleError:
        DealError(Err.Description & " @ devPBX.frmConfig.Form_Load")
        GoTo TidyUpAndExit
        Resume Next
    End Sub

    Private Sub OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK.Click

        On Error GoTo HandleError

        ' ConfigTemp is replaced rather than updated, so on OK any keys other than Caption, IP and
        ' TrunkAccess are dropped.
        ConfigTemp = New UCClient.dbPacket

        ConfigTemp.Value("Caption", Nothing) = "Avaya IP Office"
        ConfigTemp.Value("IP", Nothing) = txtIp.Text
        ConfigTemp.Value("TrunkAccess", Nothing) = txtTrunk.Text

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

TidyUpAndExit:
        Exit Sub

HandleError:
        DealError(Err.Description & " @ devPBX.frmConfig.OK_Click")
        GoTo TidyUpAndExit
        Resume Next
    End Sub


    Private Sub cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel.Click
        On Error GoTo HandleError

        ' Cancel changes only DialogResult, so the caller keeps the ConfigTemp it had before the
        ' dialog opened.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

TidyUpAndExit:
        Exit Sub

HandleError:

        DealError(Err.Description & " @ devPBX.frmConfig.Cancel_Click")
        GoTo TidyUpAndExit
        Resume Next
    End Sub

End Class
