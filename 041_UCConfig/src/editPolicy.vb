' Edits a policy record through a form of permission checkboxes, a name box and an optional tenant
' list. DrawValues loads the controls from m_Entity. When a record is missing or empty, it checks
' every permission box by default. Each change handler then writes its control's value into
' m_NewValues. The key is the control's name without its three-letter prefix, so control names
' must match the record's field names.
Imports UCClient
Imports UCClientUi


Public Class editPolicy

    Private Sub editPolicy_DrawValues() Handles Me.DrawValues
        On Error GoTo ErrorHandler

        ' Calendar and presence boxes appear only when their feature flags are set, and the
        ' messaging box only when gHasMessaging is set.
        chkAvailability.Visible = gHasCalendar
        chkOtherAvailability.Visible = gHasCalendar
        chkPresence.Visible = gHasPresence
        chkCustomPresence.Visible = gHasPresence
        chkMessaging.Visible = gHasMessaging

        Panel1.Parent = TabPage1
        Panel1.Location = New System.Drawing.Point(0, 0)
        TabPage1.Text = QT("Policy", False, "", "")

        ' With no stored record, every permission box starts checked. A fresh dbPacket is then
        ' created so that the reads below have a packet to query.
        If m_Entity Is Nothing OrElse m_Entity.Count = 0 Then
            chkAgent.CheckState = CheckState.Checked
            chkAvailability.CheckState = CheckState.Checked
            chkControl.CheckState = CheckState.Checked
            chkCustomPresence.CheckState = CheckState.Checked
            chkEditAB.CheckState = CheckState.Checked
            chkEditOwn.CheckState = CheckState.Checked
            chkForward.CheckState = CheckState.Checked
            chkMessaging.CheckState = CheckState.Checked
            chkHistory.CheckState = CheckState.Checked
            chkPickup.CheckState = CheckState.Checked
            chkPresence.CheckState = CheckState.Checked
            chkTrials.CheckState = CheckState.Checked
            chkUpgrades.CheckState = CheckState.Checked
            chkViewAB.CheckState = CheckState.Checked

            m_Entity = New dbPacket
        End If

        ' Each box is set to Checked first and then to the stored value. Val("0") gives 0, which
        ' is CheckState.Unchecked, and Val("1") gives 1, which is Checked. A stored "0" therefore
        ' changes the state, which raises chk_CheckStateChanged, and that handler records "0".
        chkOtherHistory.CheckState = CheckState.Checked
        chkOtherHistory.CheckState = CInt(Val(m_Entity.Value("OtherHistory", Nothing)))
        chkOtherAvailability.CheckState = CheckState.Checked
        chkOtherAvailability.CheckState = CInt(Val(m_Entity.Value("OtherAvailability", Nothing)))
        chkAdministrator.CheckState = CheckState.Checked
        chkAdministrator.CheckState = CInt(Val(m_Entity.Value("Administrator", Nothing)))

        cmbTenantId.Items.Clear()
        ' The tenant list is filled only when tenants are shown and gTenantId is "*". A "(None)"
        ' entry with an empty Id comes first, then every tenant, each displayed by its Name.
        If gShowTenants And gTenantId = "*" Then
            Dim aEntity As dbPacket
            aEntity = New dbPacket("Tenant")
            aEntity.Value("Id", Nothing) = ""
            aEntity.Value("Name", Nothing) = QT("(None)", False, "", "")
            aEntity.ToStringName = "Name"
            cmbTenantId.Items.Add(aEntity)
            For Each aEntity In gTenants
                aEntity.ToStringName = "Name"
                cmbTenantId.Items.Add(aEntity)
            Next

            ' A record whose TenantId is "*" leaves the list with no selection.
            If m_Entity.Value("TenantId", Nothing) <> "*" Then SetComboId(cmbTenantId, m_Entity.Value("TenantId", Nothing))
            lcmbTenant.Visible = True
            cmbTenantId.Visible = True
        End If

        Return
' Resume Next continues with the statement after the failing one, so a single bad control or value
' does not stop the rest from loading.
ErrorHandler:
        DealError(Err.Description & "  @  editPolicy.DrawValues")
        Resume Next
    End Sub

    Private Sub cmb_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTenantId.SelectedIndexChanged
        On Error GoTo ErrorHandler

        Dim aName As String
        ' Dropping the first three characters turns "cmbTenantId" into the key "TenantId".
        aName = Mid(sender.name, 4)
        m_NewValues.Value(aName, True) = CType(sender, ComboBox).SelectedItem.Id

        Return
ErrorHandler:
        DealError(Err.Description & "  @  editDeviceDE.cmb_SelectedIndexChanged")
        Resume Next
    End Sub

    Private Sub txt_TextChanged(sender As Object, e As EventArgs) Handles txtName.TextChanged
        On Error GoTo ErrorHandler

        Dim aName As String
        aName = Mid(sender.name, 4)
        ' For txtName, the key becomes "Name".
        m_NewValues.Value(aName, True) = sender.text

        Return
ErrorHandler:
        DealError(Err.Description & "  @  editPolicy.txt_TextChanged")
        Resume Next
    End Sub

    Private Sub chk_CheckStateChanged(sender As Object, e As EventArgs) Handles chkPresence.CheckStateChanged, chkPickup.CheckStateChanged, chkOtherHistory.CheckStateChanged, chkOtherAvailability.CheckStateChanged, chkMessaging.CheckStateChanged, chkViewAB.CheckStateChanged, chkEditAB.CheckStateChanged, chkTrials.CheckStateChanged, chkHistory.CheckStateChanged, chkForward.CheckStateChanged, chkEditOwn.CheckStateChanged, chkControl.CheckStateChanged, chkCustomPresence.CheckStateChanged, chkAvailability.CheckStateChanged, chkAgent.CheckStateChanged, chkAdministrator.CheckStateChanged, chkUpgrades.CheckStateChanged
        On Error GoTo ErrorHandler

        Dim aName As String
        aName = Mid(sender.name, 4)
        ' The key comes from the name, so "chkOtherHistory" stores "1" or "0" under
        ' "OtherHistory".
        m_NewValues.Value(aName, True) = IIf(sender.checked, "1", "0")

        Return
ErrorHandler:
        DealError(Err.Description & "  @  editPolicy.chk_CheckStateChanged")
        Resume Next
    End Sub

    ''' <summary>
    ''' m_CheckDefault is set to "1", and two labels are built from two translated parts joined by
    ''' "/".
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        m_CheckDefault = "1"

        chkForward.Text = QT("&DND", True, "", "") & "/" & QT("Forward", False, "", "")
        chkPickup.Text = QT("Deflect", False, "", "") & "/" & QT("&Pickup calls", True, "", "")
    End Sub

    Private Sub chkAvailability_CheckedChanged(sender As Object, e As EventArgs) Handles chkAvailability.CheckedChanged
    End Sub
End Class
