' Edit form for an entity's tenant, name fields and its pairings with a mobile device, a desk
' device and a user. DrawValues fills the controls from m_Entity. The change handlers and picker
' buttons write only what changed into m_NewValues, keyed by field name. Each routine reports
' errors through DealError and then resumes at the next statement, so one failing line does not
' stop the rest.
Imports UCClient
Imports UCClientUi
Public Class editComputerPM
    Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Reparents Panel1 into the first tab at its origin. The tenant combo is filled and shown only
    ''' when tenants are shown and the global tenant is "*".
    ''' </summary>
    Private Sub editMobile_DrawValues() Handles MyBase.DrawValues
        On Error GoTo Err_
        Panel1.Parent = Me.TabPage1
        Panel1.Location = New Point(0, 0)

        Me.TabPage1.Text = QT("Mobile handset", False, "", "")

        txtPaired_DeviceMob.Text = m_Entity.Value("PairedMobileDevice.NiceName", Nothing)
        txtPaired_DeviceDesk.Text = m_Entity.Value("PairedDeskDevice.NiceName", Nothing)
        txtPaired_User.Text = m_Entity.Value("PairedUser.NiceName", Nothing)

        Dim ll As dbPacket
        cmbTenantId.Items.Clear()
        If gShowTenants And gTenantId = "*" Then
            ll = New dbPacket("Tenant")
            ' Placeholder entry with an empty Id, so choosing "(None)" stores an empty TenantId.
            ll.Value("Id", Nothing) = ""
            ll.Value("Name", Nothing) = QT("(None)", False, "", "")
            ll.ToStringName = "Name"
            cmbTenantId.Items.Add(ll)
            For Each ll In gTenants
                ll.ToStringName = "Name"
                cmbTenantId.Items.Add(ll)
            Next

            ' An entity whose TenantId is "*" gets no preselected item.
            If m_Entity.Value("TenantId", Nothing) <> "*" Then
                SetComboId(cmbTenantId, m_Entity.Value("TenantId", Nothing))
            End If
            lcmbTenant.Visible = True
            cmbTenantId.Visible = True
        End If

        Exit Sub
Err_:
        DealError(Err.Description & "  @  editMobile.DrawValues")
        Resume Next
    End Sub

    Private Sub cmb_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTenantId.SelectedIndexChanged
        On Error GoTo Err_
        ' Mid is 1-based, so starting at 4 drops the three-letter prefix: "cmbTenantId" gives
        ' "TenantId".
        Dim l_Key As String = Mid(sender.name, 4)
        ' With no selection, SelectedItem is Nothing; the error goes to DealError and the handler
        ' skips past it.
        m_NewValues.Value(l_Key, True) = CType(sender, ComboBox).SelectedItem.Id
        Exit Sub
Err_:
        DealError(Err.Description & "  @  editDeviceDE.cmb_SelectedIndexChanged")
        Resume Next
    End Sub

    Private Sub txt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.TextChanged, txtShortName.TextChanged
        On Error GoTo Err_
        ' "txtShortName" gives "ShortName", so each text box writes the field it is named after.
        Dim l_Key As String = Mid(sender.name, 4)
        m_NewValues.Value(l_Key, True) = sender.text
        Exit Sub
Err_:
        DealError(Err.Description & "  @  editMobile.txt_TextChanged")
        Resume Next
    End Sub

    Private Sub btnSelectDevice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectDeviceMob.Click, btnSelectDeviceDesk.Click
        On Error GoTo Err_
        Dim l_Rs As dbResult
        l_Rs = UCClientUi.UCClientUi.SelectEntity("EXTENSION", "", Nothing)
        ' The picker must return exactly one entity; zero or several shows the message and changes
        ' nothing.
        If l_Rs.Entities.Count <> 1 Then
            MsgBox(QT("You need to select one device.", False, "", ""), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' Both device buttons share this handler, and sender decides which pairing is set.
        ' ShortName "101" and Name "Lobby" display as "101 Lobby".
        If sender Is btnSelectDeviceMob Then
            txtPaired_DeviceMob.Text = l_Rs.FirstEntity.Value("ShortName", Nothing) & " " & l_Rs.FirstEntity.Value("Name", Nothing)
            m_NewValues.Value("PairedMobileDeviceId", True) = l_Rs.FirstEntity.Id
        Else
            txtPaired_DeviceDesk.Text = l_Rs.FirstEntity.Value("ShortName", Nothing) & " " & l_Rs.FirstEntity.Value("Name", Nothing)
            m_NewValues.Value("PairedDeskDeviceId", True) = l_Rs.FirstEntity.Id
        End If
        Exit Sub
Err_:
        DealError(Err.Description & "  @  editMobile.btnSelectDevice_Click")
        Resume Next
    End Sub

    Private Sub btnSelectUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectUser.Click
        On Error GoTo Err_
        Dim l_Rs As dbResult
        l_Rs = UCClientUi.UCClientUi.SelectEntity("USER", "", Nothing)
        If l_Rs.Entities.Count <> 1 Then
            MsgBox(QT("You need to select one device.", False, "", ""), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        txtPaired_User.Text = l_Rs.FirstEntity.Value("ShortName", Nothing) & " " & l_Rs.FirstEntity.Value("Name", Nothing)
        m_NewValues.Value("PairedUserId", True) = l_Rs.FirstEntity.Id
        ' The user's ShortName is stored as well as its Id.
        m_NewValues.Value("PairedUser", True) = l_Rs.FirstEntity.Value("ShortName", Nothing)
        Exit Sub
Err_:
        DealError(Err.Description & "  @  editMobile.btnSelectUser_Click")
        Resume Next
    End Sub
End Class
