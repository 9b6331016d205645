' An edit form for one extension record, built on frmEdit. DrawValues lays the form out from
' branding settings and from the PBX type of the linked equipment, then fills the department and
' tenant lists. The change handlers copy each control's value into m_NewValues, keyed by the
' control name without its first three characters. SaveValues cancels the save when the short name
' is blank. Each handler uses On Error with Resume Next, so a failing statement is reported
' through DealError and the handler carries on with the next one.
Imports UCClient

Public Class editDeviceDE
    Inherits UCConfig.frmEdit

    Private Sub editUser_DrawValues() Handles Me.DrawValues
        On Error GoTo editUser_Err

        ' Moves the shared panel onto the first tab at its top-left corner.
        Panel1.Parent = Me.TabPage1
        Panel1.Location = New Point(0, 0)
        TabPage1.Text = QT("Extension")
        ' Under TAPI branding these five checkboxes stay hidden. Otherwise the availability box is
        ' shown only if branding enables it, and it starts checked when no value has been stored
        ' yet, because the default is "1".
        If GetBrandingText("SuiteShortName") = "TAPI" Then
            chkMainNumber.Visible = False
            chkHide.Visible = False
            chkPbxAvailability.Visible = False
            chkRequiresUser.Visible = False
            chkPrivacy.Visible = False
        Else
            chkPbxAvailability.Visible = IsTrue(GetBrandingInteger("PbxAvailability"))
            chkPbxAvailability.Checked = IsTrue(m_NewValues.Value("PbxAvailability", "1"))
        End If

        lPassword.Visible = False
        txtPassword.Visible = False
        txtUserId.Visible = False
        ' The equipment's PbxType and PbxFullType are cached in underscore-prefixed entity values,
        ' which the two Select Case blocks below read. If the lookup finds nothing, the values
        ' already on the entity are kept.
        If Len(m_NewValues.Value("EquipmentId")) > 0 Then
            Dim pDevice As Entity = gSession.dbGetEntity("EQUIPMENT", New dbFilter("Id", m_NewValues.Value("EquipmentId")))
            If Not pDevice Is Nothing Then
                m_Entity.Value("_PbxType") = pDevice.Value("PbxType")
                m_Entity.Value("_PbxFullType") = pDevice.Value("PbxFullType")
            End If
        End If
        ' Both Select Case blocks run in order, so a full-type match can change the result of the
        ' PBX-type match. The lPassword label is shared: it is relabelled "User Id" whenever the
        ' user id box is shown instead of the password box.
        Select Case UCase(m_Entity.Value("_PbxType"))
            Case "IPOFFICE1", "BROADSOFT", "BROADSOFTM6", "ALLWORX"
                lPassword.Visible = True
                txtPassword.Visible = True
            Case "BROADSOFT2", "BROADSOFT3"
                lPassword.Visible = True
                txtUserId.Visible = True
                lPassword.Text = QT("&User Id:", True)
        End Select

        Select Case UCase(m_Entity.Value("_PbxFullType"))
            Case "HTTP HANDSETS"
                lPassword.Visible = True
                txtUserId.Visible = True
                lPassword.Text = QT("&User Id:", True)

            Case "ASTERISK", "LCC"
                lPassword.Visible = True
                txtUserId.Visible = True
                lPassword.Text = QT("&User Id:", True)

            Case "GENBAND A2"
                lPassword.Visible = True
                txtPassword.Visible = True

            Case "UACSTA HANDSETS", "NFON"
                lPassword.Visible = True
                txtUserId.Visible = True
                lPassword.Text = QT("&User Id:", True)
                ' For these types the user id box is widened to match the tenant combo.
                txtUserId.Width = cmbTenantId.Width
        End Select

        ' The NoUsers branding overrides all the choices above: the shared label becomes Email,
        ' and the password and user id boxes are hidden.
        If IsTrue(GetBrandingText("NoUsers", "0")) Then
            lPassword.Visible = True
            txtEmail.Visible = True
            txtPassword.Visible = False
            txtUserId.Visible = False
            lPassword.Text = QT("&Email:", True)
        End If

        Dim pDep As dbPacket
        cmbDepartment.Items.Clear()
        If Not gDepartments Is Nothing Then
            For Each pDep In gDepartments
                ' Setting ToStringName to "Name" makes the combo display each packet's Name field.
                pDep.ToStringName = "Name"
                cmbDepartment.Items.Add(pDep)
            Next
        End If

        Dim pTenant As dbPacket
        cmbTenantId.Items.Clear()
        ' Tenants are listed only when tenants are shown and the session tenant is "*". The
        ' "(None)" entry has an empty Id, so the user can clear the tenant. An entity whose tenant
        ' is "*" gets no preselection.
        If gShowTenants And gTenantId = "*" Then
            pTenant = New dbPacket("Tenant")
            pTenant.Value("Id") = ""
            pTenant.Value("Name") = QT("(None)")
            pTenant.ToStringName = "Name"
            cmbTenantId.Items.Add(pTenant)
            For Each pTenant In gTenants
                pTenant.ToStringName = "Name"
                cmbTenantId.Items.Add(pTenant)
            Next
            If m_Entity.Value("TenantId") <> "*" Then
                SetComboId(cmbTenantId, m_Entity.Value("TenantId"))
            End If
            lcmbTenant.Visible = True
            cmbTenantId.Visible = True
        End If

editUser_Exit:
        Exit Sub

editUser_Err:
        DealError(Err.Description & "  @  editDeviceDE.DrawValues")
        Resume Next
    End Sub
    Private Sub cmb_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTenantId.SelectedIndexChanged
        On Error GoTo txt_Err

        ' "cmbTenantId" becomes the key "TenantId", and the selected packet's Id is stored under
        ' it.
        Dim k As String = Mid(sender.name, 4)
        m_NewValues.Value(k, True) = CType(sender, ComboBox).SelectedItem.Id

txt_Exit:
        Exit Sub

txt_Err:
        DealError(Err.Description & "  @  editDeviceDE.cmb_SelectedIndexChanged")
        Resume Next
    End Sub

    Private Sub txt_TextChanged(sender As Object, e As EventArgs) Handles txtName.TextChanged, txtShortName.TextChanged, txtDDI.TextChanged, txtEmail.TextChanged,
        txtState.TextChanged, cmbDepartment.TextChanged, txtUserId.TextChanged, txtPassword.TextChanged
        On Error GoTo txt_Err

        ' "txtName" becomes "Name". The department combo stores its displayed text, not an Id.
        Dim k As String = Mid(sender.name, 4)
        If sender.name = "txtName" Then
            txtName.Text = Strings.Left(txtName.Text, 255)
            Select Case UCase(GetBrandingText("PartnerId"))
                Case "SAMSUNG", "4COM" 'always leave it checked
                Case Else
                    If chkUsePbxName.Checked Then
                        ' Unchecking fires chk_CheckStateChanged, which resets the font to
                        ' Regular. Setting Bold afterwards makes the bold font stick, marking that
                        ' the typed name replaced the PBX name.
                        chkUsePbxName.Checked = False
                        chkUsePbxName.Font = New Font(chkUsePbxName.Font, FontStyle.Bold)
                    End If
            End Select
        End If
        m_NewValues.Value(k, True) = sender.text

txt_Exit:
        Exit Sub

txt_Err:
        DealError(Err.Description & "  @  editDeviceDE.txt_TextChanged")
        Resume Next
    End Sub

    Private Sub chk_CheckStateChanged(sender As Object, e As EventArgs) Handles chkMainNumber.CheckStateChanged, chkIgnoreAnswer.CheckStateChanged,
        chkUsePbxName.CheckStateChanged, chkAnalog.CheckStateChanged, chkDontMonitor.CheckStateChanged, chkHide.CheckStateChanged, chkRequiresUser.CheckStateChanged,
        chkPbxAvailability.CheckStateChanged, chkPrivacy.CheckStateChanged
        On Error GoTo chk_Err

        Dim k As String = Mid(sender.name, 4)
        ' A checked box is stored as "1" and an unchecked box as an empty string.
        m_NewValues.Value(k, True) = IIf(sender.checked, "1", "")
        If sender.name = "chkUsePbxName" Then chkUsePbxName.Font = New Font(chkUsePbxName.Font, FontStyle.Regular)

chk_Exit:
        Exit Sub

chk_Err:
        DealError(Err.Description & "  @  editDeviceDE.chk_CheckStateChanged")
        Resume Next
    End Sub

    Private Sub editDevice_SaveValues() Handles Me.SaveValues
        On Error GoTo saveValues_Err

        ' A short name that is empty or only spaces sets m_Cancel.
        m_Cancel = Len(Trim(txtShortName.Text)) = 0

        ' ServiceRelease runs only if the save goes ahead, the global flag is on and "don't
        ' monitor" is checked. It is passed the user id box's text.
        If Not m_Cancel And gUseServiceRelease And chkDontMonitor.CheckState = CheckState.Checked Then
            gfrmMain.ServiceRelease(txtUserId.Text)
        End If

saveValues_Exit:
        Exit Sub

saveValues_Err:
        DealError(Err.Description & "  @  editDeviceDE.editDevice_SaveValues")
        Resume Next
    End Sub
End Class
