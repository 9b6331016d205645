''' <summary>
''' Edits a device record: DrawValues places Panel1 on the Agent tab, fills the department list and,
''' when allowed, the tenant list, then preselects the record's tenant from m_Entity. Each change
''' handler drops the three-letter prefix of the control's name to get a field key and writes the
''' new value into m_NewValues. Editing the name clears the Use PBX name check box and shows it in
''' bold.
''' </summary>
Public Class editDeviceDA
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub editUser_DrawValues() Handles Me.DrawValues
        ' The GoTo skips the EH handler. Any error in the body is reported through DealError, and
        ' Resume Next continues with the following statement.
        On Error GoTo EH

        GoTo EXITSUB
EH:
        DealError(Err.Description & "  @  editDeviceDA.DrawValues")
        Resume Next
EXITSUB:
        Panel1.Parent = TabPage1
        Panel1.Location = New Point(0, 0)

        TabPage1.Text = "Agent"

        Dim xDevice As UCClient.dbPacket
        cmbDepartment.Items.Clear()
        If gDepartments IsNot Nothing Then
            For Each xDevice In gDepartments
                xDevice.ToStringName = "Name"
                cmbDepartment.Items.Add(xDevice)
            Next
        End If

        cmbTenantId.Items.Clear()
        ' The tenant picker is filled and shown only when gShowTenants is set and gTenantId is
        ' "*"; otherwise it stays empty and hidden.
        If gShowTenants And gTenantId = "*" Then
            ' Add special (None)
            xDevice = New UCClient.dbPacket("Tenant")
            ' Choosing this entry stores an empty TenantId through cmb_SelectedIndexChanged.
            xDevice.Value("Id", Nothing) = ""
            xDevice.Value("Name", Nothing) = QT("(None)", False, "", "")
            xDevice.ToStringName = "Name"
            cmbTenantId.Items.Add(xDevice)

            For Each xDevice In gTenants
                xDevice.ToStringName = "Name"
                cmbTenantId.Items.Add(xDevice)
            Next

            ' A TenantId of "*" leaves the combo with no selection.
            If m_Entity.Value("TenantId", Nothing) <> "*" Then
                SetComboId(cmbTenantId, m_Entity.Value("TenantId", Nothing))
            End If

            lcmbTenant.Visible = True
            cmbTenantId.Visible = True
        End If
    End Sub

    Private Sub cmb_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTenantId.SelectedIndexChanged

        On Error GoTo EH

        GoTo EXITSUB
EH:
        DealError(Err.Description & "  @  editDeviceDE.cmb_SelectedIndexChanged")
        Resume Next
EXITSUB:
        ' Dropping the first three characters gives the field key, e.g. "cmbTenantId" becomes
        ' "TenantId".
        Dim key = Mid(sender.name, 4)
        m_NewValues.Value(key, True) = CType(sender, ComboBox).SelectedItem.Id
    End Sub

    Private Sub txt_TextChanged(sender As Object, e As EventArgs) Handles txtState.TextChanged, txtName.TextChanged, txtShortName.TextChanged, cmbDepartment.TextChanged

        On Error GoTo EH

        GoTo EXITSUB
EH:
        DealError(Err.Description & "  @  editDeviceDA.txt_TextChanged")
        Resume Next
EXITSUB:
        Dim key = Mid(sender.name, 4)
        m_NewValues.Value(key, True) = sender.text
        ' if the name has been changed but we still want to use the PBX name, warn user
        If chkUsePbxName.Checked And (sender.name = "txtName") Then
            ' Unchecking raises chk_CheckStateChanged first, which stores "" and resets the font
            ' to regular. The bold font set next is therefore what stays visible until the box is
            ' toggled again.
            chkUsePbxName.Checked = False
            chkUsePbxName.Font = New System.Drawing.Font(chkUsePbxName.Font, FontStyle.Bold)
        End If
    End Sub

    Private Sub chk_CheckStateChanged(sender As Object, e As EventArgs) Handles chkUsePbxName.CheckStateChanged, chkDontMonitor.CheckStateChanged, chkHide.CheckStateChanged
        On Error GoTo EH

        GoTo EXITSUB
EH:
        DealError(Err.Description & "  @  editDeviceDA.chk_CheckStateChanged")
        Resume Next
EXITSUB:
        Dim key = Mid(sender.name, 4)
        ' A checked box is stored as "1" and an unchecked one as an empty string.
        m_NewValues.Value(key, True) = IIf(sender.checked, "1", "")

        If sender.name = "chkUsePbxName" Then
            chkUsePbxName.Font = New System.Drawing.Font(chkUsePbxName.Font, FontStyle.Regular)
        End If
    End Sub

End Class
