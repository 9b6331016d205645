''' <summary>
''' A modal dialog that edits the query settings held by a frmTable: entity, monitor or snapshot
''' mode, filter, field list and snapshot seconds. Init copies the parent's values into the
''' controls, blocks on ShowDialog, and writes them back only if the dialog closed with OK. OK_Click
''' swaps a field list of "DEFAULT" for a fixed list for some entities before closing, so the parent
''' receives the expanded list. Picking an entity enables the monitor option only for a set of
''' entity names and otherwise forces snapshot mode.
''' </summary>
Public Class WindowConfig

    ''' <summary>
    ''' Set at the start of Init and read again after ShowDialog returns, so it must be set before
    ''' the form is shown.
    ''' </summary>
    Private m_Parent As frmTable

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        ' UCase makes the match case-insensitive. For example "default" with entity "device"
        ' becomes the Device list, while an entity with no case below, such as "Site", gets "ALL".
        If UCase(cmbFields.Text) = "DEFAULT" Then
            '*** OJO, todo lo que tenga un four link hay que añadir dos campos: id del objeto enlazado + objeto enlazado en cadena
            Select Case UCase(cmbEntity.Text)
                Case "CALL"
                    cmbFields.Text = "Id,State,CallerContact\Tel,CalledContact\Tel,Direction,External,Start,Trunk,Recorded,Custom"
                Case "CONNECTION"
                    cmbFields.Text = "Id,Start,State,Device\ShortName,Direction,Trunk,HostCallId,CallId,Custom"
                Case "DEVICE"
                    cmbFields.Text = "Id,ShortName,Name,ClassType,State,User\ShortName,UserState,Availability,DndState,ForwardState,MessageState,ContactState,AbsenceText,Equipment\Name,Policy\Name,LocationState"
                Case "SESSION"
                    cmbFields.Text = "Id,Start,Application,User\ShortName,Host,Resources,Transport"
                Case "USER"
                    cmbFields.Text = "Id,ShortName,Name,Department,State,UserState,Availability,CurrentTel,RegisteredDevices,UPN,DDI,Mobile,EmailAddress,AbsenceText,Password,Policy\NameHide,Deleted,ContactState,LocationState"
                Case "REGISTRATION"
                    cmbFields.Text = "SessionId,UserId,User,DeviceId,Device"
                Case Else
                    cmbFields.Text = "ALL"
            End Select
        End If

        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub WindowConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Function Init(ByVal frmParent As frmTable) As Boolean
        ' Because of GoTo L1, the handler at L0 is skipped on normal entry. Any later error jumps
        ' to L0, is reported through DealError, and Resume Next continues with the statement after
        ' the one that failed.
        On Error GoTo L0

        GoTo L1
L0:
        Call DealError(Err.Description & "  @  SessionConfig.Init")
        Resume Next
L1:
        m_Parent = frmParent

        '*** Initializes ComboBox values
        cmbEntity.Items.Add("AddressBook")
        cmbEntity.Items.Add("Device")
        cmbEntity.Items.Add("Enterprise")
        cmbEntity.Items.Add("Equipment")
        cmbEntity.Items.Add("Site")
        cmbEntity.Items.Add("Company")
        cmbEntity.Items.Add("Person")
        cmbEntity.Items.Add("Session")
        cmbEntity.Items.Add("User")
        cmbEntity.Items.Add("Callback")
        cmbEntity.Items.Add("Folder")
        cmbEntity.Items.Add("Message")
        cmbEntity.Items.Add("Call")
        cmbEntity.Items.Add("Connection")
        cmbEntity.Items.Add("Directory")
        cmbEntity.Items.Add("Contact")
        cmbEntity.Items.Add("ExtraData")
        cmbEntity.Items.Add("LicenseAllocation")
        cmbEntity.Items.Add("Certificate")
        cmbEntity.Items.Add("Media")
        cmbEntity.Items.Add("Monitor")
        cmbEntity.Items.Add("Questionnaire")
        cmbEntity.Items.Add("Registration")
        cmbEntity.Items.Add("Meeting")
        cmbEntity.Items.Add("Group")
        cmbEntity.Items.Add("AcdSession")
        cmbEntity.Items.Add("Campaign")
        cmbEntity.Items.Add("CampaignQueue")
        cmbEntity.Items.Add("LinkGroupEntity")
        cmbEntity.Items.Add("LinkPolicyEntity")
        cmbEntity.Items.Add("LinkSkillEntity")
        cmbEntity.Items.Add("Policy")
        cmbEntity.Items.Add("Service")
        cmbEntity.Items.Add("Skill")
        cmbEntity.Items.Add("Survey")
        cmbEntity.Items.Add("SystemPage")
        cmbEntity.Items.Add("Task")
        cmbEntity.Items.Add("Federation")
        cmbEntity.Items.Add("Rule")
        cmbEntity.Items.Add("Channel")
        ' Any selection change here runs cmbEntity_SelectedIndexChanged, which sets the radio
        ' buttons. They are assigned again from the parent afterwards so that the stored mode
        ' wins.
        cmbEntity.Text = m_Parent.Table
        ' An empty stored table falls back to the first item, "AddressBook".
        If cmbEntity.Text.Length = 0 Then
            cmbEntity.SelectedItem = cmbEntity.Items(0)
        End If

        radMonitor.Checked = m_Parent.Monitor
        radSnapshot.Checked = Not radMonitor.Checked
        txtFilter.Text = m_Parent.Filter
        cmbFields.Text = m_Parent.Fields
        txtSecs.Text = CStr(m_Parent.SnapshotSecs)

        ' Blocks until OK_Click or Cancel_Click sets DialogResult and closes the form.
        ShowDialog()

        If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
            m_Parent.Table = cmbEntity.Text
            m_Parent.Monitor = radMonitor.Checked
            m_Parent.Filter = txtFilter.Text
            m_Parent.Fields = cmbFields.Text
            ' Non-numeric text makes CInt raise an error, which goes to the L0 handler, is
            ' reported, and execution resumes at the next statement.
            m_Parent.SnapshotSecs = CInt(txtSecs.Text)
            Init = True
        Else
            ' Cancel, or closing the form any other way, leaves every parent setting unchanged.
            Init = False
        End If

        Call cmbEntity.Focus()

    End Function

    Private Sub cmbEntity_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbEntity.SelectedIndexChanged
        ' Wrapping both the item and the list in commas makes InStr match whole names only,
        ' ignoring case. For example ",Campaign," is found, but ",CampaignQueue," is not, so
        ' CampaignQueue gets snapshot only.
        If InStr(",Enterprise,Equipment,Device,AddressBook,Session,User,Callback,Media,Service,Skill,AcdSession,Policy,Campaign,Call,Connection,", "," & cmbEntity.SelectedItem & ",", CompareMethod.Text) <> 0 Then
            radMonitor.Enabled = True
            ' Choosing a monitorable entity also switches the mode to monitor, replacing any
            ' earlier snapshot choice.
            radMonitor.Checked = True
        Else
            radMonitor.Enabled = False
            radSnapshot.Checked = True
        End If
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub
End Class
