' Fills a presence grid for one telephony device and keeps it current. Initialize reads the
' device's capabilities and branding settings to hide columns and menu entries, then fills rows in
' one of three ways: from the device's peers, from server entity queries chosen by the view, or
' from a comma-separated list of custom ids. Entity collections raise Added, Removed and Updated
' events, which are handled here; each handler moves itself onto the UI thread and finds grid rows
' through the dbPacket stored in each row's Tag. The shared m_NoRescan flag stops regrouping after
' each row during bulk loads, so that one GroupAndSort runs afterwards, through InitVars or
' Rescan. InitVars runs after the rows are loaded because it groups them, selects the first row
' and sets NoUsers, which the Send Email test at the end of Initialize reads.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports UCClient
Imports System.Threading

Partial Public Class PresenceList
    Inherits UserControl

    Public Sub Initialize(ByVal Device As Interfaces.IDeviceTelephony, ByVal sView As String)
        'Inputs:
        '  device = device whose entities should be shown
        'Initializes the presence member from the given device.

        On Error GoTo EH

        ' Hide keys are found by case-insensitive substring search, so one entry can match several
        ' tests: "ContactState" in this text also contains "Contact", so it hides the contact
        ' column through both the Contact test and the Extensions test below.
        Dim sHideColumns As String = libBranding.GetBrandingText("HideColumns", "")

        ' The dispose handler runs before any new device or capability state is assigned.
        PresenceList_Disposed()

        ' Any error raised by this one assignment is ignored, and the next line still stores the
        ' device as m_DeviceT.
        On Error Resume Next
        m_Device = Device
        On Error GoTo EH
        m_DeviceT = Device
        If m_Device Is Nothing Then
            ' With no device, the parameterless overload takes over and none of the device setup
            ' below runs.
            Initialize()
            Exit Sub
        End If

        m_Caps = m_Device.GetProperty("Capabilities")
        ' An empty packet stands in for missing capabilities, so every value lookup below has an
        ' object to query.
        If m_Caps Is Nothing Then m_Caps = New dbPacket

        tsActions.Visible = True
        lblBorder.Visible = True
        tsAdd.Visible = False
        tsRemove.Visible = False

        ' Each hidden column also gets an empty header; later code reads that empty header, for
        ' example the Send Email test at the end of this method checks the length of the email
        ' column's header.
        If IsFalse(m_Caps.value("Dnd", Nothing)) Then
            colDndState.HeaderText = ""
            colDndState.Visible = False
        End If
        If IsFalse(m_Caps.value("Forward", "1")) Or InStr(sHideColumns, "ForwardState", CompareMethod.Text) > 0 Then
            colForwardState.Visible = False
            colForwardState.HeaderText = ""
        End If
        If IsFalse(m_Caps.value("Email", "1")) Or InStr(sHideColumns, "Email", CompareMethod.Text) > 0 Then
            colEmail.Visible = False
            colEmail.HeaderText = ""
        End If
        If IsFalse(m_Caps.value("VoiceMail", Nothing)) Or InStr(sHideColumns, "VoiceMail", CompareMethod.Text) > 0 Then
            colMessageState.Visible = False
            colMessageState.HeaderText = ""
        End If
        If IsFalse(m_Caps.value("Agents", "0")) Or InStr(sHideColumns, "Agents", CompareMethod.Text) > 0 Then
            colAgentState.Visible = False
            colAgentState.HeaderText = ""
            mnuSortAgentState.Visible = False
        End If
        If IsTrue(libBranding.GetBrandingText("HideLocation", "0")) Or InStr(sHideColumns, "Location", CompareMethod.Text) > 0 Then
            colLocation.Visible = False
            colLocation.HeaderText = ""
        End If
        If IsTrue(libBranding.GetBrandingText("HideDepartment", "0")) Or InStr(sHideColumns, "Department", CompareMethod.Text) > 0 Then
            mnuGroupDept.Visible = False
            mnuSortDept.Visible = False
            colDepartment.Visible = False
            colDepartment.HeaderText = ""
        End If

        ' The first-party branch adjusts columns per capability and reads the allowed views from
        ' branding; the other branch works from session state and policies.
        If IsTrue(m_Caps.value("FirstParty", Nothing)) Then
            m_FirstParty = True

            ' A device whose short name, in upper case, is DEVEQUIPMENT.DEVICE keeps its columns
            ' and view menus as set above.
            If UCase(m_Device.GetProperty("ShortName")) <> "DEVEQUIPMENT.DEVICE" Then
                If IsFalse(m_Caps.value("Direction", "1")) Or InStr(sHideColumns, "Direction", CompareMethod.Text) > 0 Then
                    colDirection.Visible = False
                    colDirection.HeaderText = ""
                    mnuGroupDirection.Visible = False
                    mnuSortDirection.Visible = False
                End If
                If IsFalse(m_Caps.value("Availability", Nothing)) Or InStr(sHideColumns, "Availability", CompareMethod.Text) > 0 Or IsFalse(libBranding.GetBrandingInteger("HasAvailability", 1)) Then
                    colAvailability.Visible = False
                    colAvailability.HeaderText = ""
                    mnuGroupAvailability.Visible = False
                    mnuSortAvailability.Visible = False
                Else
                    ' When availability is shown, its header comes from the global device's text
                    ' property, passed through QT, rather than from the designer text.
                    If Not (gDevice Is Nothing) Then colAvailability.HeaderText = QT(gDevice.GetProperty("AvailabilityText:Availability"), False, "", "")
                End If
                If IsFalse(m_Caps.value("UserState", Nothing)) Or InStr(sHideColumns, "UserState", CompareMethod.Text) > 0 Then
                    colUserState.Visible = False
                    colUserState.HeaderText = ""
                    mnuGroupUserState.Visible = False
                    mnuSortUserState.Visible = False
                End If
                If IsFalse(m_Caps.value("AbsenceText", Nothing)) Or InStr(sHideColumns, "AbsenceText", CompareMethod.Text) > 0 Then
                    colMessage.Visible = False
                    colMessage.HeaderText = ""
                End If
                If IsFalse(m_Caps.value("Location", Nothing)) Or InStr(sHideColumns, "Location", CompareMethod.Text) > 0 Then
                    colLocation.Visible = False
                    colLocation.HeaderText = ""
                End If
                If IsFalse(m_Caps.value("Contact", Nothing)) Or InStr(sHideColumns, "Contact", CompareMethod.Text) > 0 Then
                    colContactState.Visible = False
                    colContactState.HeaderText = ""
                End If
                If IsFalse(m_Caps.value("Departments", Nothing)) Or InStr(sHideColumns, "Departments", CompareMethod.Text) > 0 Then
                    mnuGroupDept.Visible = False
                    mnuSortDept.Visible = False
                    colDepartment.Visible = False
                    colDepartment.HeaderText = ""
                End If

                ' Without the Extensions capability, the View menu is hidden and the view is
                ' forced to CUSTOM, so the Select Case below takes the custom-id branch.
                If IsFalse(m_Caps.value("Extensions", Nothing)) Or InStr(sHideColumns, "ContactState", CompareMethod.Text) > 0 Then
                    mnuView.Visible = False
                    sView = "CUSTOM"
                    colContactState.Visible = False
                    colContactState.HeaderText = ""
                End If
                If IsTrue(libBranding.GetBrandingInteger("HideContactState", 0)) Then
                    colContactState.Visible = False
                    colContactState.HeaderText = ""
                End If
                If IsFalse(m_Caps.value("Agents", Nothing)) Or InStr(sHideColumns, "Agents", CompareMethod.Text) > 0 Then
                    mnuGroupAgentState.Visible = False
                    mnuSortAgentState.Visible = False
                    colAgentState.Visible = False
                    colAgentState.HeaderText = ""
                End If

                If IsFalse(m_Caps.value("Equipment", Nothing)) Or InStr(sHideColumns, "Equipment", CompareMethod.Text) > 0 Then
                    mnuGroupEquipment.Visible = False
                    mnuSortEquipment.Visible = False
                    colEquipment.Visible = False
                    colEquipment.HeaderText = ""
                Else
                    ' The equipment column is relabelled and bound to the Tenant property, and its
                    ' group and sort menu items reuse the same label so they stay in step.
                    colEquipment.HeaderText = QT("Group", False, "", "")
                    colEquipment.DataPropertyName = "Tenant"
                    mnuGroupEquipment.Text = colEquipment.HeaderText
                    mnuSortEquipment.Text = colEquipment.HeaderText
                End If

                ' The allowed views come from a comma-separated branding list, matched by
                ' substring; without that setting, Extension, User and Custom are allowed, and
                ' Combined is not.
                Dim sViews As String = libBranding.GetBrandingText("PresenceViews", "Extension,User,Custom")
                mnuViewExts.Visible = InStr(sViews, "Extension", CompareMethod.Text) <> 0
                mnuViewUsers.Visible = InStr(sViews, "User", CompareMethod.Text) <> 0
                mnuViewCombined.Visible = InStr(sViews, "Combined", CompareMethod.Text) And Not m_Basic
                mnuViewCustom.Visible = InStr(sViews, "Custom", CompareMethod.Text) <> 0

                If IsFalse(m_Caps.value("Users", Nothing)) Then mnuViewUsers.Visible = False
            End If
        Else
            ' With no session, the custom view stays hidden; with a session that is not connected,
            ' it is shown; with a connected session, the CustomPresence policy decides.
            If gSession Is Nothing OrElse Not gSession.Connected Then
                mnuViewCustom.Visible = gSession IsNot Nothing
            Else
                mnuViewCustom.Visible = gSession.HasPolicy("CustomPresence")

                Dim sViews As String = libBranding.GetBrandingText("PresenceViews", "Extension,User,Custom")
                mnuViewUsers.Visible = InStr(sViews, "User", CompareMethod.Text) <> 0
                mnuViewCombined.Visible = IsTrue(libBranding.GetBrandingInteger("CombinedPresence", 0)) And Not m_Basic

                If IsFalse(m_Caps.value("Agents", Nothing)) Then
                    colAgentState.Visible = False
                    colAgentState.HeaderText = ""
                End If
            End If
        End If

        ' Either one specific PartnerId branding value or a session without the OtherHistory
        ' policy hides the contact and location columns.
        If libBranding.GetBrandingText("PartnerId", "") = "DALMETRO" OrElse (gSession IsNot Nothing AndAlso Not gSession.HasPolicy("OtherHistory")) Then
            colContactState.Visible = False
            colContactState.HeaderText = ""
            colLocation.Visible = False
            colLocation.HeaderText = ""
        End If

        m_Mode = "DEVICE"
        m_View = UCase(sView)

        ' sView is read back from m_View after LoadCustom, so the view that LoadCustom leaves in
        ' m_View decides the branch below.
        LoadCustom()
        sView = m_View

        Dim rs As dbPacket
        Dim sFields As String
        Dim sIds As String
        Dim peer As dbPacket
        Dim guid As String

        Select Case UCase(sView)
            Case "DEVICE", "USER", "EXTENSION", "COMBINED"

                m_Filter = New dbFilter

                tsAdd.Visible = False
                tsRemove.Visible = False

                ' m_NoRescan makes Devices_Added skip its per-row GroupAndSort while many rows
                ' arrive; the single grouping pass happens later in InitVars.
                m_NoRescan = True

                Me.SuspendLayout()

                ' For first-party devices, or when the command line contains Demo1, rows come from
                ' the device's peers filtered by PeerType equal to the view name, rather than from
                ' server queries.
                If m_FirstParty Or InStr(Command(), "Demo1", CompareMethod.Text) Then
                    Application.DoEvents() ' let UI breath
                    m_CustomIds = ""
                    rs = m_Device.GetPeers(New dbFilter("PeerType", sView))
                    For Each peer In rs.SubPackets
                        AddPeer(peer.Id)
                    Next
                Else
                    ' Each built-in view picks the fields to fetch and the entity type to query.
                    ' EXTENSION queries DEVICE entities limited to class types DE, DA and DV, and
                    ' USER and COMBINED both query USER; any other view ends the method here.
                    Select Case m_View
                        Case "DEVICE"
                            sFields = "Id,ShortName,Name,Department,State,ClassType,Availability,UserState,AgentState,DirectionState,ContactState,DndState,ForwardState,MessageState,DDI,CurrentTel,Photo,Email,Location,AbsenceText,Hide,Privacy"
                        Case "EXTENSION"
                            sFields = "Id,ShortName,Name,Department,State,Availability,UserState,AgentState,DirectionState,ContactState,DndState,ForwardState,MessageState,DDI,CurrentTel,Photo,Email,Location,AbsenceText,Hide,Privacy"
                            sView = "DEVICE"
                            m_Filter.value("ClassType", Nothing) = "DE"
                            m_Filter.Add("ClassType", "DA")
                            m_Filter.Add("ClassType", "DV")
                        Case "USER", "COMBINED"
                            sFields = "Id,ShortName,Name,Department,State,Availability,UserState,AgentState,DirectionState,ContactState,DndState,ForwardState,MessageState,RegisteredDevices,DDI,CurrentTel,Photo,Email,Location,AbsenceText,Hide,Disabled,Privacy"
                            sView = "USER"
                        Case Else
                            Exit Sub
                    End Select
                    m_EntityType = sView

                    ' The extra field names are built from sView, so the EXTENSION view requests
                    ' sp_DEVICE_AbsenceText, sp_DEVICE_Hide and sp_DEVICE_Mobile, while USER
                    ' requests the sp_USER_ names.
                    Dim FList As New dbFields(sFields)
                    FList.Add("sp_" & sView & "_AbsenceText", "''") ' add to list so we can get EVENT updates from these
                    FList.Add("sp_" & sView & "_Hide", "''") ' add to list so we can get EVENT updates from these
                    FList.Add("sp_" & sView & "_Mobile", "''") ' add to list so we can get EVENT updates from these
                    FList.Add("sp_Federation_Domain", "''") ' add to list so we can get EVENT updates from these
                    FList.Add("sp_Equipment_Intersite", "''") ' add to list so we can get EVENT updates from these
                    FList.Add("sp_Equipment_Name", "''") ' add to list so we can get EVENT updates from these
                    ' The returned collection's Added, Removed and Updated events are handled in
                    ' this file; entities already in the result are fed through Devices_Added by
                    ' hand below.
                    m_Devices = gSession.dbGetEntities(sView, m_Filter, FList, True) ' get list of devices from server.
                    If Not (m_Devices Is Nothing) Then
                        For Each entity As dbPacket In m_Devices
                            Devices_Added(entity.Id, entity)
                        Next
                    End If
                    ' COMBINED adds a second DEVICE query that also includes class DP and stores
                    ' it in m_Devices2. Its rows go into the same grid, and the same handlers keep
                    ' them current.
                    If m_View = "COMBINED" Then
                        sFields = "Id,ShortName,Name,Department,State,Availability,UserState,AgentState,DirectionState,ContactState,DndState,ForwardState,MessageState,DDI,CurrentTel,Location,AbsenceText,Hide,Privacy"
                        sView = "DEVICE"
                        m_Filter.value("ClassType", Nothing) = "DE"
                        m_Filter.Add("ClassType", "DA")
                        m_Filter.Add("ClassType", "DV")
                        m_Filter.Add("ClassType", "DP")

                        FList = New dbFields(sFields)
                        FList.Add("sp_" & sView & "_AbsenceText", "''") ' add to list so we can get EVENT updates from these
                        FList.Add("sp_" & sView & "_Hide", "''") ' add to list so we can get EVENT updates from these
                        FList.Add("sp_" & sView & "_Mobile", "''") ' add to list so we can get EVENT updates from these
                        FList.Add("sp_Federation_Domain", "''") ' add to list so we can get EVENT updates from these
                        FList.Add("sp_Equipment_Intersite", "''") ' add to list so we can get EVENT updates from these
                        FList.Add("sp_Equipment_Name", "''") ' add to list so we can get EVENT updates from these
                        m_Devices2 = gSession.dbGetEntities(sView, m_Filter, FList, True) ' get list of devices from server.
                        If Not (m_Devices2 Is Nothing) Then
                            For Each entity As dbPacket In m_Devices2
                                Devices_Added(entity.Id, entity)
                            Next
                        End If
                    End If
                End If

                Me.ResumeLayout()

                m_NoRescan = False

            ' Custom view: rows come only from the stored id list, and the add and remove buttons
            ' are shown so the user can edit that list.
            Case Else

                'Otherwise IDS will be a list of guids, so we can simply fire causing the list to be built from scratch.
                rs = New dbPacket

                'Remove and add toolbar icons appropriately.
                tsAdd.Visible = True
                tsRemove.Visible = True

                m_NoRescan = True
                ' The list is copied and then cleared before peers are added, so AddPeer starts
                ' from an empty m_CustomIds.
                sIds = m_CustomIds
                m_CustomIds = ""

                For Each guid In sIds.Split(CChar(","))
                    ' Empty entries are skipped, so "a,,b" calls AddPeer only for "a" and "b".
                    If Len(guid) Then AddPeer(guid)
                Next

                m_NoRescan = False

        End Select

        ' InitVars must run after the rows are loaded, because it performs the grouping that was
        ' held back and sets NoUsers, which the next line reads.
        InitVars()
        ' Send Email is shown only with extended support and a non-empty email header, and only
        ' for a non-DEVICE view or when NoUsers is set.
        mnuSendEmail.Visible = (ExtendedSupport And ((UCase(m_View) <> "DEVICE") Or NoUsers)) And Len(colEmail.HeaderText) > 0

        Exit Sub

' Resume Next carries on with the statement after the one that failed, so a single failing column
' or menu step does not stop the rest of the setup.
EH:
        DealError(Err.Description & "  @  PresenceList.Initialize3")
        Resume Next
    End Sub

    ''' <summary>
    ''' Finishes setup after the rows are loaded: it builds the bold style for group header rows,
    ''' applies policies and branding to the bottom panel, groups and sorts once, selects the first
    ''' row, hooks the ring timer and queues a delayed focus.
    ''' </summary>
    Private Sub InitVars()

        On Error GoTo EH

        StyleGroup = New DataGridViewCellStyle(Grid.DefaultCellStyle)
        StyleGroup.Font = New Font(StyleGroup.Font, FontStyle.Bold)
        ' Selection colours that match the normal background and black text keep a selected group
        ' header row from looking highlighted.
        StyleGroup.SelectionBackColor = StyleGroup.BackColor
        StyleGroup.SelectionForeColor = Color.Black
        StyleGroup.Alignment = DataGridViewContentAlignment.BottomLeft

        pnlPeer.BackgroundImage = libBranding.GetBrandingImage("PresencePanel")

        ' Without a session, m_Control and the bottom menu item keep their previous settings.
        If gSession IsNot Nothing Then
            m_Control = gSession.HasPolicy("Control")
            BottomToolStripMenuItem.Enabled = gSession.HasPolicy("OtherHistory")
        End If

        If IsTrue(libBranding.GetBrandingInteger("HideBottomPanel", 0)) Then
            BottomToolStripMenuItem.Visible = False
            ToolStripSeparator1.Visible = False
            pnlPeer.Visible = False
            BottomToolStripMenuItem.CheckState = CheckState.Unchecked
        End If

        GroupAndSort("", "")

        ' A grid with no rows leaves the selection unset.
        If Grid.RowCount > 0 Then Grid.Rows(0).Selected = True

        NoUsers = IsTrue(libBranding.GetBrandingText("NoUsers", "0"))
        mnuSendMsg.Visible = False

        RingTimer.AttachEvent(AddressOf RingTimer_Tick)

        ' Delay setting the focus so it does not interfere with ConnectPresence
        ThreadPool.QueueUserWorkItem(AddressOf SetFocus, 0)

        Exit Sub

EH:
        DealError(Err.Description & "  @  PresenceList.InitVars")
        Resume Next

    End Sub

    Delegate Sub Delegate_SetFocus(ByVal state As Object)
    ''' <summary>
    ''' Called twice: first on a thread-pool thread with state 0, where it waits one second away
    ''' from the UI; then, through BeginInvoke with state 1, on the UI thread, where it moves focus
    ''' to the search box.
    ''' </summary>
    Public Sub SetFocus(ByVal state As Object)
        On Error Resume Next

        ' First wait a little
        If state = 0 Then
            Thread.Sleep(1000)
            Me.BeginInvoke(New Delegate_SetFocus(AddressOf SetFocus), 1)
        Else
            ' Now we are in the UI thread
            tsSearch.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Called directly during bulk loads and as the Added handler of all three collections. Hidden
    ''' or disabled entities get no row, and the stored packet in Tag is how the other handlers find
    ''' each row.
    ''' </summary>
    Private Sub Devices_Added(ByVal sEntityId As String, ByVal EntityOrPeer As dbPacket) Handles m_Devices.Added, m_Devices2.Added, m_Peers.Added
        'Parameters:
        '  sEntityId = id of device we will add to the list.
        'If the specified device matches any filter criteria, it is added to the
        'list repeater.

        On Error GoTo EH

        Dim repDE As New DataGridViewRow
        Dim iRow As Integer

        ' Events can arrive on other threads, so the call is queued onto the UI thread and this
        ' invocation returns at once.
        If Me.InvokeRequired Then Me.BeginInvoke(New Delegate_Devices_Added(AddressOf Devices_Added), sEntityId, EntityOrPeer) : Exit Sub

        If IsTrue(EntityOrPeer.value("Hide", Nothing)) Then Exit Sub

        If IsTrue(EntityOrPeer.value("Disabled", Nothing)) Then Exit Sub

        repDE.CreateCells(Grid)
        repDE.Tag = EntityOrPeer
        ' A row is created from the grid's own columns, added, and then filled from its packet by
        ' RedrawRow.
        iRow = Grid.Rows.Add(repDE)
        RedrawRow(Grid.Rows(iRow))

        ' Outside a bulk load, every single addition regroups the whole grid.
        If Not m_NoRescan Then GroupAndSort("", "")

        Exit Sub

EH:
        DealError(Err.Description & "  @  PresenceList.Devices_Added")
        Resume Next

    End Sub

    ''' <summary>
    ''' Removes the first row whose packet id equals sEntityId, then regroups the grid.
    ''' </summary>
    Private Sub Devices_Removed(ByVal sEntityId As String) Handles m_Devices.Removed, m_Devices2.Removed, m_Peers.Removed

        On Error GoTo EH

        If Me.InvokeRequired Then Me.BeginInvoke(New Delegate_Removed(AddressOf Devices_Removed), sEntityId) : Exit Sub

' Removing a row inside For Each breaks the enumeration, so each time a row without a packet is
' removed the scan starts again from the top; the matching row is removed last, followed by Exit
' For.
StartOver:
        For Each drDE As DataGridViewRow In Grid.Rows
            If drDE.Tag Is Nothing Then
                Grid.Rows.Remove(drDE)
                GoTo StartOver
            ElseIf drDE.Tag.id = sEntityId Then
                Grid.Rows.Remove(drDE)
                Exit For
            End If
        Next

        GroupAndSort("", "")

        Exit Sub

EH:
        DealError(Err.Description & "  @  PresenceList.Devices_Removed")
        Resume Next

    End Sub

    ''' <summary>
    ''' Handles updates for one entity id, or for "*", which applies the update to every row. A
    ''' specific id that matches no row is passed to Devices_Added, so an update can create a row;
    ''' that call still drops hidden or disabled entities.
    ''' </summary>
    Private Sub Devices_Updated(ByVal sEntityId As String, ByVal EntityOrPeer As dbPacket, ByVal sChanges As String) Handles m_Devices.Updated, m_Devices2.Updated, m_Peers.Updated

        On Error GoTo EH

        Dim iRow As Integer
        Dim drDE As DataGridViewRow
        Dim bCurrentTelChanged As Boolean

        If Me.InvokeRequired Then Me.BeginInvoke(New Delegate_ListUpdated(AddressOf Devices_Updated), sEntityId, EntityOrPeer, sChanges) : Exit Sub

        iRow = 1

        ' The rows are copied to a list so a row can be removed without disturbing the loop.
        For Each drDE In Grid.Rows.Cast(Of DataGridViewRow)().ToList()
            ' "*" matches every row; any other id exits after the first match.
            If sEntityId = "*" OrElse drDE.Tag.id = sEntityId Then
                If IsTrue(EntityOrPeer.value("Hide", Nothing)) Or IsTrue(EntityOrPeer.value("Disabled", Nothing)) Then
                    Grid.Rows.Remove(drDE)
                End If
                ' A change to CurrentTel or RegisteredDevices forces a regroup, except for packets
                ' whose Type attribute is DEVICE. For example, sChanges "State,CurrentTel" on a
                ' USER packet regroups even when RedrawRow returns False.
                bCurrentTelChanged = InStr(sChanges, "CurrentTel", CompareMethod.Text) > 0 Or InStr(sChanges, "RegisteredDevices", CompareMethod.Text) > 0

                If UCase(EntityOrPeer.attribute("Type", Nothing)) = "DEVICE" Then bCurrentTelChanged = False
                If RedrawRow(drDE) Or bCurrentTelChanged Then GroupAndSort("", "")
                If sEntityId <> "*" Then Exit Sub
            End If
        Next
        ' A "*" update never adds rows.
        If sEntityId = "*" Then Exit Sub

        Devices_Added(sEntityId, EntityOrPeer)

        Exit Sub

EH:
        DealError(Err.Description & "  @  PresenceList.Devices_Updated")
        Resume Next

    End Sub

    ''' <summary>
    ''' Regroups and sorts the whole grid; AddPeers calls it once after a batch of peers.
    ''' </summary>
    Private Sub Rescan()

        On Error GoTo EH

        Dim drDE As DataGridViewRow

        For Each drDE In Grid.Rows
        Next

        GroupAndSort("", "")

        Exit Sub

EH:
        DealError(Err.Description & "  @  PresenceList.Rescan")
        Resume Next

    End Sub

    ''' <summary>
    ''' Adds comma-separated peer ids as one batch with a single regroup at the end.
    ''' </summary>
    Public Sub AddPeers(ByVal sPeerIds As String)

        On Error GoTo EH

        ' Invoke, unlike the BeginInvoke used in the handlers, makes the calling thread wait until
        ' the peers have been added on the UI thread.
        If Me.InvokeRequired Then Me.Invoke(New Delegate_AddPeer(AddressOf AddPeers), sPeerIds) : Exit Sub

        If Len(sPeerIds) = 0 Then Exit Sub

        Dim asP As Object() = sPeerIds.Split(CChar(","))
        Dim sP As String

        ' Holding back regrouping during the loop turns N additions into one Rescan instead of N
        ' GroupAndSort calls.
        m_NoRescan = True

        For Each sP In asP
            AddPeer(sP)
        Next

        m_NoRescan = False

        Rescan()

        Exit Sub

EH:
        DealError(Err.Description & "  @  PresenceList.AddPeers")
        Resume Next

    End Sub


End Class
