' Sets up a Computer edit form and records the user's edits in m_NewValues, keyed by control name
' minus its three-letter prefix. DrawValues moves Panel1 onto the first tab, and fills the tenant
' combo only when tenants are shown and the global tenant is "*". The change handlers then store
' the picked Id or the typed text.
Imports UCClient
Imports UCClientUi

Public Class editComputerPC
    Inherits frmEdit

    Private Sub editComputerPC_DrawValues() Handles MyBase.DrawValues
        On Error GoTo ErrorHandler

        ' On normal entry, GoTo skips the handler; after DealError reports a failure, Resume Next
        ' continues with the next line.
        GoTo Body
ErrorHandler:
        DealError(Err.Description & "  @  editComputerPC.DrawValues")
        Resume Next
Body:

        Dim val As dbPacket
        Panel1.Parent = TabPage1
        Panel1.Location = New Point(0, 0)
        TabPage1.Text = "Computer"

        cmbTenantId.Items.Clear()
        If gShowTenants And gTenantId = "*" Then
            ' A blank-Id "(None)" entry heads the list so the tenant can be cleared.
            val = New dbPacket("Tenant")
            val.Value("Id") = ""
            val.Value("Name") = QT("(None)")
            val.ToStringName = "Name"
            cmbTenantId.Items.Add(val)
            For Each val In gTenants
                val.ToStringName = "Name"
                cmbTenantId.Items.Add(val)
            Next
            If m_Entity.Value("TenantId") <> "*" Then SetComboId(cmbTenantId, m_Entity.Value("TenantId"))
            lcmbTenant.Visible = True
            cmbTenantId.Visible = True
        End If
    End Sub

    Private Sub cmb_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTenantId.SelectedIndexChanged
        On Error GoTo ErrorHandler

        GoTo Body
ErrorHandler:
        DealError(Err.Description & "  @  editDeviceDE.cmb_SelectedIndexChanged")
        Resume Next
Body:

        ' For example, "cmbTenantId" yields "TenantId".
        Dim propName As String = Mid(sender.name, 4)
        m_NewValues.Value(propName, True) = CType(sender, ComboBox).SelectedItem.Id
    End Sub

    Private Sub txt_TextChanged(sender As Object, e As EventArgs) Handles txtShortName.TextChanged, txtName.TextChanged

        On Error GoTo ErrorHandler

        GoTo Body
ErrorHandler:
        DealError(Err.Description & "  @  editComputerPC.txt_TextChanged")
        Resume Next
Body:

        ' The same naming rule applies here, so "txtName" writes "Name".
        m_NewValues.Value(Mid(sender.name, 4), True) = sender.text


    End Sub

End Class
