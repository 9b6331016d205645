' Edits a trunk device record. DrawValues fills the department list and, only when tenants are
' shown and gTenantId is "*", the tenant list. The change handlers copy each edited control's
' value into m_NewValues under the control's name minus its three-letter prefix. SaveValues sets
' m_Cancel when the short name is blank.
Imports UCClient
Public Class editDeviceDT
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub editUser_DrawValues() Handles Me.DrawValues
        ' Any error jumps to dcErr, which reports it and resumes at the line after the failure; on
        ' a normal run the GoTo skips past the handler.
        On Error GoTo dcErr

        GoTo dcDone
dcErr:
        DealError(Err.Description & "  @  editDeviceDE.DrawValues")
        Resume Next
dcDone:

        ' Moves Panel1 onto the first tab at its top-left corner before the lists are filled.
        Panel1.Parent = TabPage1
        Panel1.Location = New System.Drawing.Point(0, 0)
        TabPage1.Text = "Trunk"

        Dim p As dbPacket

        cmbDepartment.Items.Clear()
        If gDepartments IsNot Nothing Then
            For Each p In gDepartments
                p.ToStringName = "Name"
                cmbDepartment.Items.Add(p)
            Next
        End If

        cmbTenantId.Items.Clear()
        If gShowTenants And gTenantId = "*" Then
            ' The "(None)" entry has an empty Id, so picking it stores an empty TenantId.
            p = New dbPacket("Tenant")
            p.Value("Id") = ""
            p.Value("Name") = QT("(None)")
            p.ToStringName = "Name"
            cmbTenantId.Items.Add(p)
            For Each p In gTenants
                p.ToStringName = "Name"
                cmbTenantId.Items.Add(p)
            Next
            ' A stored TenantId of "*" leaves the tenant list with no preselection.
            If m_Entity.Value("TenantId") <> "*" Then SetComboId(cmbTenantId, m_Entity.Value("TenantId"))
            lcmbTenant.Visible = True
            cmbTenantId.Visible = True
        End If

    End Sub

    Private Sub cmb_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTenantId.SelectedIndexChanged
        On Error GoTo ctcErr
        GoTo ctcDone
ctcErr:
        DealError(Err.Description & "  @  editDeviceDE.cmb_SelectedIndexChanged")
        Resume Next
ctcDone:
        ' Drops the "cmb" prefix, so "cmbTenantId" gives the field "TenantId".
        Dim FieldName As String = Mid(sender.name, 4)
        m_NewValues.Value(FieldName, True) = CType(sender, ComboBox).SelectedItem.Id
    End Sub

    Private Sub txt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtState.TextChanged, txtName.TextChanged, txtShortName.TextChanged, cmbDepartment.TextChanged
        On Error GoTo sscErr

        GoTo sscDone
sscErr:
        DealError(Err.Description & "  @  editDeviceDE.txt_TextChanged")
        Resume Next
sscDone:
        Dim FieldName As String = Mid(sender.name, 4)
        m_NewValues.Value(FieldName, True) = sender.text

        ' Typing a name unchecks the PBX-name box; that fires chk_CheckStateChanged, which resets
        ' the font to regular, and then this handler sets it bold.
        If chkUsePbxName.Checked And (sender.name = "txtName") Then
            chkUsePbxName.Checked = False
            chkUsePbxName.Font = New System.Drawing.Font(chkUsePbxName.Font, System.Drawing.FontStyle.Bold)
        End If
    End Sub

    Private Sub chk_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDontMonitor.CheckStateChanged, chkHide.CheckStateChanged, chkUsePbxName.CheckStateChanged, chkInternal.CheckStateChanged
        On Error GoTo sscErr

        GoTo sscDone
sscErr:
        DealError(Err.Description & "  @  editDeviceDA.chk_CheckStateChanged")
        Resume Next
sscDone:
        Dim FieldName As String = Mid(sender.name, 4)
        ' A checked box stores "1" and an unchecked one stores an empty string.
        m_NewValues.Value(FieldName, True) = IIf(sender.checked, "1", "")
        If sender.name = "chkUsePbxName" Then
            chkUsePbxName.Font = New System.Drawing.Font(chkUsePbxName.Font, System.Drawing.FontStyle.Regular)
        End If
    End Sub

    Private Sub editDevice_SaveValues() Handles Me.SaveValues
        On Error GoTo dcErr

        GoTo dcDone
dcErr:
        DealError(Err.Description & "  @  editDeviceDE.editDevice_SaveValues")
        Resume Next
dcDone:

        ' A short name that is empty or only spaces cancels the save.
        m_Cancel = Len(Trim(txtShortName.Text)) = 0
    End Sub


End Class
