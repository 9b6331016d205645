' Shows devices, users or peers as presence rows in a ListView, and each row's Tag holds the
' entity's dbPacket. Initialize picks the data source: a list of custom ids, peers from the
' device, or an entity collection from the session. Every new or changed entity passes through
' Devices_Added and Devices_Updated to RedrawItem, and GroupAndSort then orders the rows through
' PresenceComparer and rebuilds their groups. In operator mode the tiles are drawn by
' PresenceView_DrawItem, and the ring timer flashes ringing and held icons and refreshes call
' durations. The context menu, double click and drag and drop turn a selected row into telephony
' calls on the device or into DoAction events. The flag m_NoRedraw is shared by the bulk loaders
' and suspends per-row drawing until a final GroupAndSort.
Imports UCClient

Public Class PresenceView
    Inherits System.Windows.Forms.ListView

    ''' <summary>
    ''' Gates the Send message and history menu items in RedrawActions.
    ''' </summary>
    Public ExtendedSupport As Boolean = True
    ''' <summary>
    ''' Picks how ResizeTileWidth and the owner-drawn tiles compute the tile width.
    ''' </summary>
    Public SizeMode As TileSizeMode = TileSizeMode.FitText
    ''' <summary>
    ''' When True, setting TileWidth recomputes the width at once.
    ''' </summary>
    Public AutoWidth As Boolean = True
    ''' <summary>
    ''' 0 shows no durations. 2 draws the minutes and seconds since LastChange. Any other non-zero
    ''' value only clears LastChange for idle states. The ring timer repaints tiles while this is
    ''' non-zero.
    ''' </summary>
    Public ShowDuration As Integer = 2
    ''' <summary>
    ''' When True, PictureIndex first looks for files named "&lt;type&gt;-&lt;state&gt;16.png" and
    ''' "&lt;type&gt;-&lt;state&gt;32.png".
    ''' </summary>
    Public CustomImages As Boolean = False
    ''' <summary>
    ''' The right-click context menu appears only when this is True.
    ''' </summary>
    Public ShowActions As Boolean = False

    ''' <summary>
    ''' While non-empty, Devices_Added ignores new entities. TextFilter clears it before rebuilding
    ''' so that the rebuild can add rows again.
    ''' </summary>
    Private m_SearchText As String = ""
    ''' <summary>
    ''' ShortName of the row under the cursor during a drag. DragOver sets it and DragDrop dials it.
    ''' </summary>
    Private m_DragTarget As String = ""
    ''' <summary>
    ''' True when the picture type given is OPERATOR or ALL. It enables owner-drawn two-line tiles.
    ''' </summary>
    Private m_OperatorMode As Boolean = False
    ''' <summary>
    ''' Height of a two-line tile. The font-change handler recomputes it.
    ''' </summary>
    Private TileHeight As Integer = 38
    ''' <summary>
    ''' Vertical offset of the second text line inside an owner-drawn tile.
    ''' </summary>
    Private m_SecondOffset As Integer = 20
    ''' <summary>
    ''' The peer source, whose DeviceEvent triggers reinitialization.
    ''' </summary>
    Private WithEvents m_Device As Interfaces.IDevicePeers
    ''' <summary>
    ''' The same device object cast to its telephony interface. Menu actions and drops place calls
    ''' through it.
    ''' </summary>
    Private m_DeviceT As Interfaces.IDeviceTelephony
    Private m_ActionTel As String = ""
    ''' <summary>
    ''' Comma-terminated list of the ids already added through AddPeer, e.g. "101,102,". It serves
    ''' both as the duplicate check and as the source when rebuilding a CUSTOM view.
    ''' </summary>
    Private m_CustomIds As String = ""
    ''' <summary>
    ''' Set from the device's FirstParty capability. It switches loading to device peers and hides
    ''' the forward and DND items.
    ''' </summary>
    Private m_FirstParty As Boolean = False

    'For Custom size mode
    Private m_TileWidth As Integer = 160

    ''' <summary>
    ''' Entity collection from the session. Its Added, Removed and Updated events drive the rows
    ''' when loading is not peer-based.
    ''' </summary>
    Private WithEvents m_Devices As Entities
    ''' <summary>
    ''' Normalized entity type: EXTENSION and class-type lists are stored as DEVICE.
    ''' </summary>
    Private m_EntityType As String
    ''' <summary>
    ''' Name of the packet field whose value picks each row's icon. It is also the prefix of the
    ''' image cache keys.
    ''' </summary>
    Private m_PictureType As String
    Private m_Filter As dbFilter
    ''' <summary>
    ''' Small images. m_ImageList2 holds the large ones, and both get the same keys in the same
    ''' order so one index serves both.
    ''' </summary>
    Private m_ImageList1 As New ImageList
    Private m_ImageList2 As New ImageList
    ''' <summary>
    ''' Regular font for offline users. m_Font1B is the bold one for online users, and m_Font2 is
    ''' one point smaller for the second line.
    ''' </summary>
    Private m_Font1 As Font = Nothing
    Private m_Font1B As Font = Nothing
    Private m_Font2 As Font = Nothing
    ''' <summary>
    ''' Uppercase field name rows are grouped by. An empty value means no grouping.
    ''' </summary>
    Private m_Group As String = ""
    ''' <summary>
    ''' Sort field. GroupAndSort uppercases it and strips a leading "COL".
    ''' </summary>
    Private m_Sort As String = "colShortName"
    Private m_Fields As String = ""
    ''' <summary>
    ''' While True, RedrawItem, Redraw and the per-add GroupAndSort do nothing, so bulk loads draw
    ''' once at the end.
    ''' </summary>
    Private m_NoRedraw As Boolean = False
    ''' <summary>
    ''' Capability packet read from the device. It supplies FirstParty and VoiceMail.
    ''' </summary>
    Private m_Caps As dbPacket
    ''' <summary>
    ''' Starting tile width, and also the floor that FitText and Manual widths are clamped to.
    ''' </summary>
    Private Const InitialWidth As Integer = 140
    Public Enum TileSizeMode
        FitText = 0
        FitAll = 1
        Manual = 2
    End Enum

    ''' <summary>
    ''' Raised after a row is added, or after it is redrawn because its entity changed.
    ''' </summary>
    Public Event ItemChanged(ByVal sId As String, ByVal Item As ListViewItem)
    ''' <summary>
    ''' Raised with action strings such as "Message(,Destination=...)" for the host to carry out.
    ''' </summary>
    Public Event DoAction(ByVal sAction As String, ByVal xValues As dbPacket)

    ''' <summary>
    ''' Matches the four-argument Initialize so that Reinitialize can post it through BeginInvoke.
    ''' </summary>
    Public Delegate Sub InitializeDev_Delegate(ByVal _Device As Interfaces.IDevice, ByVal sEntityType As String, _
            ByVal Filter As dbFilter, ByVal sPictureType As String)

    Public Sub New()
        InitializeComponent()
        ' DragOver is wired here by AddHandler; the other events use Handles clauses.
        AddHandler Me.DragOver, AddressOf PresenceView_DragOver
    End Sub

    Public Sub Initialize(ByVal _Device As Interfaces.IDevice, ByVal sEntityType As String, _
            ByVal Filter As dbFilter, ByVal sPictureType As String)
        ' As in every method here, an error is passed to DealError and Resume Next continues with
        ' the statement after the one that failed.
        On Error GoTo Failed

        ' The same object is cast to both interfaces: the peer side for events and peer lists, the
        ' telephony side for call control.
        m_Device = CType(_Device, Interfaces.IDevicePeers)
        m_DeviceT = CType(_Device, Interfaces.IDeviceTelephony)

        Initialize(sEntityType, Filter, sPictureType)
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.Initialize2")
        Resume Next
    End Sub

    Public Sub Reinitialize()
        On Error GoTo Failed

        ' Posted to the UI thread. "Operator" is passed back in operator mode because Initialize
        ' replaced m_PictureType with a field list, which would no longer switch operator mode on.
        BeginInvoke(New InitializeDev_Delegate(AddressOf Initialize), _
                    New Object() {m_Device, m_EntityType, m_Filter, IIf(m_OperatorMode, "Operator", m_PictureType)})
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.Reinitialize")
        Resume Next
    End Sub

    Public Sub Initialize(ByVal sEntityType As String, ByVal Filter As dbFilter, ByVal sPictureType As String)
        On Error GoTo Failed

        Dim sFields As String = ""
        ' Nothing can load without a session.
        If gSession Is Nothing Then Exit Sub
        ' Called directly to release the previous entity collection and, under its rules, the
        ' image lists before reloading.
        PresenceView_Disposed()
        If Filter Is Nothing Then Filter = New dbFilter
        ' An empty picture type defaults to STATE, so icons follow the State field.
        If Len(sPictureType) = 0 Then sPictureType = "STATE"
        If m_Device IsNot Nothing Then
            m_Caps = CType(m_Device.GetProperty("Capabilities"), dbPacket)
            ' FirstParty makes the view load its rows from the device's own peer list.
            If m_Caps IsNot Nothing AndAlso IsTrue(CStr(m_Caps.Value("FirstParty"))) Then
                m_FirstParty = True
            End If
        End If
        m_PictureType = UCase(sPictureType)
        m_OperatorMode = (m_PictureType = "OPERATOR" Or m_PictureType = "ALL")
        If m_OperatorMode Then
            ' Operator mode replaces the picture type with a list of state fields. The list is
            ' appended to the requested fields below, so every state the tile shows is fetched.
            m_PictureType = "State,UserState,Availability,AgentState,DirectionState,MessageState,ForwardState,DndState,AbsenceText,ContactState"
            ChangeView(View.Tile)
            ' Large images in operator mode are 36 pixels wide and one tile high.
            m_ImageList2.ImageSize = New Size(36, TileHeight)
            m_ImageList2.ColorDepth = ColorDepth.Depth32Bit
        End If

        m_Font1 = New Font(Font, FontStyle.Regular)
        m_Font1B = New Font(Font, FontStyle.Bold)
        m_Font2 = New Font(Font.FontFamily, Font.Size - 1.0)

        TileSize = New Size(InitialWidth, TileHeight)
        ' Owner drawing is switched on only in operator mode. ChangeView later narrows it to the
        ' Tile view.
        OwnerDraw = m_OperatorMode
        ' EXTENSION loads DEVICE entities limited to three ClassType values. CUSTOM keeps an empty
        ' field list. Any other value is read as a comma list of class types, e.g. "DE,US" appends
        ' ClassType=DE and ClassType=US and queries DEVICE.
        Select Case UCase(sEntityType)
            Case "DEVICE"
                sFields = "Id,ShortName,Name,Department,Hide," & m_PictureType
            Case "EXTENSION"
                sFields = "Id,ShortName,Name,Department,Hide," & m_PictureType
                sEntityType = "DEVICE"
                Filter.Value("ClassType") = "DE"
                Filter.Add("ClassType", "DA")
                Filter.Add("ClassType", "DV")
            Case "USER"
                sFields = "Id,ShortName,Name,Department,CurrentTel,Hide," & m_PictureType
            Case "CUSTOM"
                'Fields not redefined
            Case Else
                'User could poss send "De,US etc

                Dim sClassType As String
                For Each sClassType In sEntityType.Split(",")
                    Filter.AppendValues("ClassType=" & sClassType)
                Next
                sEntityType = "DEVICE"
        End Select
        m_Fields = sFields

        ' The image lists are attached to the control only when tagged CUSTOM.
        If m_ImageList1.Tag & "" = "CUSTOM" Then
            SmallImageList = m_ImageList1
            LargeImageList = m_ImageList2
            StateImageList = m_ImageList1
        End If
        Items.Clear()

        m_EntityType = sEntityType
        m_Filter = Filter
        ' Rows added while this is set get no text or icon, because RedrawItem exits early. The
        ' GroupAndSort at the end fills them all in.
        m_NoRedraw = True

        ' CUSTOM reloads from the saved id list. It clears the list first because AddPeer skips
        ' any id already in it. For "101,102," it adds 101 and 102, and the trailing empty piece
        ' is skipped.
        If UCase(sEntityType) = "CUSTOM" Then
            Dim sData As String = m_CustomIds
            m_CustomIds = ""
            Dim sId As String
            For Each sId In sData.Split(",")
                If Len(sId) Then AddPeer(sId)
            Next
        ElseIf (m_FirstParty Or InStr(Command(), "Demo1", vbTextCompare)) Then
            Dim Peers As dbPacket = m_Device.GetPeers(New dbFilter("PeerType", sEntityType))
            m_CustomIds = ""
            For Each Peer As dbPacket In Peers.SubPackets
                AddPeer(Peer.Id)
            Next

        Else
            ' Entities already in the collection go through Devices_Added, the same path the Added
            ' event takes.
            m_Devices = gSession.dbGetEntities(sEntityType, Filter, New dbFields(sFields), True)
            If m_Devices IsNot Nothing Then
                For Each _Packet As dbPacket In m_Devices
                    Devices_Added(_Packet.Id, _Packet)
                Next
            End If
        End If

        RingTimer.AttachEvent(AddressOf RingTimer_Tick)

        ' Redraw is switched back on before GroupAndSort, because GroupAndSort ends in Redraw,
        ' which fills in every row.
        m_NoRedraw = False

        GroupAndSort(m_Group, m_Sort)
        ' The tile width is recomputed once the rows exist, since FitAll depends on the item
        ' count.
        ResizeTileWidth()
        'Visual studio bug... Have to sort twice to get correct order set...
        GroupAndSort(m_Group, m_Sort)
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.Initialize")
        Resume Next
    End Sub

    Private Delegate Sub Delegate_Devices_Added(ByVal sEntityId As String, ByVal EntityOrPeer As dbPacket)
    ''' <summary>
    ''' Adds one row for an entity, marshalling to the UI thread first when called from another
    ''' thread.
    ''' </summary>
    Private Sub Devices_Added(ByVal sEntityId As String, ByVal Entity As dbPacket) Handles m_Devices.Added
        On Error GoTo Failed

        If InvokeRequired Then
            BeginInvoke(New Delegate_Devices_Added(AddressOf Devices_Added), New Object() {sEntityId, Entity})
            Exit Sub
        End If
        'Nb: Search text cleard when set to empty
        If Len(m_SearchText) > 0 Then Exit Sub

        If IsTrue(CStr(Entity.Value("Hide"))) Then Exit Sub

        Dim itm As New ListViewItem
        ' The entity type is stamped on the packet. The history action reads it back to choose the
        ' filter field.
        Entity.Value("Type") = m_EntityType
        itm.Tag = Entity

        Dim i As Integer
        ' One empty subitem is added per extra column so that RedrawItem can write SubItems(i) for
        ' every column.
        For i = 1 To Columns.Count - 1
            itm.SubItems.Add("")
        Next
        RedrawItem(itm)
        Items.Add(itm)

        If m_NoRedraw Then Exit Sub
        ' Outside bulk loads, each add re-sorts the whole list.
        GroupAndSort(m_Group, m_Sort)
        RaiseEvent ItemChanged(Entity.Id, itm)
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.Devices_Added")
        Resume Next
    End Sub

    Private Sub Devices_Removed(ByVal sEntityId As String) Handles m_Devices.Removed
        On Error GoTo Failed

        ' Marshals to the UI thread before touching Items.
        If InvokeRequired Then
            BeginInvoke(New Delegate_Removed(AddressOf Devices_Removed), New Object() {sEntityId})
            Exit Sub
        End If

        Dim itm As ListViewItem
        ' Removes the first row whose packet id matches. Exit For is needed because the loop must
        ' not continue enumerating a collection it has just changed.
        For Each itm In Items
            If itm.Tag.id = sEntityId Then
                Items.Remove(itm)
                Exit For
            End If
        Next
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.Devices_Removed")
        Resume Next
    End Sub

    ''' <summary>
    ''' Merges the new values into every row with the same id and redraws those rows. It does not
    ''' re-sort or raise ItemChanged.
    ''' </summary>
    Public Sub UpdateItem(ByVal xItem As dbPacket)
        On Error GoTo Failed

        Dim ItmTest As ListViewItem
        For Each ItmTest In Items
            If ItmTest.Tag.id = xItem.Id Then
                CType(ItmTest.Tag, dbPacket).Merge(xItem)
                RedrawItem(ItmTest)
            End If
        Next
        Exit Sub
Failed:
        DealError(Err.Description & "  @  PresenceView.UpdateItem")
        Resume Next
    End Sub

    ''' <summary>
    ''' Redraws the matching row. If no row has the id, the entity is treated as new and added.
    ''' </summary>
    Private Sub Devices_Updated(ByVal sEntityId As String, ByVal Entity As dbPacket, ByVal sChanges As String) _
            Handles m_Devices.Updated
        On Error GoTo Failed

        If InvokeRequired Then
            BeginInvoke(New Delegate_ListUpdated(AddressOf Devices_Updated), New Object() {sEntityId, Entity, sChanges})
            Exit Sub
        End If
        Dim Itm As ListViewItem
        For Each Itm In Items
            If Itm.Tag.id = sEntityId Then
                RedrawItem(Itm)
                ' The list is re-sorted only when the change list mentions the group or sort
                ' field. The match is a binary substring test, so since GroupAndSort uppercases
                ' both names, the change names must contain them in upper case.
                If (Len(m_Group) > 0 And InStr(sChanges, m_Group, CompareMethod.Binary) > 0) Or _
                    (Len(m_Sort) > 0 And InStr(sChanges, m_Sort, CompareMethod.Binary) > 0) Then
                    GroupAndSort(m_Group, m_Sort)
                End If
                RaiseEvent ItemChanged(sEntityId, Itm)
                Exit Sub
            End If
        Next
        Devices_Added(sEntityId, Entity)
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.Devices_Updated")
        Resume Next
    End Sub

    Private Delegate Sub Delegate_RingTimer_Tick(ByVal Quarter As Integer)
    ''' <summary>
    ''' Quarter is the timer phase, 0 to 3, and drives flashing icons.
    ''' </summary>
    Private Sub RingTimer_Tick(ByVal Quarter As Integer)
        On Error GoTo Failed

        If InvokeRequired Then
            BeginInvoke(New Delegate_RingTimer_Tick(AddressOf RingTimer_Tick), New Object() {Quarter})
            Exit Sub
        End If

        Dim itm As ListViewItem
        Dim sState As String
        For Each itm In Items
            If Not (itm.Tag Is Nothing) Then
                sState = ""
                sState = CStr(itm.Tag("State"))
                ' A ringing row shows its icon at quarter 0 and the UNKNOWN icon at quarter 2, so
                ' it flashes once per cycle. A held row switches on every quarter. Ringing rows
                ' keep their current icon at quarters 1 and 3.
                If sState = "RINGING" Then
                    Select Case Quarter
                        Case 0
                            sState = "RINGING"
                            itm.ImageIndex = PictureIndex(itm.Tag, sState)
                        Case 2
                            sState = "UNKNOWN"
                            itm.ImageIndex = PictureIndex(itm.Tag, sState)
                    End Select
                ElseIf sState = "HELD" Then
                    Select Case Quarter
                        Case 0, 2
                            sState = "HELD"
                            itm.ImageIndex = PictureIndex(itm.Tag, sState)
                        Case 1, 3
                            sState = "UNKNOWN"
                            itm.ImageIndex = PictureIndex(itm.Tag, sState)
                    End Select
                End If
                ' In operator mode AltState records the state to draw, and DrawItem uses it for
                ' the main icon. A row is repainted only when that changes, or when durations are
                ' shown and LastChange is set, so that the clock advances.
                If m_OperatorMode Then
                    If itm.Tag("AltState") <> sState Then
                        itm.Tag("AltState") = sState
                        Invalidate(itm.Bounds)
                    ElseIf (ShowDuration <> 0 And itm.Tag.HasValue("LastChange")) Then
                        Invalidate(itm.Bounds)
                    End If
                End If
            End If
        Next
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.RingTimer_Tick")
        Resume Next
    End Sub

    ''' <summary>
    ''' Clears all groups so that RedrawItem recreates only the groups still in use.
    ''' </summary>
    Public Sub Redraw()
        On Error GoTo Failed

        If m_NoRedraw Then Exit Sub
        Groups.Clear()

        Dim itm As ListViewItem
        For Each itm In Items
            RedrawItem(itm)
        Next
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.Redraw")
        Resume Next
    End Sub

    ''' <summary>
    ''' Recomputes one row's group, icon, text and subitems from its packet. It does nothing while
    ''' m_NoRedraw is set.
    ''' </summary>
    Private Sub RedrawItem(ByVal itm As ListViewItem)
        On Error GoTo Failed

        Dim xItem As dbPacket = CType(itm.Tag, dbPacket)
        Dim lvg As ListViewGroup = Nothing
        Dim Bold As Boolean = False 'FontStyle
        Dim sGroupName As String = ""
        Dim sGroupKey As String
        Dim bInternalUse As Boolean = False

        If m_NoRedraw Then Exit Sub
        If Len(m_Group) > 0 Then
            ' The group key is the row's value of the grouping field. Rows with a blank value
            ' share the key "zzz". That group is captioned "(No department)" when grouping by
            ' department; for other fields the caption stays empty.
            sGroupName = CStr(xItem.Value(m_Group))
            sGroupKey = sGroupName
            If Len(sGroupName) = 0 Then
                If UCase(m_Group) = "DEPARTMENT" Then
                    sGroupName = QT("(No department)")
                End If
                sGroupKey = "zzz"
            End If
            Select Case UCase(m_Group)
                Case "STATE", "AVAILABILITY", "USERSTATE", "AGENTSTATE", "DNDSTATE", "FORWARDSTATE", "MESSAGESTATE"
                    bInternalUse = True
                Case "DIRECTIONSTATE"
                    bInternalUse = True
                    Select Case sGroupName
                        Case "N"
                            sGroupName = "Internal"
                        Case "O"
                            sGroupName = "Outbound"
                        Case "I"
                            sGroupName = "Inbound"
                    End Select
            End Select

            lvg = Groups.Item(sGroupKey)
            ' Groups are only created while ShowGroups is on. Otherwise lvg stays Nothing and the
            ' row is left ungrouped.
            If lvg Is Nothing And ShowGroups Then
                If bInternalUse Then
                    lvg = New ListViewGroup(sGroupKey, QT(Common.Proper(sGroupName)))
                Else
                    lvg = New ListViewGroup(sGroupKey, sGroupName)
                End If
                Groups.Add(lvg)
            End If
        End If

        itm.ImageIndex = PictureIndex(itm.Tag)
        ' Text is "ShortName  Name", with the second argument of Value used as the default, so
        ' CurrentTel stands in for a missing ShortName.
        itm.Text = xItem.Value("ShortName", xItem.Value("CurrentTel")) & "  " & xItem.Value("Name")

        If View <> View.LargeIcon Then
            ' When the picture field's value changes, LastChange is stamped with the current time.
            ' The "@@@" default means the first draw always stamps it. LargeIcon view skips this.
            If xItem.Value(m_PictureType) <> xItem.Value("LastState", "@@@") Then
                xItem.Value("LastState") = xItem.Value(m_PictureType)
                xItem.Value("LastChange") = Now
            End If

            Dim i As Integer
            For i = 1 To Columns.Count - 1
                ' Each column's Tag names the packet field it shows.
                itm.SubItems(i).Text = xItem(CStr(Columns(i).Tag))
            Next
            ' Outside Tile view the first column shows only the ShortName.
            If View <> View.Tile Then itm.SubItems(0).Text = xItem.Value("ShortName", xItem.Value("CurrentTel"))
        End If
        ' Assigning Nothing when not grouping takes the row out of any group.
        itm.Group = lvg
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.RedrawItem")
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns the image index for a state, building and caching the images on first use. The key
    ''' is "&lt;picture type&gt;:&lt;state&gt;", e.g. "STATE:RINGING", and a blank state uses
    ''' "(blank)". A state passed in overrides the packet's own value; the ring timer uses this.
    ''' </summary>
    Friend Function PictureIndex(ByVal xItem As dbPacket, Optional ByVal sState As String = "") As Integer
        'Find in list - else, add EPI entry
        On Error GoTo Failed

        Dim bmp1 As Bitmap = Nothing
        Dim bmp2 As Bitmap = Nothing
        If Len(sState) = 0 Then sState = xItem.Value(m_PictureType)
        Dim sKey As String = m_PictureType & ":" & IIf(Len(sState) = 0, "(blank)", sState)
        If m_ImageList1.Images.ContainsKey(sKey) Then Return m_ImageList1.Images.IndexOfKey(sKey)

        Dim sType As String
        ' For the STATE picture type the entity type names the images, e.g.
        ' "DEVICE-RINGING16.png". Otherwise the picture type does.
        sType = IIf(m_PictureType = "STATE", m_EntityType, m_PictureType)

        If CustomImages AndAlso Exist(sType & "-" & sState & "16.png") Then _
            bmp1 = CType(Bitmap.FromFile(sType & "-" & sState & "16.png"), Bitmap)

        If CustomImages AndAlso Exist(sType & "-" & sState & "32.png") Then _
            bmp2 = CType(Bitmap.FromFile(sType & "-" & sState & "32.png"), Bitmap)

        ' The fallback order is a custom file, then EntityPicture, then a blank resource. The
        ' large image falls back to the small one.
        If bmp1 Is Nothing Then bmp1 = CType(EntityPicture(sType, sState, 0), Bitmap)
        If bmp2 Is Nothing Then bmp2 = CType(EntityPicture(sType, sState, 32), Bitmap)

        If bmp1 Is Nothing Then bmp1 = CType(Resources.resBlank, Bitmap)
        If bmp2 Is Nothing Then bmp2 = bmp1

        ' The same key goes into both lists in the same order, so the index returned from the
        ' small list also selects the large image.
        m_ImageList1.Images.Add(sKey, bmp1)
        m_ImageList2.Images.Add(sKey, bmp2)
        Return m_ImageList1.Images.IndexOfKey(sKey)
        Exit Function

Failed:
        DealError(Err.Description & " @ PresenceView.PictureIndex")
        Resume Next
    End Function

    ''' <summary>
    ''' Also called directly by Initialize before reloading. An image list is disposed only when it
    ''' is still empty or is tagged CUSTOM.
    ''' </summary>
    Private Sub PresenceView_Disposed() Handles Me.Disposed
        On Error GoTo Failed

        If m_Devices IsNot Nothing Then m_Devices.Dispose()
        m_Devices = Nothing
        If m_ImageList1.Images.Count = 0 _
                    OrElse m_ImageList1.Tag & "" = "CUSTOM" Then
            m_ImageList1.Dispose()
        End If
        If m_ImageList2.Images.Count = 0 _
                    OrElse m_ImageList2.Tag & "" = "CUSTOM" Then
            m_ImageList2.Dispose()
        End If
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.PresenceView_Disposed")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sorts ascending with a comparer bound to the given column.
    ''' </summary>
    Public Overloads Sub Sort(ByVal col As ColumnHeader, ByVal bBlankAtEnd As Boolean)
        On Error GoTo Failed

        ListViewItemSorter = New PresenceComparer(col, bBlankAtEnd)
        Sorting = SortOrder.Ascending
        Sort()
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.Sort")
        Resume Next
    End Sub

    ''' <summary>
    ''' Resolves a field name to a column by comparing it with the column Tags, ignoring case.
    ''' "colShortName" becomes "SHORTNAME", then "TEL". If no column matches, the order is left as
    ''' it is.
    ''' </summary>
    Public Overloads Sub Sort(ByVal sColumn As String, ByVal bBlankAtEnd As Boolean)
        On Error GoTo Failed

        Dim col As ColumnHeader
        If UCase(Strings.Left(sColumn, 3)) = "COL" Then sColumn = Mid(sColumn, 4)
        sColumn = UCase(sColumn)
        If sColumn = "SHORTNAME" Then sColumn = "TEL"
        If sColumn = "CURRENTTEL" Then sColumn = "TEL"
        For Each col In Columns
            If UCase(col.Tag) = sColumn Then
                Sort(col, bBlankAtEnd)
                Exit Sub
            End If
        Next
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.Sort")
        Resume Next
    End Sub

    ''' <summary>
    ''' Orders rows by the packet field named by a column's Tag rather than by the displayed text.
    ''' </summary>
    Private Class PresenceComparer
        Implements System.Collections.IComparer

        Private m_Col As ColumnHeader
        Private m_Sort As String
        Private m_BlankAtEnd As Boolean
        Private m_Date As Boolean

        Public Sub New(ByVal col As ColumnHeader, ByVal bBlankAtEnd As Boolean)
            On Error GoTo Failed

            m_Col = col
            m_BlankAtEnd = bBlankAtEnd
            m_Sort = CStr(m_Col.Tag)
            ' The TEL column sorts by the SHORTNAME field.
            If UCase(m_Sort) = "TEL" Then m_Sort = "SHORTNAME"
            ' Columns whose Tag starts with LAST, such as LastChange, are compared as dates.
            m_Date = (UCase(Strings.Left(CStr(col.Tag), 4)) = "LAST")
            Exit Sub

Failed:
            DealError(Err.Description & "  @  PresenceComparer.New")
            Resume Next
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            On Error GoTo Failed

            If m_Col.Index = -1 Then Return 0
            Dim Xitm As ListViewItem = CType(x, ListViewItem)
            Dim Yitm As ListViewItem = CType(y, ListViewItem)
            If m_Col Is Nothing Then Return 0
            ' Dates compare in reverse, so the newest come first. A missing date counts as now and
            ' sorts to the front.
            If m_Date Then
                Dim Xdate As Date = CDate(CType(Xitm.Tag, dbPacket).Value(m_Sort, Now))
                Dim Ydate As Date = CDate(CType(Yitm.Tag, dbPacket).Value(m_Sort, Now))
                Return Date.Compare(Ydate, Xdate)
            End If

            Dim xValue As String = CStr(CType(Xitm.Tag, dbPacket).Value(m_Sort, ""))
            Dim yValue As String = CStr(CType(Yitm.Tag, dbPacket).Value(m_Sort, ""))
            ' When blanks go last, an empty value is replaced by "ZZZZZZZ" so that it sorts after
            ' most text. GroupAndSort uses this when sorting by the group field.
            If m_BlankAtEnd Then
                If Len(xValue) = 0 Then xValue = "ZZZZZZZ"
                If Len(yValue) = 0 Then yValue = "ZZZZZZZ"
            End If
            Return String.Compare(xValue, yValue)
            Exit Function

Failed:
            DealError(Err.Description & "  @  PresenceComparer.Compare")
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Applies the current translation's layout direction and translates each column header in
    ''' place.
    ''' </summary>
    Public Sub Translate()
        On Error GoTo Failed

        RightToLeft = gTranslate.RightToLeft
        RightToLeftLayout = CType(gTranslate.RightToLeft, Boolean)
        Dim i As Integer
        For i = 0 To Columns.Count - 1
            Columns(i).Text = gTranslate.Translate(Columns(i).Text)
        Next
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.Translate")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sets up the context menu for one peer from its state and the local device state. Each item's
    ''' Tag is the action code that tsAction_Click dispatches on.
    ''' </summary>
    Private Sub RedrawActions(ByVal sLocalState As String, ByVal xOther As dbPacket)
        On Error GoTo Failed

        Dim sName As String = CStr(xOther.Value("ShortName"))
        Dim sState As String = CStr(xOther.Value("State"))

        mnuMakeCall.Enabled = True
        mnuVM.Enabled = False

        m_ActionTel = CStr(xOther.Value("CurrentTel", xOther.Value("ShortName")))

        ' The first case that matches wins. A ringing peer offers Pickup, subject to policy. A
        ' ringing local device offers Deflect. A held or off-hook local device offers Consult plus
        ' Transfer, and voicemail when the device has that capability. Otherwise Make call.
        If sState = "RINGING" Then
            mnuMakeCall.Text = UCClientUi.Translate("Pickup")
            mnuMakeCall.Tag = "Pickup"
            mnuTransfer.Enabled = False
            If gSession IsNot Nothing Then mnuMakeCall.Enabled = gSession.HasPolicy("Pickup")
        ElseIf sLocalState = "RINGING" Then
            mnuMakeCall.Text = UCClientUi.Translate("Deflect")
            mnuMakeCall.Tag = "Deflect"
            mnuTransfer.Enabled = False
        ElseIf sLocalState = "HELD" Or sLocalState = "OFFHOOK" Then
            mnuMakeCall.Text = trConsult
            mnuMakeCall.Tag = "Consult"
            mnuTransfer.Enabled = True
            If m_Caps IsNot Nothing Then mnuVM.Enabled = IsTrue(CStr(m_Caps.Value("VoiceMail")))
        Else
            mnuMakeCall.Text = UCClientUi.Translate("Make call")
            mnuMakeCall.Tag = "MakeCall"
            mnuTransfer.Enabled = False
        End If

        mnuTransfer.Tag = "Transfer"
        mnuSendMsg.Tag = "SendMsg"
        If gSession IsNot Nothing Then
            mnuMakeCall.Visible = gSession.HasPolicy("Control")
            mnuTransfer.Visible = gSession.HasPolicy("Control")
            mnuSendMsg.Visible = gSession.HasPolicy("Messaging") And ExtendedSupport And gSession.User IsNot Nothing
            ' History stays visible only if it was already enabled and the policy, extended
            ' support and a session user all allow it.
            mnuHistory.Visible = mnuHistory.Enabled And gSession.HasPolicy("OtherHistory") And ExtendedSupport And gSession.User IsNot Nothing
        End If
        mnuSendSms.Tag = "SendSms"
        mnuHistory.Tag = "History"

        ToolStripSeparator2.Visible = Not m_FirstParty

        tsForward.Tag = "FORWARD"
        tsDND.Tag = "DND"

        ' An active forward (non-empty and not OFF) or DND hides the set items and shows one
        ' cancel item tagged FORWARDCANCEL or DNDCANCEL. First-party devices hide all of these.
        If (Len(xOther.Value("ForwardState")) > 0) And UCase(xOther.Value("ForwardState")) <> "OFF" Then
            tsForward.Visible = False
            tsDND.Visible = False
            tsForwardCancel.Visible = Not m_FirstParty
            tsForwardCancel.Text = QT("&Cancel Forward", True)
            tsForwardCancel.Tag = "FORWARDCANCEL"
        ElseIf IsTrue(CStr(xOther.Value("DNDState", "OFF"))) Then
            tsForward.Visible = False
            tsDND.Visible = False
            tsForwardCancel.Visible = Not m_FirstParty
            tsForwardCancel.Text = QT("&Cancel Do Not Disturb", True)
            tsForwardCancel.Tag = "DNDCANCEL"
        Else
            tsForward.Visible = Not m_FirstParty
            tsDND.Visible = Not m_FirstParty
            tsForwardCancel.Visible = False
        End If

        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.RedrawActions")
        Resume Next
    End Sub

    ''' <summary>
    ''' Dispatches a menu click by the sender's Tag, uppercased, against the packet stored on the
    ''' context menu. Call actions dial that packet's ShortName.
    ''' </summary>
    Private Sub tsAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                    Handles mnuMakeCall.Click, mnuTransfer.Click, mnuHistory.Click, mnuSendMsg.Click, mnuSendSms.Click, _
                            tsProfile.Click, tsForward.Click, tsDND.Click, tsForwardCancel.Click, mnuVM.Click
        On Error GoTo Failed

        Dim sTel As String
        Dim xResult As dbResult
        Dim xValues As New dbPacket
        Dim xOther As dbPacket = CType(mnuContext.Tag, dbPacket)
        If xOther Is Nothing Then Exit Sub
        If m_DeviceT Is Nothing Then Exit Sub

        sTel = CStr(xOther.Value("ShortName"))
        Select Case UCase(sender.tag)
            Case "MAKECALL"
                m_DeviceT.MakeCall(sTel)
            Case "PICKUP"
                m_DeviceT.Pickup(sTel)
            Case "DEFLECT"
                m_DeviceT.Deflect("*", sTel)
            Case "CONSULT"
                m_DeviceT.SetupTransfer("*", sTel)
            Case "TRANSFER"
                m_DeviceT.TransferBlind("*", sTel)
            Case "VM"
                m_DeviceT.TransferVM("*", sTel)
            Case "HISTORY"
                Dim sId As String = xOther.Value("Id")
                ' The history filter field depends on the row's stamped Type. For DEVUC ids the
                ' text after "User:" or "Device:" is taken. Appending the marker guarantees a
                ' match. For "x;User:42" the marker is at 3, +5 gives 8, and the result is "42".
                ' An id without the marker yields empty. Unknown types raise nothing.
                Select Case UCase(xOther.Value("Type"))
                    Case "DEVICE"
                        xOther.Value("Filter\DeviceId") = sId
                    Case "USER"
                        xOther.Value("Filter\UserId") = sId
                    Case "DEVUC.USER"
                        xOther.Value("Filter\UserId") = Mid(sId, InStr(sId & "User:", "User:", CompareMethod.Text) + 5)
                    Case "DEVUC.DEVICE"
                        xOther.Value("Filter\DeviceId") = Mid(sId, InStr(sId & "Device:", "Device:", CompareMethod.Text) + 7)
                    Case Else
                        Exit Sub
                End Select
                RaiseEvent DoAction("OtherHistory(,Name=" & xOther.Value("Name") & ")", xOther)
            Case "SENDMSG"
                If xOther Is Nothing Then Exit Sub
                ' A federation domain is appended with "@". An offline user with a CurrentTel is
                ' messaged there; otherwise at the ShortName.
                Dim sDomain As String = CStr(xOther.Value("Federation\Domain"))
                If Len(sDomain) > 0 Then sDomain = "@" & sDomain
                If UCase(xOther.Value("UserState")) = "OFFLINE" And Len(xOther.Value("CurrentTel")) > 0 Then
                    RaiseEvent DoAction("Message(,Destination=" & xOther("CurrentTel") & sDomain & ")", xOther)
                Else
                    RaiseEvent DoAction("Message(,Destination=" & xOther("ShortName") & sDomain & ")", xOther)
                End If
            Case "SENDSMS"
                If xOther Is Nothing Then Exit Sub
                ' SMS goes to the Mobile field, and no packet is passed with the event.
                RaiseEvent DoAction("Message(,Destination=" & xOther.Value("Mobile") & ")", Nothing)
            Case "PROFILE"
                Dim oConfigure As Object = Nothing
                xResult = oConfigure.AttemptConfigure(xOther)
                If xResult.Success Then
                    xValues.Value("Availability") = xResult.Value("Availability")
                    xValues.Value("AbsenceText") = xResult.Value("AbsenceText")
                    gSession.dbSet("USER", New dbFilter("Id", xOther.Value("Id")), xValues)
                End If
            ' The DND, forward-cancel and DND-cancel items each send a DEVICE Feature command with
            ' Id, Feature and State. Setting a forward is done in tsForwardDest_LostFocus.
            Case "DND"
                xValues.Value("Id") = xOther.Value("Id")
                xValues.Value("Feature") = "DND"
                xValues.Value("State") = "ON"
                gSession.dbCommand("DEVICE", "Feature", xValues)
            Case "FORWARDCANCEL"
                xValues.Value("Id") = xOther.Value("Id")
                xValues.Value("Feature") = "FORWARD"
                xValues.Value("State") = "OFF"
                gSession.dbCommand("DEVICE", "Feature", xValues)
            Case "DNDCANCEL"
                xValues.Value("Id") = xOther.Value("Id")
                xValues.Value("Feature") = "DND"
                xValues.Value("State") = "OFF"
                gSession.dbCommand("DEVICE", "Feature", xValues)
        End Select

        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.tsAction_Click")
        Resume Next
    End Sub

    Private Sub PresenceView_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewItemEventArgs) Handles Me.DrawItem
        On Error GoTo Failed

        Dim drbBack As Brush = New SolidBrush(BackColor)
        Dim drbFore As Brush = New SolidBrush(ForeColor)
        Dim drbDark As Brush = Brushes.DarkGray  'SecondLine
        Dim fntX As Font
        Dim bmp As Image
        Dim bmp2 As Image
        Dim rngX As Rectangle
        Dim sText As String = ""
        bmp2 = CType(Resources.resBlank.Clone, Image)

        ' A row without a packet falls back to default drawing.
        If e.Item Is Nothing Or e.Item.Tag Is Nothing Then
            e.DrawDefault = True
            Exit Sub
        End If

        If e.Item.Selected Then
            drbBack.Dispose()
            drbFore.Dispose()
            drbBack = New SolidBrush(SystemColors.Highlight)
            drbFore = New SolidBrush(SystemColors.HighlightText)
            drbDark = Brushes.LightGray
            e.Graphics.FillRectangle(drbBack, e.Bounds)
        Else
            drbBack.Dispose()
            drbBack = New SolidBrush(Color.FromArgb(&HFFEDF2F9))
            e.Graphics.DrawImage(My.Resources.PresenceOps, e.Bounds)
            e.Graphics.DrawRectangle(Pens.LightBlue, e.Bounds)
        End If

        Dim xItem As dbPacket = CType(e.Item.Tag, dbPacket)
        Dim sState As String = xItem.Value("State")
        If Len(sState) = 0 Then sState = "OFFLINE"
        ' The name is bold unless UserState is OFFLINE, which is also the default when the field
        ' is missing.
        fntX = IIf(UCase(xItem.Value("UserState", "OFFLINE")) = "OFFLINE", m_Font1, m_Font1B)
        ' The main icon follows AltState as set by the ring timer, falling back to State, then
        ' OFFLINE.
        bmp = EntityPicture(m_EntityType, xItem.Value("AltState", sState), 0)
        Dim iXDiff As Integer = e.Item.Bounds.X
        Dim iYDiff As Integer = e.Item.Bounds.Y

        Dim iWidth As Integer = CInt(e.Graphics.MeasureString(xItem.Value("ShortName"), _
                                fntX, e.Item.Bounds.Width - iXDiff - 20).Width + 5)
        ' m_NameOffset grows to the widest ShortName seen plus 5 pixels, so Names line up across
        ' tiles. It only shrinks when the font changes.
        If iWidth > m_NameOffset Then m_NameOffset = iWidth

        ' In FitText mode the tile widens to fit Name plus the offset plus 49 pixels. It never
        ' narrows here.
        If SizeMode = TileSizeMode.FitText Then
            iWidth = CInt(e.Graphics.MeasureString(xItem.Value("Name"), fntX, 1000).Width + m_NameOffset + 49)
            If iWidth > TileSize.Width Then
                TileSize = New Size(iWidth, TileSize.Height)
                ForceResize()
            End If
        End If


        bmp2.Dispose()
        ' The status line takes the first that applies: an active call direction, an active
        ' forward, DND, or the availability profile. A SecondLine field then overrides both the
        ' icon and the text.
        If Len(xItem.Value("DirectionState")) > 0 Then
            bmp2 = EntityPicture("Direction", xItem.Value("DirectionState"), 0)
            sText = xItem.Value("ContactState")
        ElseIf (Len(xItem.Value("ForwardState")) > 0) And UCase(xItem.Value("ForwardState")) <> "OFF" Then
            bmp2 = EntityPicture("Forward", xItem.Value("ForwardState"), 0)
            sText = QT("Forward") & ": " & QT(xItem.Value("ForwardState"))
        ElseIf IsTrue(CStr(xItem.Value("DndState"))) Then
            bmp2 = EntityPicture("Dnd", xItem.Value("DndState"), 0)
            sText = xItem.Value("ContactState", xItem.Value("AbsenceText"))
        Else
            bmp2 = EntityPicture("Profile", CStr(xItem.Value("Availability")), 0)
            sText = xItem.Value("ContactState", xItem.Value("AbsenceText"))
        End If

        If xItem.HasValue("SecondLine") Then
            If bmp2 IsNot Nothing Then bmp2.Dispose()
            bmp2 = Resources.GetPicture(CStr(xItem.Value("SecondPicture")))
            If bmp2 Is Nothing Then bmp2 = CType(Resources.resBlank.Clone, Image)
            sText = CStr(xItem.Value("SecondLine"))
        End If

        'Main picture
        Dim iDiff As Integer = CInt(Math.Max((FontHeight - 16) / 2, 0))
        e.Graphics.DrawImage(bmp, iXDiff + 1, CInt(iYDiff + iDiff + 1), bmp.Width, bmp.Height)
        e.Graphics.DrawString(xItem.Value("ShortName"), fntX, drbFore, New Rectangle( _
                iXDiff + 21, iYDiff + 3, TileSize.Width - 23, m_SecondOffset - 3))
        ' Name is drawn only when the tile is at least 80 pixels wide.
        If TileSize.Width >= 80 Then
            e.Graphics.DrawString(xItem.Value("Name"), fntX, drbFore, New Rectangle(iXDiff + 21 + m_NameOffset, _
                    iYDiff + 3, TileSize.Width - 23 - m_NameOffset, m_SecondOffset - 3))
        End If
        e.Graphics.DrawString(sText, m_Font2, drbFore, New Rectangle(iXDiff + 22, iYDiff + m_SecondOffset, _
                    TileSize.Width - 30, TileSize.Height - m_SecondOffset - 5))
        e.Graphics.DrawImage(bmp2, iXDiff + 4, iYDiff + m_SecondOffset + iDiff, 16, 16)

        If IsTrue(CStr(xItem.Value("MessageState"))) Then
            e.Graphics.DrawImage(My.Resources.MailOn, e.Item.Bounds.Right - 18, _
                iYDiff + iDiff + 1, 16, 16)
            ' A numeric MessageState above zero is drawn as a count on a red ellipse at the right
            ' edge, over the mail icon.
            If Val(xItem.Value("MessageState")) > 0 Then
                iWidth = CInt(e.Graphics.MeasureString(xItem.Value("MessageState"), m_Font2, 1000).Width)
                e.Graphics.FillEllipse(Brushes.Red, _
                    New Rectangle(e.Item.Bounds.Right - iWidth, iYDiff + iDiff, iWidth, 14))
                e.Graphics.DrawString(xItem.Value("MessageState"), m_Font2, Brushes.White, _
                    New Rectangle(e.Item.Bounds.Right - iWidth, iYDiff + iDiff, iWidth, 16))
            End If
        End If

        If ShowDuration > 0 And xItem.HasValue("LastChange") Then
            sText = ""
            ' Idle states drop LastChange, so no clock is drawn and the timer stops repainting the
            ' tile for it.
            If sState = "ONHOOK" Or sState = "ONLINE" Or sState = "OFFLINE" Or sState = "UNKNOWN" Or Len(sState) = 0 Then
                xItem.Remove("LastChange")
            ElseIf ShowDuration = 2 Then
                iWidth = CInt(DateDiff(DateInterval.Second, _
                                CDate(xItem.Value("LastChange", Now)), Now))
                ' With ShowDuration 2, elapsed seconds become m:ss: 125 seconds gives Int(125/60)
                ' = 2 and 125 Mod 60 = 5, padded to "05", so "2:05".
                sText = Int(iWidth / 60) & ":" & Strings.Right("00" & Int(iWidth Mod 60), 2)
            End If
            If Len(sText) > 0 Then
                iWidth = CInt(e.Graphics.MeasureString(sText, m_Font2, 1000).Width + 2)
                rngX = New Rectangle(iXDiff + TileSize.Width - iWidth - 6, iYDiff + m_SecondOffset, iWidth, TileSize.Height - m_SecondOffset - 5)
                e.Graphics.FillRectangle(drbBack, rngX)
                e.Graphics.DrawString(sText, m_Font2, drbFore, rngX)
            End If
        End If

        drbBack.Dispose()
        drbFore.Dispose()
        bmp.Dispose()
        bmp2.Dispose()
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.DrawItem")
        Resume Next
    End Sub

    ''' <summary>
    ''' Rebuilds the three fonts and the tile geometry from the new font.
    ''' </summary>
    Private Sub PresenceView_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FontChanged
        On Error GoTo Failed

        m_Font1 = New Font(Font, FontStyle.Regular)
        m_Font1B = New Font(Font, FontStyle.Bold)
        m_Font2 = New Font(Font.FontFamily, Font.Size - 1.0)

        ' Two text lines plus padding, e.g. FontHeight 13 gives (13+2)*2+2 = 32 and a second-line
        ' offset of 17.
        TileHeight = (FontHeight + 2) * 2 + 2
        m_SecondOffset = FontHeight + 4
        m_NameOffset = 25
        TileSize = New Size(InitialWidth, TileHeight)
        ResizeTileWidth()
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.MouseUp")
        Resume Next
    End Sub

    Private Sub PresenceView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        On Error GoTo Failed

        If m_Device Is Nothing Then Exit Sub

        ' Right click with actions enabled shows the menu for the first selected row, configured
        ' against the local device's current state.
        If ShowActions And e.Button = Windows.Forms.MouseButtons.Right Then
            If SelectedItems.Count = 0 Then Exit Sub
            mnuContext.Tag = SelectedItems(0).Tag
            Dim rpt As Rectangle = GetItemRect(SelectedItems(0).Index)
            RedrawActions(CType(m_Device, Interfaces.IDevice).State, CType(SelectedItems(0).Tag, dbPacket))
            mnuContext.Show(Me, New Point(e.X, e.Y - 14), ToolStripDropDownDirection.Right)
        End If
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.MouseUp")
        Resume Next
    End Sub

    Private Sub PresenceView_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error GoTo Failed

        ResizeTileWidth()
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.PresenceView_Resize")
        Resume Next
    End Sub



    ''' <summary>
    ''' Keeps the context menu's Tag on the first selected packet. The menu actions and the forward
    ''' destination act on that packet.
    ''' </summary>
    Private Sub PresenceView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedIndexChanged
        On Error GoTo Failed

        If SelectedItems.Count Then
            mnuContext.Tag = SelectedItems(0).Tag
        Else
            mnuContext.Tag = Nothing
        End If
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.SelectedIndexChanged")
        Resume Next
    End Sub

    Private Sub m_Device_DeviceEvent(ByVal Packet As dbPacket) Handles m_Device.DeviceEvent
        On Error GoTo Failed

        ' On READY the view reloads through Reinitialize, which posts to the UI thread. NOTREADY
        ' changes nothing.
        Select Case UCase(Packet.Value("Event"))
            Case "READY"
                Reinitialize()
            Case "NOTREADY"
        End Select

        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.m_Device_DeviceEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Clears the placeholder and restores normal styling when the forward destination box is
    ''' entered.
    ''' </summary>
    Private Sub tsForwardDest_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsForwardDest.Enter, tsForwardDest.GotFocus
        On Error GoTo Failed

        tsForwardDest.Text = ""
        tsForwardDest.Font = New Font(tsForwardDest.Font, FontStyle.Regular)
        tsForwardDest.ForeColor = Color.Black
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.tsForwardDest_Enter")
        Resume Next
    End Sub
    Private Sub tsForwardDest_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tsForwardDest.KeyPress
        On Error GoTo Failed

        ' Enter and Esc both run the commit path in tsForwardDest_LostFocus.
        If CStr(e.KeyChar) = vbCr Or e.KeyChar = Chr(27) Then
            tsForwardDest_LostFocus(Nothing, Nothing)
        End If
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.tsForwardDest_KeyPress")
        Resume Next
    End Sub

    Private Sub tsForwardDest_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsForwardDest.LostFocus
        On Error GoTo Failed

        ' The placeholder text means nothing was typed, so nothing is sent.
        If tsForwardDest.Text = QT("(Enter destination)") Then Exit Sub
        tsForwardDest.Text = Trim(tsForwardDest.Text)
        If Len(tsForwardDest.Text) > 0 Then
            Dim xValues As New dbPacket
            Dim xOther As dbPacket = CType(mnuContext.Tag, dbPacket)
            If xOther Is Nothing Then Exit Sub
            ' Sends a FORWARD Feature command whose State is the trimmed destination.
            xValues.Value("Id") = xOther.Value("Id")
            xValues.Value("Feature") = "FORWARD"
            xValues.Value("State") = tsForwardDest.Text
            gSession.dbCommand("DEVICE", "Feature", xValues)
        End If
        ' Restores the grey italic placeholder and closes the menu.
        tsForwardDest.Text = QT("(Enter destination)")
        tsForwardDest.Font = New Font(tsForwardDest.Font, FontStyle.Italic)
        tsForwardDest.ForeColor = Color.Gray
        mnuContext.Hide()

        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.tsForward_LostFocus")
        Resume Next
    End Sub

#Region "Peer processing"

    ''' <summary>
    ''' X offset of Name after ShortName in owner-drawn tiles. DrawItem grows it and the font-change
    ''' handler resets it.
    ''' </summary>
    Private m_NameOffset As Integer = 25

    ''' <summary>
    ''' Reads the actual tile width. Writing stores the preferred width that Manual mode divides the
    ''' client width by.
    ''' </summary>
    Public Property TileWidth() As Integer
        Get
            TileWidth = TileSize.Width
        End Get
        Set(ByVal Value As Integer)
            m_TileWidth = Value
            If AutoWidth Or SizeMode = TileSizeMode.FitAll Then ResizeTileWidth()
        End Set
    End Property

    Public Sub ResizeTileWidth()
        On Error GoTo Failed

        'TileWidth is number of items per row
        'AND is rounding up to max width for each
        'Also left padding set to TileHeight -6
        'Use iceildiv to put tile gaps at end of row rather than every item.
        '(So bottom row looks like top row)
        'A*I - (A*B*I-1) ... ie current minus total gaps...
        '... All rearranged to avoid integer overflows
        Dim iTileW As Integer
        Dim dTileW As Double
        ' Static guard: setting TileSize and ForceResize raise Resize, which calls back into this
        ' method.
        Static bReEnter As Boolean = False
        If bReEnter Then Exit Sub
        bReEnter = True
        If SizeMode = TileSizeMode.FitAll Then
            'Yes, this is one dimensional variable abuse - but saves integer overflow which FitAll requires
            If Items.Count = 0 Then
                dTileW = TileSize.Width
            Else
                If Len(m_Group) > 0 Then
                    iTileW = Math.Max(ClientSize.Height - (Groups.Count * (40)), TileHeight)
                    ' FitAll works out how many columns are needed. Without groups, rows per
                    ' column = Int(height / TileHeight) and columns = Int(count / rows + 0.8).
                    ' With groups, 40 pixels per group come off the height and the count is scaled
                    ' by 1.4.
                    dTileW = Int(Items.Count * 1.4 / Int(iTileW / TileHeight) + 0.8)
                Else
                    dTileW = Int(Items.Count / Int(ClientSize.Height / TileHeight) + 0.8)
                End If
                ' The width is shared among the columns less gaps. For 50 items, client height
                ' 380, TileHeight 38 and width 800: rows 10, columns Int(5.8) = 5, width
                ' Int(790/5) - 5 - 1 = 152, floored at 70.
                dTileW = Int((Width - dTileW - dTileW) / dTileW) - dTileW - 1
                dTileW = Math.Max(70, dTileW)
            End If
        ElseIf SizeMode = TileSizeMode.FitText Then
            dTileW = TileSize.Width
            dTileW = Math.Max(dTileW, 140)
        Else
            ' Manual mode rounds to a whole number of tiles per row and spreads the width evenly.
            ' At 700 pixels and a preferred 160: Int(4.375 + 0.5) = 4 tiles, 700/4 = 175, floored
            ' at 140.
            dTileW = Int((ClientSize.Width / m_TileWidth) + 0.5)
            dTileW = Int((ClientSize.Width - 0) / dTileW)
            dTileW = Math.Max(dTileW, 140)
        End If
        ' TileSize is only reassigned on a real change, which limits the resize events.
        If dTileW <> TileSize.Width Or TileHeight <> TileSize.Height Then  'This line may trigger a resize event
            TileSize = New Size(CInt(dTileW), TileHeight)
            ForceResize()
        End If
        bReEnter = False
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.ResizeTileWidth")
        Resume Next
    End Sub

    Private Sub ForceResize()
        'Bug - not drawing when initial resize to TILE
        'So force resize event first
        On Error GoTo Failed

        ' The net width is unchanged; the two steps only raise the resize events.
        Width -= 1
        Width += 1
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.ForceResize")
        Resume Next
    End Sub

    Public Delegate Sub Delegate_AddPeer(ByVal sId As String)
    ''' <summary>
    ''' Splits a comma list and adds each id. It marshals with Invoke, which waits for the UI
    ''' thread, and reuses the one-string delegate of AddPeer.
    ''' </summary>
    Public Sub AddPeers(ByVal sPeerIds As String)
        On Error GoTo Failed

        If InvokeRequired Then
            Invoke(New Delegate_AddPeer(AddressOf AddPeers), New Object() {sPeerIds})
            Exit Sub
        End If
        If Len(sPeerIds) = 0 Then Exit Sub
        Dim sId As String
        For Each sId In sPeerIds.Split(",")
            AddPeer(sId)
        Next
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.AddPeers")
        Resume Next
    End Sub

    ''' <summary>
    ''' Adds one peer by id and subscribes to its updates. The id is recorded before the Hide check,
    ''' so a hidden peer is not retried until the id list is cleared.
    ''' </summary>
    Public Sub AddPeer(ByVal sId As String)    'When not part of audii...
        On Error GoTo Failed

        If InvokeRequired Then
            Invoke(New Delegate_AddPeer(AddressOf AddPeer), New Object() {sId})
            Exit Sub
        End If
        ' Wrapping in commas matches whole ids only: ",101,102," contains ",102," but not ",10,".
        If InStr("," & m_CustomIds, "," & sId & ",") > 0 Then Exit Sub
        m_CustomIds &= sId & ","
        Dim dgv As New DataGridViewRow
        If Len(sId) = 0 Then Exit Sub

        Dim _Peer As New Peer(m_Device, sId, True)
        If IsTrue(CStr(_Peer.Value("Hide"))) Then Exit Sub
        ' The initial state goes through the update path with change "*". Since the id has no row
        ' yet, that update adds it.
        Peer_Updated(sId, _Peer, "*")
        AddHandler _Peer.Updated, AddressOf Peer_Updated
        AddHandler _Peer.Removed, AddressOf Peer_Removed
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.AddPeer")
        Resume Next
    End Sub

    Public Sub AddPeer(ByVal _Peer As Peer)
        On Error GoTo Failed

        ' Only valid peers are added, by id, which builds a fresh Peer and subscription.
        If _Peer.Valid Then AddPeer(_Peer.Id)
        Exit Sub

Failed:
        DealError(Err.Description & "  @  PresenceView.AddPeer2")
        Resume Next
    End Sub

#End Region

    Private Sub Peer_Removed(ByVal sEntityId As String)
        On Error GoTo Failed

        Devices_Removed(sEntityId)
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.Peer_Removed")
        Resume Next
    End Sub

    Private Sub Peer_Updated(ByVal sEntityId As String, ByVal Packet As dbPacket, ByVal sChanges As String)
        On Error GoTo Failed

        Devices_Updated(sEntityId, Packet, sChanges)
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.Peer_Updated")
        Resume Next
    End Sub

    ''' <summary>
    ''' Stores the group and sort fields, uppercased and stripped of "COL". If they are equal,
    ''' sorting falls back to TEL.
    ''' </summary>
    Public Sub GroupAndSort(ByVal sGroupBy As String, ByVal sSortBy As String)
        On Error GoTo Failed

        Dim sNewGroup As String = ",,,"
        Dim sNewSort As String = ",,,"

        m_Group = UCase(sGroupBy)
        m_Sort = UCase(sSortBy)
        If UCase(Strings.Left(m_Sort, 3)) = "COL" Then m_Sort = Mid(m_Sort, 4)
        If UCase(Strings.Left(m_Group, 3)) = "COL" Then m_Group = Mid(m_Group, 4)
        If m_Group = m_Sort Then
            m_Sort = "TEL"
        End If
        ' Sorts by the sort field, then by the group field with blanks last. Both resolve through
        ' the column Tags. Redraw then rebuilds the groups and text.
        Sort(m_Sort, False)
        If Len(m_Group) > 0 Then Sort(m_Group, True)
        Redraw()
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.GroupAndSort")
        Resume Next
    End Sub

    Public Sub ChangeView(ByVal iView As View)
        On Error GoTo Failed

        View = iView
        ' Owner drawing is on only for the Tile view in operator mode, and double buffering is
        ' switched with it.
        OwnerDraw = ((iView = View.Tile) And m_OperatorMode)
        DoubleBuffered = OwnerDraw
        Redraw()
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.ChangeView")
        Resume Next
    End Sub

    Public Sub ChangePicture(ByVal sPictureType As String)
        On Error GoTo Failed

        ' The comparison is case-sensitive here, so only "OPERATOR" or "ALL" in upper case
        ' switches operator mode on. New picture types get new cache entries because the image
        ' keys carry the type.
        m_PictureType = sPictureType
        m_OperatorMode = (m_PictureType = "OPERATOR" Or m_PictureType = "ALL")
        OwnerDraw = ((View = View.Tile) And m_OperatorMode)
        DoubleBuffered = OwnerDraw
        Redraw()
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.ChangePicture")
        Resume Next
    End Sub

    ''' <summary>
    ''' Filters rows by substring of the row text, ignoring case. Narrowing removes rows from the
    ''' current list: going from "an" to "ann" only drops rows. Widening rebuilds everything first:
    ''' going from "ann" to "an" clears the search so Devices_Added accepts rows again. An empty
    ''' string matches every row.
    ''' </summary>
    Public Sub TextFilter(ByVal sText As String)
        On Error GoTo Failed

        If m_SearchText = sText Then Exit Sub
        If InStr(sText, m_SearchText, CompareMethod.Text) = 0 Then
            'Search has become wider - need to recreate entire list
            m_SearchText = ""
            RebuildRows()
        End If
        m_SearchText = sText
        Dim Item As ListViewItem
        For Each Item In Items
            If InStr(Item.Text, sText, CompareMethod.Text) = 0 Then
                Item.Remove()
            End If
        Next
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.TextFilter")
        Resume Next
    End Sub

    ''' <summary>
    ''' Reloads all rows from the current source without querying again. CUSTOM uses saved ids,
    ''' first-party views use device peers, and others use the existing entity collection. Drawing
    ''' is suspended until the final GroupAndSort.
    ''' </summary>
    Public Sub RebuildRows()
        On Error GoTo Failed

        Items.Clear()
        m_NoRedraw = True
        SuspendLayout()
        If UCase(m_EntityType) = "CUSTOM" Then
            Dim sData As String = m_CustomIds
            m_CustomIds = ""
            Dim sId As String
            For Each sId In sData.Split(",")
                If Len(sId) Then AddPeer(sId)
            Next
        ElseIf (m_FirstParty Or InStr(Command(), "Demo1", vbTextCompare)) Then
            Dim Peers As dbPacket = m_Device.GetPeers(New dbFilter("PeerType", m_EntityType))
            m_CustomIds = ""

            Dim _Packet As dbPacket
            For Each _Packet In Peers.SubPackets
                AddPeer(_Packet.Id)
            Next
        ElseIf Not m_Devices Is Nothing Then
            Dim _Packet As dbPacket
            For Each _Packet In m_Devices
                Devices_Added(_Packet.Id, _Packet)
            Next
        End If
        m_NoRedraw = False
        ResumeLayout()
        GroupAndSort(m_Group, m_Sort)
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.TextFilter")
        Resume Next
    End Sub

    ''' <summary>
    ''' A call dragged over a peer targets that peer (calls dial its ShortName); a drop is allowed
    ''' only there.
    ''' </summary>
    Private Sub PresenceView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        On Error GoTo Failed

        ' Recomputed on every DragOver, so a drop dials the row last hovered. The drop is allowed
        ' only when the data is a dbPacket.
        m_DragTarget = ""
        Dim pt As Point = Me.PointToClient(New Point(e.X, e.Y))
        Dim itm As ListViewItem = Me.GetItemAt(pt.X, pt.Y)
        If Not itm Is Nothing AndAlso Not itm.Tag Is Nothing Then m_DragTarget = CType(itm.Tag, dbPacket).Value("ShortName", "")
        e.Effect = IIf(Len(m_DragTarget) > 0 And e.Data.GetDataPresent(GetType(dbPacket)), DragDropEffects.Move, DragDropEffects.None)
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.DragOver")
        Resume Next
    End Sub

    Private Sub PresenceView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        On Error GoTo Failed

        ' Clears any target left over from an earlier drag.
        m_DragTarget = ""
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.DragEnter")
        Resume Next
    End Sub

    Private Sub PresenceView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        On Error GoTo Failed

        ' The dropped packet's Id names the call. A ringing call is deflected and a connected or
        ' held call is blind-transferred to the drag target. Other states do nothing.
        If e.Data.GetDataPresent(GetType(dbPacket)) Then
            Dim xData As dbPacket = CType(e.Data.GetData(GetType(dbPacket)), dbPacket)
            If xData IsNot Nothing AndAlso Len(xData.Id) > 0 Then
                Select Case xData.Value("State")
                    Case "RINGING"
                        m_DeviceT.Deflect(xData.Id, m_DragTarget)
                    Case "CONNECTED"
                        m_DeviceT.TransferBlind(xData.Id, m_DragTarget)
                    Case "HELD", "HELDXFER"
                        m_DeviceT.TransferBlind(xData.Id, m_DragTarget)
                End Select
            End If
        End If
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.DragDrop")
        Resume Next
    End Sub

    Public Function GetSuggestionText(ByVal sStart As String) As String
        On Error GoTo Failed

        ' Returns the first selected row's Name, or "" when nothing valid is selected.
        If SelectedItems.Count = 0 Then Return ""
        Dim xItem As dbPacket = CType(SelectedItems(0).Tag, dbPacket)
        If xItem Is Nothing OrElse Not xItem.Valid Then Return ""
        Return CStr(xItem.Value("Name"))
        Exit Function

Failed:
        DealError(Err.Description & " @ PresenceView.GetSuggestionText")
        Resume Next
    End Function

    Public Function GetSuggestionPeer() As dbPacket
        On Error GoTo Failed

        ' Returns the first selected row's packet, or Nothing.
        If SelectedItems.Count = 0 Then Return Nothing
        Return CType(SelectedItems(0).Tag, dbPacket)
        Exit Function

Failed:
        DealError(Err.Description & " @ PresenceView.GetSuggestionPeer")
        Resume Next
    End Function

    Public Function GetSuggestionTel() As String
        On Error GoTo Failed

        ' Returns the first selected row's ShortName, or "" when nothing valid is selected.
        If SelectedItems.Count = 0 Then Return ""
        Dim xItem As dbPacket = CType(SelectedItems(0).Tag, dbPacket)
        If xItem Is Nothing OrElse Not xItem.Valid Then Return ""
        Return CStr(xItem.Value("ShortName"))
        Exit Function

Failed:
        DealError(Err.Description & " @ PresenceView.GetSuggestionTel")
        Resume Next
    End Function

    Public Sub MoveUpDown(ByVal kUpDown As Integer, ByVal e As System.Windows.Forms.KeyEventArgs)
        On Error GoTo Failed

        Dim MyPtr As Integer = 0
        ' Posts a key down and key up for kUpDown to the native list so that it moves its own
        ' selection. The key-up lParam sets the previous-state and transition bits.
        Win32.SendMessage(CInt(Handle), WM_KEYDOWN, CUShort(kUpDown), MyPtr)
        Win32.SendMessage(CInt(Handle), WM_KEYUP, CUShort(kUpDown), MyPtr + &HC0000000)
        If SelectedItems.Count > 1 Then
            Win32.SendMessage(CInt(Handle), WM_KEYDOWN, CUShort(kUpDown), MyPtr)
            Win32.SendMessage(CInt(Handle), WM_KEYUP, CUShort(kUpDown), MyPtr + &HC0000000)
        End If
        ' A multi-row selection is collapsed to its first row.
        If SelectedItems.Count > 1 Then
            Dim bFirst As Boolean = True
            Dim itm As ListViewItem
            For Each itm In SelectedItems
                itm.Selected = bFirst
                bFirst = False
            Next
        End If
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.MoveUpDown")
        Resume Next
    End Sub

    ''' <summary>
    ''' Adds to this view the master view's entities whose sType field is in sList. The existing
    ''' rows are kept, redrawing is suppressed and the list is sorted once at the end.
    ''' </summary>
    Public Sub CopyItems(ByVal MasterView As PresenceView, ByVal sType As String, ByVal sList As String)
        On Error GoTo Failed

        Dim xData As dbPacket = MasterView.GetFilteredList(sType, sList)
        m_CustomIds = ""
        m_NoRedraw = True
        For Each pack As dbPacket In xData.SubPackets
            Devices_Added(pack.Id, pack)
        Next
        m_NoRedraw = False
        GroupAndSort(m_Group, m_Sort)
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.CopyItems")
        Resume Next
    End Sub

    Public Function GetFilteredList(ByVal sType As String, ByVal sList As String) As dbPacket
        On Error GoTo Failed

        Dim xList As New dbPacket("List")
        ' The list and each value are wrapped in commas so that only whole entries match, ignoring
        ' case: sList "Sales,Support" becomes ",Sales,Support," and matches ",Sales,".
        sList = "," & sList & ","
        If Not m_Devices Is Nothing Then
            Dim xPacket As dbPacket
            ' Only the entity collection is searched, so peer-based views return an empty list.
            ' Matches are cloned.
            For Each xPacket In m_Devices
                If InStr(sList, "," & xPacket.Value(sType) & ",", CompareMethod.Text) Then
                    xList.Append(xPacket.Clone(""))
                End If
            Next
        End If
        Return xList
        Exit Function

Failed:
        DealError(Err.Description & " @ PresenceView.GetFilteredList")
        Resume Next
    End Function

    ''' <summary>
    ''' Runs whichever primary action RedrawActions chose for the row, if that item is enabled and
    ''' available.
    ''' </summary>
    Private Sub PresenceView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        On Error GoTo Failed

        If SelectedItems.Count = 0 Then Exit Sub
        mnuContext.Tag = SelectedItems(0).Tag
        RedrawActions(CType(m_Device, Interfaces.IDevice).State, CType(SelectedItems(0).Tag, dbPacket))
        If mnuMakeCall.Enabled AndAlso mnuMakeCall.Available Then tsAction_Click(mnuMakeCall, Nothing)
        Exit Sub

Failed:
        DealError(Err.Description & " @ PresenceView.DoubleClick")
        Resume Next
    End Sub

End Class
