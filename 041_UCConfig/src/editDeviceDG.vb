' Edit form for a device: DrawValues fills the department and tenant combos, and the change
' handlers copy each control's value into m_NewValues. The key is the control name minus its
' three-letter prefix. SaveValues sets m_Cancel when the short name is blank. Each handler sends
' errors to DealError and resumes at the next statement.
Imports UCClient

Public Class editDeviceDG

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub editUser_DrawValues() Handles MyBase.DrawValues
        On Error GoTo ErrorHandler
        ' Panel1 is moved onto TabPage1 at its top-left corner.
        Panel1.Parent = TabPage1
        Panel1.Location = New Point(0, 0)
        TabPage1.Text = "Agent"
        Dim ent As dbPacket

        cmbDepartment.Items.Clear()

        If Not gDepartments Is Nothing Then
            For Each ent In gDepartments
                ent.ToStringName = "Name"
                cmbDepartment.Items.Add(ent)
            Next
        End If

        cmbTenantId.Items.Clear()
        ' The tenant combo is filled and shown only when tenants are enabled and the current
        ' tenant is "*".
        If gShowTenants And gTenantId = "*" Then
            ent = New dbPacket("Tenant")
            ' The blank Id gives a "(None)" choice ahead of the real tenants.
            ent.Value("Id", Nothing) = ""
            ent.Value("Name", Nothing) = QT("(None)", False, "", "")
            ent.ToStringName = "Name"
            cmbTenantId.Items.Add(ent)

            For Each ent In gTenants
                ent.ToStringName = "Name"
                cmbTenantId.Items.Add(ent)
            Next
            ' A "*" TenantId leaves the combo unselected.
            If m_Entity.Value("TenantId", Nothing) <> "*" Then SetComboId(cmbTenantId, m_Entity.Value("TenantId", Nothing))
            lcmbTenant.Visible = True
            cmbTenantId.Visible = True
        End If


        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  editDeviceDG.DrawValues")
        Resume Next
    End Sub

    Private Sub cmb_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTenantId.SelectedIndexChanged
        On Error GoTo ErrorHandler
        Dim s As String
        s = Mid(sender.name, 4)
        ' The selected tenant's Id is stored, so "cmbTenantId" writes key "TenantId".
        m_NewValues.Value(s, True) = CType(sender, ComboBox).SelectedItem.Id
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  editDeviceDE.cmb_SelectedIndexChanged")
        Resume Next
    End Sub

    ''' <summary>
    ''' The department combo is handled here, so it stores its text under "Department" rather than
    ''' an Id.
    ''' </summary>
    Private Sub txt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
                    txtDDI.TextChanged, _
                    cmbDepartment.TextChanged, _
                    txtShortName.TextChanged, _
                    txtName.TextChanged, _
                    txtState.TextChanged
        On Error GoTo ErrorHandler
        Dim s As String
        s = Mid(sender.name, 4)
        m_NewValues.Value(s, True) = sender.text
        ' Unchecking raises CheckStateChanged at once, which sets the font to Regular. Bold is
        ' applied after, so it stays.
        If chkUsePbxName.Checked And sender.name = "txtName" Then
            chkUsePbxName.Checked = False
            chkUsePbxName.Font = New Font(chkUsePbxName.Font, FontStyle.Bold)
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  editDeviceDG.txt_TextChanged")
        Resume Next
    End Sub

    Private Sub chk_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chkUsePbxName.CheckStateChanged, chkDontMonitor.CheckStateChanged, chkHide.CheckStateChanged
        On Error GoTo ErrorHandler
        Dim s As String
        s = Mid(sender.name, 4)
        ' A checked box stores "1" and an unchecked one stores "".
        m_NewValues.Value(s, True) = IIf(sender.checked, "1", "")
        If sender.name = "chkUsePbxName" Then
            chkUsePbxName.Font = New Font(chkUsePbxName.Font, FontStyle.Regular)
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  editDeviceDG.chk_CheckStateChanged")
        Resume Next
    End Sub

    Private Sub editDevice_SaveValues() Handles MyBase.SaveValues
        On Error GoTo ErrorHandler
        ' A short name of spaces only, for example "  ", trims to length 0 and cancels the save.
        m_Cancel = (Len(Trim(txtShortName.Text)) = 0)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  editDeviceDE.editDevice_SaveValues")
        Resume Next
    End Sub

End Class
