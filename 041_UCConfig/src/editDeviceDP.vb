''' <summary>
''' Edit panel for a device record: DrawValues moves Panel1 onto the first tab, renamed "Park", and
''' fills the department combo and, only when tenants are shown and gTenantId is "*", the tenant
''' combo. Each change handler copies its control's value into m_NewValues under the control name
''' minus its first three characters. SaveValues sets m_Cancel when the short name is blank.
''' </summary>
Public Class editDeviceDP

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub editUser_DrawValues() Handles Me.DrawValues
        ' Any error is passed to DealError, then Resume Next carries on with the statement after
        ' the failing one.
        On Error GoTo localError

        ' Skips past the handler block so it runs only on an error.
        GoTo localContinue

localError:
        Call DealError(Err.Description & "  @  editDeviceDE.DrawValues") 'optionally goto here on error.
        Resume Next
localContinue:

        Panel1.Parent = TabPage1
        Panel1.Location = New Point(0, 0)
        TabPage1.Text = "Park"

        Dim dv As UCClient.dbPacket
        cmbDepartment.Items.Clear()
        If gDepartments IsNot Nothing Then
            For Each dv In gDepartments
                dv.ToStringName = "Name"
                cmbDepartment.Items.Add(dv)
            Next
        End If
        cmbTenantId.Items.Clear()
        If gShowTenants And gTenantId = "*" Then
            ' A first "(None)" entry with an empty Id lets the user clear the tenant.
            dv = New UCClient.dbPacket("Tenant")
            dv.Value("Id", Nothing) = ""
            dv.Value("Name", Nothing) = QT("(None)", False, "", "")
            dv.ToStringName = "Name"
            cmbTenantId.Items.Add(dv)
            For Each dv In gTenants
                dv.ToStringName = "Name"
                cmbTenantId.Items.Add(dv)
            Next
            ' An entity whose tenant is "*" is left with no tenant selected.
            If m_Entity.Value("TenantId", Nothing) <> "*" Then
                Call SetComboId(cmbTenantId, CStr(m_Entity.Value("TenantId", Nothing)))
            End If
            lcmbTenant.Visible = True
            cmbTenantId.Visible = True
        End If
    End Sub

    Private Sub cmb_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbTenantId.SelectedIndexChanged
        On Error GoTo localError

        GoTo localContinue

localError:
        Call DealError(Err.Description & "  @  editDeviceDE.cmb_SelectedIndexChanged") 'optionally goto here on error.
        Resume Next
localContinue:

        ' Mid from position 4 drops the prefix, so "cmbTenantId" becomes "TenantId".
        Dim TagName As String = Mid(sender.name, 4)
        m_NewValues.Value(TagName, True) = CType(sender, ComboBox).SelectedItem.Id

    End Sub

    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtName.TextChanged, txtShortName.TextChanged, cmbDepartment.TextChanged, txtState.TextChanged
        On Error GoTo localError

        GoTo localContinue

localError:
        Call DealError(Err.Description & "  @  editDeviceDE.txt_TextChanged") 'optionally goto here on error.
        Resume Next
localContinue:

        Dim TagName As String = Mid(sender.name, 4)
        ' For cmbDepartment this stores the displayed text, not the selected packet's Id.
        m_NewValues.Value(TagName, True) = sender.text
        If chkUsePbxName.Checked And sender.name = "txtName" Then
            ' Unchecking raises chk_CheckStateChanged first, which stores "" under "UsePbxName"
            ' and sets a regular font; the next line then makes the box bold.
            chkUsePbxName.Checked = False
            chkUsePbxName.Font = New Font(chkUsePbxName.Font, FontStyle.Bold)
        End If
    End Sub

    Private Sub chk_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkDontMonitor.CheckStateChanged, chkUsePbxName.CheckStateChanged, chkHide.CheckStateChanged
        On Error GoTo localError

        GoTo localContinue

localError:
        Call DealError(Err.Description & "  @  editDeviceDA.chk_CheckStateChanged") 'optionally goto here on error.
        Resume Next
localContinue:
        Dim TagName As String = Mid(sender.name, 4)
        ' Checked stores "1" and unchecked stores "".
        m_NewValues.Value(TagName, True) = IIf(sender.checked, "1", "")
        If sender.name = "chkUsePbxName" Then
            chkUsePbxName.Font = New Font(chkUsePbxName.Font, FontStyle.Regular)
        End If
    End Sub

    Private Sub editDevice_SaveValues() Handles Me.SaveValues
        On Error GoTo localError

        GoTo localContinue

localError:
        Call DealError(Err.Description & "  @  editDeviceDE.editDevice_SaveValues") 'optionally goto here on error.
        Resume Next
localContinue:
        ' Trim means a short name of only spaces also cancels the save.
        m_Cancel = (Len(Trim(txtShortName.Text)) = 0)


    End Sub

End Class
