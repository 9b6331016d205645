''' <summary>
''' Gives the virtual-device edit form its tab contents and records each user edit in m_NewValues.
''' DrawValues fills the department combo and, when every tenant may be edited, a tenant combo. The
''' change handlers derive a field name from the control name and store the new value under it.
''' SaveValues cancels the save when the short name is blank. Each handler reports errors through
''' DealError and then resumes at the next statement.
''' </summary>
Public Class editDeviceDV
    Sub New()
        InitializeComponent()
    End Sub

    Private Sub editUser_DrawValues() Handles MyBase.DrawValues
        On Error GoTo ErrorHandler

        Panel1.Parent = Me.TabPage1
        Panel1.Location = New System.Drawing.Point(0, 0)

        Me.TabPage1.Text = "Virtual device"

        Dim pkt As UCClient.dbPacket

        ' Clearing first keeps a repeated DrawValues from adding the same entries twice.
        cmbDepartment.Items.Clear()
        If gDepartments IsNot Nothing Then
            For Each pkt In gDepartments
                pkt.ToStringName = "Name"
                cmbDepartment.Items.Add(pkt)
            Next
        End If

        cmbTenantId.Items.Clear()
        If (gShowTenants) And (gTenantId = "*") Then
            pkt = New UCClient.dbPacket("Tenant")
            ' The "(None)" entry goes first with an empty Id, so choosing it stores "" as
            ' TenantId.
            pkt.Value("Id", Nothing) = ""
            pkt.Value("Name", Nothing) = QT("(None)", False, "", "")
            pkt.ToStringName = "Name"
            cmbTenantId.Items.Add(pkt)

            For Each pkt In gTenants
                pkt.ToStringName = "Name"
                cmbTenantId.Items.Add(pkt)
            Next

            ' An entity whose tenant is "*" gets no preselected entry.
            If m_Entity.Value("TenantId", Nothing) <> "*" Then
                SetComboId(cmbTenantId, CStr(m_Entity.Value("TenantId", Nothing)))
            End If

            lcmbTenant.Visible = True
            cmbTenantId.Visible = True
        End If

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  editDeviceDV.DrawValues")
        Resume Next
    End Sub

    Private Sub cmb_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTenantId.SelectedIndexChanged
        On Error GoTo ErrorHandler

        ' Mid from position 4 drops the three-letter prefix, so "cmbTenantId" stores the selected
        ' Id under "TenantId".
        Dim field As String = Mid(sender.name, 4)
        m_NewValues.Value(field, True) = CType(sender, ComboBox).SelectedItem.Id

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  editDeviceDV.cmb_SelectedIndexChanged")
        Resume Next
    End Sub

    Private Sub txt_TextChanged(sender As Object, e As EventArgs) Handles txtState.TextChanged, cmbDepartment.TextChanged, txtShortName.TextChanged, txtName.TextChanged
        On Error GoTo ErrorHandler

        ' For cmbDepartment this stores the displayed text, not an Id, under "Department".
        Dim field As String = Mid(sender.name, 4)
        m_NewValues.Value(field, True) = sender.text

        If (chkUsePbxName.Checked) And (sender.name = "txtName") Then
            ' Unchecking raises chk_CheckStateChanged at once, which sets the font to Regular; the
            ' Bold line runs after it, so the checkbox ends up bold.
            chkUsePbxName.Checked = False
            chkUsePbxName.Font = New System.Drawing.Font(chkUsePbxName.Font, FontStyle.Bold)
        End If

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  editDeviceDV.txt_TextChanged")
        Resume Next
    End Sub

    Private Sub chk_CheckStateChanged(sender As Object, e As EventArgs) Handles chkDontMonitor.CheckStateChanged, chkUsePbxName.CheckStateChanged, chkHide.CheckStateChanged
        On Error GoTo ErrorHandler

        Dim field As String = Mid(sender.name, 4)
        ' A checked box is stored as "1" and an unchecked one as "".
        m_NewValues.Value(field, True) = IIf(sender.checked, "1", "")

        If sender.name = "chkUsePbxName" Then
            chkUsePbxName.Font = New System.Drawing.Font(chkUsePbxName.Font, FontStyle.Regular)
        End If

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  editDeviceDV.chk_CheckStateChanged")
        Resume Next
    End Sub

    Private Sub editDevice_SaveValues() Handles MyBase.SaveValues
        On Error GoTo ErrorHandler

        ' A short name that is empty or all whitespace sets m_Cancel.
        m_Cancel = (Len(Trim(txtShortName.Text)) = 0)

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  editDeviceDV.editDevice_SaveValues")
        Resume Next
    End Sub

End Class
