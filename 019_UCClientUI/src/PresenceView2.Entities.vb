' Builds and maintains a list of telephony devices or users with live presence for the control.
' Initialize sets fields and filters, fetches entity lists from the session, loads saved view
' settings and pages, then hands off to view selection and a background sort. The entity lists
' then raise Added, Removed and Updated events, which the handlers move onto the UI thread before
' changing ListView1. RingTimer_Tick flashes ringing and held items. m_NoRedraw is set during the
' initial load so that item events skip paging and change notifications.
Imports UCClient
Imports UCClient.Interfaces

Partial Public Class PresenceView2
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Every method here uses the same handler pattern. The GoTo jumps past the handler. On an
    ''' error, DealError gets the message, with a location suffix added only if the message has no "
    ''' @ " yet. Resume Next then continues with the statement after the one that failed.
    ''' </summary>
    Public Sub Reinitialize()
On Error GoTo hError
        GoTo hExit
hError:
        DealError(Err.Description & CStr(IIf(InStr(Err.Description, " @ "), "", "  @  PresenceView.Reinitialize")))
        Resume Next
hExit:
        ' Replays Initialize asynchronously with the stored device, entity type and filter. In
        ' operator mode, m_PictureType has been overwritten with a field list, so "Operator" is
        ' passed to bring the mode back.
        BeginInvoke(New InitializeDev_Delegate(AddressOf Initialize), m_Device, m_EntityType, m_Filter, IIf(m_OperatorMode, "Operator", m_PictureType))
    End Sub

    Public Overloads Sub Initialize(ByVal sEntityType As String, ByVal Filter As dbFilter, ByVal sPictureType As String)
        '
        ' Initializes the Presence View.
        ' When the first User Control is loaded, gSession is not yet defined.
        ' The framework calls Initialize after the loaded event, once properties
        '   have been set by the caller.
        '
On Error GoTo hError
        GoTo hExit
hError:
        DealError(Err.Description & CStr(IIf(InStr(Err.Description, " @ "), "", "  @  PresenceView.Initialize")))
        Resume Next
hExit:
        Dim sFields As String = ""

        ' The first control can load before the session exists, so this call is a no-op until
        ' gSession is set.
        If gSession Is Nothing Then Exit Sub

        ' Tears down the current state before everything is rebuilt, so repeated calls to
        ' Initialize can start from scratch.
        Call PresenceView_Disposed()

        If Filter Is Nothing Then Filter = New dbFilter

        If Len(sPictureType) = 0 Then sPictureType = "STATE"
        ' Any-device mode is on if either the user config flag is true or the command line
        ' contains "-vmany" in any letter case.
        m_VMAny = IsTrue(m_Config.Value("User\VmAny")) Or InStr(Command(), "-vmany", vbTextCompare) > 0

        If Touch Then
            Toolbar.Font = New Font(Toolbar.Font.FontFamily, 12)
            Toolbar.Height = 29
            ListView1.Top = Toolbar.Bottom
            ListView1.Height = Height - ListView1.Top
            mnuContext.Font = Toolbar.Font
        End If

        ' Translate Toolbar
        Translate()

        ' Translate tiles
        If m_Device IsNot Nothing Then
            m_Caps = m_Device.GetProperty("Capabilities")
            If m_Caps IsNot Nothing Then
                If IsTrue(m_Caps.Value("FirstParty")) Then
                    m_FirstParty = True
                End If
            End If
        End If

        tsAll.Text = QT("All extensions")
        tsUsers.Text = QT("All users")

        ' The users page button is offered only when ShowUsers is set and the device is not first
        ' party.
        tsUsers.Visible = ShowUsers And (Not m_FirstParty)
        tsSearch.Text = QT("(Enter search text)")
        tsSearch.Visible = ShowSearch

        m_PictureType = UCase(sPictureType)
        m_PictureSimple = m_PictureType

        ' "OPERATOR" and "ALL" both switch to operator mode. That mode replaces the picture type
        ' with the full list of presence fields drawn on owner-drawn tiles, and it keeps "STATE"
        ' as the simple picture.
        m_OperatorMode = (m_PictureType = "OPERATOR") Or (m_PictureType = "ALL")

        If m_OperatorMode Then
            ' use operator presence
            m_PictureSimple = "STATE"
            m_PictureType = "State,UserState,Availability,ClassType,AgentState,DirectionState,MessageState,ForwardState,DndState,Location,AbsenceText,ContactState,Hide,Privacy,EquipmentId"
            ChangeView(View.Tile)
            m_ImageList2.ImageSize = New Size(36, TileHeight)
            m_ImageList2.ColorDepth = ColorDepth.Depth32Bit
        End If

        m_Font1 = New Font(Font, FontStyle.Regular)
        m_Font1B = New Font(Font, FontStyle.Bold)
        m_Font1I = New Font(Font, FontStyle.Italic)
        m_Font2 = New Font(Font.FontFamily, Font.Size - 1)

        ListView1.TileSize = New Size(InitialWidth, TileHeight)
        ListView1.OwnerDraw = m_OperatorMode

        ' set PictureType (column format strings)

        Select Case UCase(sEntityType)
            ' The requested entity type chooses the fields to fetch, always starting with the
            ' identity columns and ending with the picture fields.
            Case "DEVICE"
                sFields = "Id,ShortName,Name,Department," & m_PictureType
            Case "EXTENSION"
                sFields = "Id,ShortName,Name,Department,Email," & m_PictureType
                ' Extensions are fetched as devices limited to four ClassType values. The first is
                ' set with Value and the rest are added as further ClassType values.
                sEntityType = "DEVICE"
                Filter.Value("ClassType") = "DE"
                Filter.Add("ClassType", "DA")
                Filter.Add("ClassType", "DP")
                Filter.Add("ClassType", "DV")
            Case "USER"
                sFields = "Id,ShortName,Name,Department,CurrentTel,DeskDevice,SecondDevice,MobileDevice,Email," & m_PictureType
            ' CUSTOM leaves sFields empty. Its items come from m_CustomIds further down, not from
            ' the database.
            Case "CUSTOM"
            Case Else
                ' Any other value is read as a comma list of class types. For example, "DE,DA"
                ' appends ClassType=DE and ClassType=DA to the filter, fetches DEVICE entities,
                ' and leaves sFields empty, which later becomes "All".
                For Each sType As String In sEntityType.Split(",")
                    Filter.AppendValues("ClassType=" & sType)
                Next
                sEntityType = "DEVICE"
        End Select

        ' set fields

        m_Fields = sFields

        If m_ImageList1.Tag & "" = "CUSTOM" Then
            Me.ListView1.SmallImageList = m_ImageList1
            Me.ListView1.LargeImageList = m_ImageList2
            Me.ListView1.StateImageList = m_ImageList1
        End If

        ' The entity type and filter are stored before the INITIALIZING check, so Reinitialize can
        ' replay this call once the device is ready.
        m_EntityType = sEntityType

        m_Filter = Filter
        If m_Device IsNot Nothing Then
            If m_Device.State = "INITIALIZING" Then Exit Sub
        End If

        ListView1.BeginUpdate()
        ListView1.Items.Clear()

        ' Items added from here on skip the page check and raise no ItemChanged, until the flag is
        ' cleared near the end.
        m_NoRedraw = True

        If UCase(sEntityType) = "CUSTOM" Then
            ' The id list is copied and cleared before each id goes to AddPeer. Empty entries,
            ' such as one from a trailing comma, are skipped.
            Dim sIds = m_CustomIds
            m_CustomIds = ""
            For Each sId In sIds.Split(",")
                If Len(sId) Then AddPeer(sId)
            Next
        ElseIf m_FirstParty Or (InStr(Command(), "Demo1", vbTextCompare) > 0) Then
        Else

            If Len(sFields) = 0 Then sFields = "All"
            Dim EntityFields As New dbFields(sFields)
            ' Each extra field is requested with an empty default alongside the chosen columns.
            EntityFields.Add("sp_Federation_Domain", "''")
            EntityFields.Add("sp_Equipment_Name", "''")
            EntityFields.Add("AbsenceText", "''")
            EntityFields.Add("Hide", "''")
            EntityFields.Add("Mobile", "''") ' to prevent lync from wiping out the value on presence updates
            EntityFields.Add("DeskDevice", "''") ' to prevent lync from wiping out the value on presence updates
            EntityFields.Add("SecondDevice", "''") ' to prevent lync from wiping out the value on presence updates
            EntityFields.Add("MobileDevice", "''") ' to prevent lync from wiping out the value on presence updates
            EntityFields.Add("Email", "''") ' to prevent lync from wiping out the value on presence updates
            EntityFields.Add("Notes", "''") ' to prevent lync from wiping out the value on presence updates
            EntityFields.Add("DDI", "''") ' to prevent lync from wiping out the value on presence updates
            EntityFields.Add("DirectionState", "''") ' no need
            EntityFields.Add("ContactState", "''") ' no need

            ' The returned lists are m_Devices and m_Users, whose Added, Removed and Updated
            ' events are handled below. CurrentTel is requested only for users.
            m_Devices = gSession.dbGetEntities(sEntityType, Filter, EntityFields, True)
            If ShowUsers Then
                EntityFields.Add("CurrentTel", "''")
                m_Users = gSession.dbGetEntities("USER", New dbFilter("Disabled", ""), EntityFields, True)
            End If
        End If

        RingTimer.AttachEvent(AddressOf RingTimer_Tick)

        If gSession.User IsNot Nothing Or m_FirstParty Then

            ' Remove all pages
            For i = 0 To Toolbar.Items.Count - 1
                ' The upper bound of the For loop is read once, but RemoveAt shrinks the
                ' collection. This guard stops the loop, and decrementing i re-examines the item
                ' that moved into the freed slot.
                If i > Toolbar.Items.Count - 1 Then Exit For
                Dim Item = Toolbar.Items.Item(i)
                If Item Is tsAll Then Continue For
                If Item Is tsUsers Then Continue For
                ' Page buttons are the tagged toolbar items. The two fixed buttons are skipped
                ' even though they may also carry a tag.
                If Item.Tag IsNot Nothing Then
                    Toolbar.Items.RemoveAt(i)
                    i -= 1
                End If
            Next

            If m_FirstParty Then
                Dim ConfigFilePath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & gAppName & "\OperatorPresence.xml"
                Dim sConfig = ""
                ' If the saved file is missing, an empty string is parsed, which yields an empty
                ' configuration.
                If Exist(ConfigFilePath) Then sConfig = My.Computer.FileSystem.ReadAllText(ConfigFilePath)
                m_Config = UCDatabase.StringToPacket(sConfig)
                Dim HideColumns = GetBrandingText("HideColumns")

                ' The equipment column is hidden by giving it zero width, either when the
                ' capabilities report no equipment or when the branding HideColumns text mentions
                ' Equipment. Otherwise it is relabelled as the tenant grouping.
                If IsFalse(m_Caps.Value("Equipment")) Or (InStr(HideColumns, "Equipment", vbTextCompare) > 0) Then
                    mnuGroupEquipment.Visible = False
                    colEquipment.Width = 0
                    colEquipment.Text = ""
                Else
                    colEquipment.Text = QT("Group")
                    colEquipment.Tag = "Tenant"
                    mnuGroupEquipment.Tag = "Tenant"
                    mnuGroupEquipment.Text = colEquipment.Text
                End If
            Else
                ' Otherwise the layout is read from the user's OPERATORPRESENCE extra data record.
                Dim Result = gSession.dbGet("EXTRADATA", New dbFilter("EntityId=" & gSession.User.Id & ",EntityType=US,Type=OPERATORPRESENCE"))
                m_Config = Result.FirstEntity.Clone("Configuration")
            End If

            ' The defaults apply when the configuration has no value: tile view, sorted by
            ' CurrentTel, grouped by Department.
            m_View = m_Config.Value("View", "TILES")
            m_Sort = m_Config.Value("Sort", "CurrentTel")
            m_Group = m_Config.Value("Group", "Department")

            ' Add pages
            For Each Page As dbPacket In m_Config.SubPacket("Pages").GetSubPackets("Page")
                AddPage(Page)
            Next

        End If

        m_NoRedraw = False
        ' The updates run in order. Redraw is enabled, the saved view is applied, painting
        ' resumes, the All page is selected, and sorting is queued on a pool thread.
        mnuView_Click(Nothing, Nothing)
        ListView1.EndUpdate()
        tsPage_Click(tsAll, Nothing)

        Threading.ThreadPool.QueueUserWorkItem(AddressOf DelayedSort)
    End Sub

    Private Property Configuration As dbPacket
        Get
            Return m_Config
        End Get
        Set(value As dbPacket)
            m_Config = value
            ' Nothing is replaced by an empty packet, so later reads of m_Config.Value have an
            ' object to call.
            If m_Config Is Nothing Then m_Config = New dbPacket
        End Set
    End Property

    ''' <summary>
    ''' Exposes the inner list control, untyped, to callers.
    ''' </summary>
    Public ReadOnly Property ListView As Object
        Get
            Return ListView1
        End Get
    End Property

    Private Sub Devices_Added(ByVal sEntityId As String, ByVal Entity As dbPacket) Handles m_Devices.Added
        '
        ' Adds a item to the PresenceView control.
        '
On Error GoTo hError
        GoTo hExit
hError:
        DealError(Err.Description & CStr(IIf(InStr(Err.Description, " @ "), "", "  @  PresenceView.Devices_Added")))
        Resume Next
hExit:
        Dim iPage As Integer
        Dim xItem As ListViewItem

        ' Entity list events can arrive on other threads, so the call is reposted to the UI thread
        ' with the same arguments and this call returns.
        If Me.InvokeRequired Then
            BeginInvoke(New Delegate_Added(AddressOf Devices_Added), sEntityId, Entity)
            Exit Sub
        End If

        ' While search text is set, only entities whose ShortName or Name contains it, in any
        ' letter case, are added.
        If Len(m_SearchText) > 0 Then
            If InStr(Entity.Value("ShortName") & "  " & Entity.Value("Name"), m_SearchText, vbTextCompare) = 0 Then Exit Sub
        End If

        ' During the initial load, items are added whatever page is selected. After that, new
        ' items appear only when the page number is 1 or less.
        If m_NoRedraw Then
        ElseIf m_Page > 1 Then
            Exit Sub
        End If

        xItem = New ListViewItem

        If IsTrue(Entity.Value("Hide")) Then Exit Sub

        Entity.Value("Type") = m_EntityType
        ' For devices the displayed number is the short name. Updates repeat this copy because
        ' incoming packets replace the tag.
        Entity.Value("CurrentTel") = Entity.Value("ShortName")

        xItem.Tag = Entity
        xItem.Text = Entity.Value("CurrentTel") & "  " & Entity.Value("Name")
        ' One empty subitem is added for each column after the first, so RedrawItem has a slot for
        ' every column.
        For iPage = 1 To ListView1.Columns.Count - 1
            xItem.SubItems.Add("")
        Next

        RedrawItem(xItem)

        ListView1.Items.AddRange(New ListViewItem() {xItem})

        ' ItemChanged is held back during the initial load and raised only for items added
        ' afterwards.
        If m_NoRedraw Then Exit Sub

        RaiseEvent ItemChanged(Entity.Id, xItem)

    End Sub

    Private Sub Devices_Removed(ByVal sEntityId As String) Handles m_Devices.Removed
        '
        ' Removes an item from the list.
        '
On Error GoTo hError
        GoTo hExit
hError:
        DealError(Err.Description & CStr(IIf(InStr(Err.Description, " @ "), "", "  @  PresenceView.Devices_Removed")))
        Resume Next
hExit:
        Dim xItem As ListViewItem

        If Me.InvokeRequired Then
            BeginInvoke(New Delegate_Removed(AddressOf Devices_Removed), sEntityId)
            Exit Sub
        End If


        For Each xItem In ListView1.Items
            ' The id is read late-bound from the tag. Only the first match is removed, and the
            ' method leaves at once, because removing an item during For Each would invalidate the
            ' enumeration.
            If xItem.Tag.id = sEntityId Then
                ListView1.Items.Remove(xItem)
                Exit Sub
            End If
        Next

    End Sub


    Private Sub Users_Added(ByVal sEntityId As String, ByVal Entity As dbPacket) Handles m_Users.Added
        '
        ' Adds a item to the PresenceView control.
        '
On Error GoTo hError
        GoTo hExit
hError:
        DealError(Err.Description & CStr(IIf(InStr(Err.Description, " @ "), "", "  @  PresenceView.Users_Added")))
        Resume Next
hExit:
        Dim iPage As Integer
        Dim xItem As ListViewItem

        If Me.InvokeRequired Then
            BeginInvoke(New Delegate_Added(AddressOf Users_Added), sEntityId, Entity)
            Exit Sub
        End If

        If Len(m_SearchText) > 0 Then
            ' Unlike devices, users are matched against Name alone.
            If InStr(Entity.Value("Name"), m_SearchText, vbTextCompare) = 0 Then Exit Sub
        End If

        If m_NoRedraw Then
        ElseIf m_Page > 1 Then
            Exit Sub
        End If

        xItem = New ListViewItem

        If IsTrue(Entity.Value("Hide")) Then Exit Sub

        ' Users get no Text or CurrentTel here, only the tag and empty subitems, before RedrawItem
        ' runs.
        Entity.Value("Type") = "USER"

        xItem.Tag = Entity
        For iPage = 1 To ListView1.Columns.Count - 1
            xItem.SubItems.Add("")
        Next

        RedrawItem(xItem)

        ListView1.Items.AddRange(New ListViewItem() {xItem})

        If m_NoRedraw Then Exit Sub

        RaiseEvent ItemChanged(Entity.Id, xItem)

    End Sub

    Private Sub Users_Removed(ByVal sEntityId As String) Handles m_Users.Removed
        '
        ' Removes an item from the list.
        '
On Error GoTo hError
        GoTo hExit
hError:
        DealError(Err.Description & CStr(IIf(InStr(Err.Description, " @ "), "", "  @  PresenceView.Users_Removed")))
        Resume Next
hExit:
        Dim xItem As ListViewItem

        If Me.InvokeRequired Then
            BeginInvoke(New Delegate_Removed(AddressOf Users_Removed), sEntityId)
            Exit Sub
        End If

        For Each xItem In ListView1.Items
            If xItem.Tag.id = sEntityId Then
                ListView1.Items.Remove(xItem)
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Merges a partial packet into the stored packet of every item with the same id, then redraws
    ''' those items. There is no InvokeRequired check, so callers must already be on the UI thread.
    ''' </summary>
    Public Sub UpdateItem(ByVal xItem As dbPacket)
On Error GoTo hError
        GoTo hExit
hError:
        DealError(Err.Description & CStr(IIf(InStr(Err.Description, " @ "), "", "  @  PresenceView.UpdateItem")))
        Resume Next
hExit:
        Dim xRef As ListViewItem

        For Each xRef In ListView1.Items
            If xRef.Tag.id = xItem.Id Then
                CType(xRef.Tag, dbPacket).Merge(xItem, False)
                RedrawItem(xRef)
            End If
        Next

    End Sub

    Private Sub Devices_Updated(ByVal sEntityId As String, ByVal Entity As dbPacket, ByVal sChanges As String) Handles m_Devices.Updated
        '
        ' Updates an Item displayed by PresenceView.
        '
On Error GoTo hError
        GoTo hExit
hError:
        DealError(Err.Description & CStr(IIf(InStr(Err.Description, " @ "), "", "  @  PresenceView.Devices_Updated")))
        Resume Next
hExit:
        Dim xItem As ListViewItem

        If Me.InvokeRequired Then
            BeginInvoke(New Delegate_ListUpdated(AddressOf Devices_Updated), sEntityId, Entity, sChanges)
            Exit Sub
        End If

        ' This is set before the match so the replacement packet carries the same display number
        ' that Devices_Added gave it.
        Entity.Value("CurrentTel") = Entity.Value("ShortName")

        For Each xItem In ListView1.Items
            If xItem.Tag.id = sEntityId Then
                If IsTrue(Entity.Value("Hide")) Then
                    ListView1.Items.Remove(xItem)
                    Exit Sub
                End If

                ' Clearing AltState makes the next RingTimer_Tick see a change and repaint this
                ' tile in operator mode.
                Entity.Value("AltState") = "" ' to force redraw
                xItem.Tag = Entity
                RedrawItem(xItem)

                ' The test is a substring search of the change list. For example, with m_Group
                ' "Department", any change list containing "Department" regroups and resorts the
                ' whole list.
                If (Len(m_Group) > 0 And InStr(sChanges, m_Group) > 0) Or (Len(m_Sort) > 0 And InStr(sChanges, m_Sort) > 0) Then GroupAndSort(m_Group, m_Sort)

                RaiseEvent ItemChanged(sEntityId, xItem)

                Exit Sub
            End If
        Next

        ' An update for an id not in the list adds it as a new device, unless the secondary entity
        ' type is USER.
        If m_EntityType2 = "USER" Then Exit Sub
        Call Devices_Added(sEntityId, Entity)
    End Sub

    Private Sub Users_Updated(ByVal sEntityId As String, ByVal Entity As dbPacket, ByVal sChanges As String) Handles m_Users.Updated
        '
        ' Updates an Item displayed by PresenceView.
        '

On Error GoTo hError
        GoTo hExit
hError:
        DealError(Err.Description & CStr(IIf(InStr(Err.Description, " @ "), "", "  @  PresenceView.Users_Updated")))
        Resume Next
hExit:
        Dim xItem As ListViewItem

        If Me.InvokeRequired Then
            BeginInvoke(New Delegate_ListUpdated(AddressOf Users_Updated), sEntityId, Entity, sChanges)
            Exit Sub
        End If


        For Each xItem In ListView1.Items
            If xItem.Tag.id = sEntityId Then
                If IsTrue(Entity.Value("Hide")) Then
                    ListView1.Items.Remove(xItem)
                    Exit Sub
                End If

                ' The stored tag is kept and redrawn. The incoming packet is used only for the
                ' Hide check.
                RedrawItem(xItem)

                If (Len(m_Group) > 0 And InStr(sChanges, m_Group) > 0) Or (Len(m_Sort) > 0 And InStr(sChanges, m_Sort) > 0) Then GroupAndSort(m_Group, m_Sort)

                RaiseEvent ItemChanged(sEntityId, xItem)

                Exit Sub
            End If
        Next

        ' Unknown user ids are added unless the secondary entity type is DEVICE.
        If m_EntityType2 = "DEVICE" Then Exit Sub
        Call Users_Added(sEntityId, Entity)
    End Sub

    Private Delegate Sub Delegate_RingTimer_Tick(ByVal Quarter As Integer)
    ''' <summary>
    ''' Quarter picks the phase of a four-step flash cycle. Held items alternate on every quarter (0
    ''' and 2 held, 1 and 3 alternate). Ringing items change image only on 0 and 2, so ringing
    ''' flashes at half the rate.
    ''' </summary>
    Private Sub RingTimer_Tick(ByVal Quarter As Integer)
On Error GoTo hError
        GoTo hExit
hError:
        DealError(Err.Description & CStr(IIf(InStr(Err.Description, " @ "), "", "  @  PresenceView.RingTimer_Tick")))
        Resume Next
hExit:
        If m_NoRedraw Then Exit Sub
        If Me.InvokeRequired Then
            BeginInvoke(New Delegate_RingTimer_Tick(AddressOf RingTimer_Tick), Quarter)
            Exit Sub
        End If

        Dim nCount As Integer = 0

        For Each LvwItem0 As ListViewItem In ListView1.Items
            nCount += 1
            ' At most 250 items are processed per tick, which limits the work on the UI thread.
            ' Items beyond that do not flash.
            If nCount > 250 Then Exit Sub ' every 500ms
            If LvwItem0.Tag Is Nothing Then Continue For
            ' The tag is assumed to be a dbPacket. A different type raises an error, which the
            ' handler reports before resuming.
            Dim LvwItem1 = CType(LvwItem0.Tag, dbPacket)

            Dim AltState = ""
            AltState = LvwItem1.Value("State")
            Select Case AltState
                Case "RINGING"
                    Select Case Quarter
                        Case 0
                            AltState = "RINGING"
                            LvwItem0.ImageIndex = PictureIndex(LvwItem1, AltState)
                        Case 1
                        Case 2
                            AltState = "ALTERNATE"
                            LvwItem0.ImageIndex = PictureIndex(LvwItem1, AltState)
                    End Select
                Case "HELD"
                    Select Case Quarter
                        Case 0, 2
                            AltState = "HELD"
                            LvwItem0.ImageIndex = PictureIndex(LvwItem1, AltState)
                        Case 1, 3
                            AltState = "ALTERNATE"
                            LvwItem0.ImageIndex = PictureIndex(LvwItem1, AltState)
                    End Select
            End Select

            ' In operator tile view a tile is repainted when its AltState changes. For example, a
            ' RINGING item at quarter 2 moves from "RINGING" to "ALTERNATE" and is invalidated.
            If m_OperatorMode And ListView1.View = View.Tile Then
                If LvwItem1.Value("AltState") <> AltState Then
                    LvwItem1.Value("AltState") = AltState
                    ListView1.Invalidate(LvwItem0.Bounds)
                ElseIf Quarter = 0 Then
                    Select Case AltState
                        Case "ONHOOK"
                        Case "OFFLINE"
                        Case "UNKNOWN"
                        Case Else
                            ListView1.Invalidate(LvwItem0.Bounds)
                    End Select
                End If
            End If

        Next
    End Sub

    Public Sub Redraw()
        '
        ' Redraws the list.
        '
On Error GoTo hError
        GoTo hExit
hError:
        DealError(Err.Description & " @ PresenceView.Redraw")
        Resume Next
hExit:
        ' The redraw is skipped while the initial load is still adding items.
        If m_NoRedraw Then Exit Sub ' set to true on initialize

        Dim LvwItem As ListViewItem

        ' Groups are cleared first, and then each item is redrawn from its stored packet before
        ' the whole control is repainted.
        ListView1.Groups.Clear()

        For Each LvwItem In ListView1.Items
            RedrawItem(LvwItem)
        Next

        ListView1.Invalidate()

    End Sub

End Class
