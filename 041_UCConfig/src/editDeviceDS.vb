' Device edit form: on DrawValues it moves a panel onto the first tab, fills the department combo
' and, when allowed, a tenant combo, then selects the entity's tenant. Control change handlers
' copy edits into m_NewValues, keyed by the control name minus its three-letter prefix, so control
' names must match field names. SaveValues sets m_Cancel when the short name is blank. Every
' handler reports errors through DealError and then resumes at the next statement.
Imports UCClient

Public Class editDeviceDS

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub editUser_DrawValues() Handles Me.DrawValues
        On Error GoTo PROC_ERR

        Panel1.Parent = TabPage1
        Panel1.Location = New Point(0, 0)
        TabPage1.Text = "Speed dial"

        cmbDepartment.Items.Clear()
        If Not gDepartments Is Nothing Then
            For Each oDepartment As dbPacket In gDepartments
                oDepartment.ToStringName = "Name"
                cmbDepartment.Items.Add(oDepartment)
            Next
        End If

        cmbTenantId.Items.Clear()
        ' Tenant choices are offered only when tenants are shown and the current tenant is "*".
        If gShowTenants And gTenantId = "*" Then
            Dim oTenant As dbPacket
            ' A first entry with an empty Id lets the user pick no tenant.
            oTenant = New dbPacket("Tenant")
            oTenant.Value("Id") = ""
            oTenant.Value("Name") = QT("(None)")
            oTenant.ToStringName = "Name"
            cmbTenantId.Items.Add(oTenant)

            For Each oTenant In gTenants
                oTenant.ToStringName = "Name"
                cmbTenantId.Items.Add(oTenant)
            Next

            ' An entity whose tenant is "*" gets no preselected entry.
            If m_Entity.Value("TenantId") <> "*" Then
                SetComboId(cmbTenantId, m_Entity.Value("TenantId"))
            End If

            lcmbTenant.Visible = True
            cmbTenantId.Visible = True
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  editDeviceDE.DrawValues")
        Resume Next
    End Sub

    Private Sub cmb_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbTenantId.SelectedIndexChanged
        On Error GoTo PROC_ERR

        Dim sName As String
        ' Mid from position 4 drops the prefix, so "cmbTenantId" gives "TenantId".
        sName = Mid(sender.name, 4)
        ' Picking "(None)" stores an empty Id.
        m_NewValues.Value(sName, True) = CType(sender, ComboBox).SelectedItem.Id

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  editDeviceDE.cmb_SelectedIndexChanged")
        Resume Next
    End Sub

    Private Sub txt_TextChanged(sender As Object, e As System.EventArgs) Handles txtName.TextChanged, txtShortName.TextChanged, cmbDepartment.TextChanged, txtState.TextChanged
        On Error GoTo PROC_ERR

        Dim sName As String
        sName = Mid(sender.name, 4)
        m_NewValues.Value(sName, True) = sender.text

        If chkUsePbxName.Checked And sender.name = "txtName" Then
            ' Unchecking raises chk_CheckStateChanged, which sets the font to Regular, so the Bold
            ' on the next line must come after it.
            chkUsePbxName.Checked = False
            chkUsePbxName.Font = New Font(chkUsePbxName.Font, FontStyle.Bold)
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  editDeviceDE.txt_TextChanged")
        Resume Next
    End Sub

    Private Sub chk_CheckStateChanged(sender As Object, e As System.EventArgs) Handles chkUsePbxName.CheckStateChanged, chkDontMonitor.CheckStateChanged, chkHide.CheckStateChanged
        On Error GoTo PROC_ERR

        Dim sName As String
        sName = Mid(sender.name, 4)
        ' A checked box is stored as "1" and an unchecked one as an empty string.
        m_NewValues.Value(sName, True) = IIf(sender.checked, "1", "")

        If sender.name = "chkUsePbxName" Then
            chkUsePbxName.Font = New Font(chkUsePbxName.Font, FontStyle.Regular)
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  editDeviceDA.chk_CheckStateChanged")
        Resume Next
    End Sub

    Private Sub editDevice_SaveValues() Handles Me.SaveValues
        On Error GoTo PROC_ERR

        ' Trim makes a name of only spaces count as empty.
        m_Cancel = Len(Trim(txtShortName.Text)) = 0

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  editDeviceDE.editDevice_SaveValues")
        Resume Next
    End Sub

End Class
