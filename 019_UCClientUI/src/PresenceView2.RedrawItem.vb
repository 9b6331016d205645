' Builds and refreshes the entries of a presence list and their context menu. RedrawItem reads the
' dbPacket held in each ListViewItem's Tag and sets the item's text, group and tooltip. Depending
' on the view it also fills the detail columns, repaints and timestamps tiles, or picks an image
' through PictureIndex. PictureIndex loads small and large images once per folder and state key
' and caches them in two image lists. Sort installs a PresenceComparer, and RedrawActions sets up
' the context menu for another entry from its state, the local device state, capabilities and
' session policies. Every method passes errors to Common.DealError and then resumes at the next
' statement.
Imports UCClient
Imports UCClient.Interfaces

Partial Public Class PresenceView2
    Inherits System.Windows.Forms.UserControl

    ' Behavior Options
    Public ExtendedSupport As Boolean = True
    Public SizeMode As TileSizeMode = TileSizeMode.FitText
    Public AutoWidth As Boolean = True
    ''' <summary>
    ''' When above zero, tile redraws record in m_LastChange the moment each item's State last
    ''' changed.
    ''' </summary>
    Public ShowDuration As Integer = 2  'seconds
    Public CustomImages As Boolean = False
    Public ShowDialOnly As Boolean = False
    Public ShowActions As Boolean = False
    Public ShowSearch As Boolean = False
    Public ShowUsers As Boolean = False
    Public ContextDrag As Boolean = True
    Public AlternateDraw As Boolean = False

    ' Private variables
    Private m_SearchText As String = ""
    Private m_PageIds As String = ""
    Private m_DragTarget As String = ""
    Private m_OperatorMode As Boolean = False
    ''' <summary>
    ''' Lets voicemail be enabled while off hook for entries on any equipment, not only those
    ''' matching m_EquipmentId.
    ''' </summary>
    Private m_VMAny As Boolean = False
    Private TileHeight As Integer = 38
    Private m_SecondOffset As Integer = 20
    ''' <summary>
    ''' Set by RedrawActions to the CurrentTel of the entry the menu was last prepared for.
    ''' </summary>
    Private m_ActionTel As String = ""

    Private m_CustomIds As String = ""
    ''' <summary>
    ''' When True, RedrawActions hides pickup of held calls, deflect, forward, do not disturb and
    ''' the administrator edit items.
    ''' </summary>
    Private m_FirstParty As Boolean = False

    Private m_TileWidth As Integer = 160

    Private m_EntityType2 As String = "DEVICE"
    Private m_EquipmentId As String = ""
    ''' <summary>
    ''' Small and large image lists filled side by side by PictureIndex under the same key; the
    ''' returned index is the one in m_ImageList1.
    ''' </summary>
    Private m_ImageList1 As ImageList = New ImageList
    Private m_ImageList2 As ImageList = New ImageList

    ' Context Settings
    Private m_Group As String = ""
    Private m_Sort As String = "colShortName"
    Private m_View As String = "TILES"
    Private m_Fields As String = ""
    ''' <summary>
    ''' When True, RedrawItem returns at once and leaves the item unchanged.
    ''' </summary>
    Private m_NoRedraw As Boolean = False
    Private m_Cols As Integer = 0
    ''' <summary>
    ''' RedrawActions offers adding to a page when this is 1 or less and removing from the page when
    ''' it is above 1.
    ''' </summary>
    Private m_Page As Integer = 0

    Private m_LastDdi As String = ""
    Private m_LastDdiId As String = ""

    Private m_Config As dbPacket = New dbPacket
    ''' <summary>
    ''' Keys "s" plus an item Id hold that item's last seen State, and "d" plus the Id hold the time
    ''' that state was first seen.
    ''' </summary>
    Private m_LastChange As dbPacket = New dbPacket

    Private m_AddressOffset As Integer = 21
    Private m_NameOffset As Integer = 25


    Private Sub RedrawItem(ByVal itm As ListViewItem)
        On Error GoTo Done

        If m_NoRedraw Then Exit Sub

        ' All displayed values come from the dbPacket stored in the item's Tag.
        Dim dbItem As dbPacket = CType(itm.Tag, dbPacket)

        Dim lvGroup As ListViewGroup = Nothing
        Dim i As Integer
        Dim s As String

        Dim sGroup As String = ""
        Dim grpname As String = ""
        Dim bNameGroup As Boolean = False

        ' With no grouping field, lvGroup stays Nothing and the item's group is cleared at the end.
        If Len(m_Group) > 0 Then
            sGroup = dbItem.Value(m_Group, Nothing)
            grpname = sGroup
            ' An empty group value gets a readable label for the four known fields and the shared
            ' key "zzz", so all blank items fall into one group; an empty department shows "(No
            ' department)". For other fields the label stays empty.
            If Len(sGroup) = 0 Then
                If UCase(m_Group) = "DEPARTMENT" Then sGroup = QT("(No department)", False, "", "")
                If UCase(m_Group) = "LOCATION" Then sGroup = QT("(No location)", False, "", "")

                If UCase(m_Group) = "EQUIPMENT" Then sGroup = QT("(No site)", False, "", "")
                If UCase(m_Group) = "TENANT" Then sGroup = QT("(No group)", False, "", "")

                grpname = "zzz"
            End If

            Select Case UCase(m_Group)
                Case "STATE", "AVAILABILITY", "USERSTATE", "AGENTSTATE", "DNDSTATE", "FORWARDSTATE", "MESSAGESTATE"
                    bNameGroup = True

                Case "DIRECTIONSTATE"
                    bNameGroup = True
                    Select Case sGroup
                        Case "N" : sGroup = "Internal"
                        Case "O" : sGroup = "Outbound"
                        Case "I" : sGroup = "Inbound"
                    End Select
            End Select

            ' A group is created only while groups are shown; otherwise lvGroup is Nothing and the
            ' item gets no group.
            lvGroup = ListView1.Groups(grpname)
            ' Groups are found by key, so the header text is set only when a group is first
            ' created; a later label for the same key does not change it.
            If lvGroup Is Nothing And ListView1.ShowGroups Then
                If bNameGroup Then
                    lvGroup = New System.Windows.Forms.ListViewGroup(grpname, QT(Common.Proper(sGroup, False), False, "", ""))
                Else
                    lvGroup = New System.Windows.Forms.ListViewGroup(grpname, sGroup)
                End If
                ListView1.Groups.Add(lvGroup)
            End If
        End If


        ' The text joins telephone and name with two spaces and is assigned only when it differs,
        ' so unchanged items are not touched.
        s = dbItem.Value("CurrentTel", Nothing) & "  " & dbItem.Value("Name", Nothing)
        If itm.Text <> s Then itm.Text = s

        If ListView1.View = View.Details Then

            ' Column 0 is skipped here. Each other column's Tag names the dbPacket field to show,
            ' and & "" turns a missing tag into an empty field name.
            For i = 1 To ListView1.Columns.Count - 1
                itm.SubItems(i).Text = dbItem.Value(ListView1.Columns(i).Tag & "", Nothing)
            Next

            itm.SubItems(0).Text = dbItem.Value("CurrentTel", Nothing)


        ElseIf ListView1.View = View.Tile Then
            ' An error while reading the tile bounds is ignored rather than reported; the normal
            ' handler is restored right after.
            On Error Resume Next
            ListView1.Invalidate(itm.Bounds)
            On Error GoTo Done

            If ShowDuration > 0 Then
                ' The "@@@" default makes the first sighting count as a change. If item 7 goes
                ' from IDLE to RINGING, "s7" becomes "RINGING" and "d7" the current time, and
                ' later redraws while still ringing leave "d7" as it is.
                If dbItem.Value("State", Nothing) <> m_LastChange.Value("s" & dbItem.Id, "@@@") Then
                    m_LastChange.Value("s" & dbItem.Id, Nothing) = dbItem.Value("State", Nothing)
                    m_LastChange.Value("d" & dbItem.Id, Nothing) = Now()
                End If
            End If

        Else
            ' Views other than Details and Tile show an icon; with no state passed, PictureIndex
            ' reads the state from the item.
            itm.ImageIndex = PictureIndex(itm.Tag)

        End If

        itm.ToolTipText = dbItem.Value("Notes", Nothing)

        ' When lvGroup is Nothing, the item is taken out of any group.
        itm.Group = lvGroup

        Exit Sub

' Reports the error with its location and continues after the failing statement.
Done:
        Common.DealError(Err.Description & " @ PresenceView.RedrawItem")
        Resume Next
    End Sub

    Friend Function PictureIndex(ByVal xItem As dbPacket, Optional ByVal sState As String = "") As Integer
        On Error GoTo Done

        Dim img As Bitmap = Nothing
        Dim img2 As Bitmap = Nothing

        ' With no state given, the state comes from the item field named by m_PictureSimple.
        If Len(sState) = 0 Then sState = xItem.Value(m_PictureSimple, Nothing)

        ' In STATE mode the folder comes from the item's own Type, so different kinds of entity
        ' can show different images; the folder is part of the key.
        Dim folder As String = IIf(m_PictureSimple = "STATE", xItem.Value("Type", Nothing), m_PictureType)

        ' With folder "DEVICE" and an empty state, the key is "DEVICE:(blank)".
        Dim key As String = folder & ":" & IIf(Len(sState) = 0, "(blank)", sState)
        ' On a cache hit, no file or resource is loaded again.
        If m_ImageList1.Images.ContainsKey(key) Then Return m_ImageList1.Images.IndexOfKey(key)

        ' Custom images are looked up by relative file names built from folder and state; folder
        ' DEVICE and state IDLE give "DEVICE-IDLE16.png" and "DEVICE-IDLE32.png".
        If CustomImages Then
            If Common.Exist(folder & "-" & sState & "16.png") Then img = Image.FromFile(folder & "-" & sState & "16.png")
        End If

        If CustomImages Then
            If Common.Exist(folder & "-" & sState & "32.png") Then img2 = Image.FromFile(folder & "-" & sState & "32.png")
        End If

        ' Fallback order for each size: custom file, then EntityPicture, and for the small image a
        ' blank resource; the large image falls back to the small one.
        If img Is Nothing Then img = EntityPicture(folder, sState, 0)
        If img2 Is Nothing Then img2 = EntityPicture(folder, sState, 32)

        If img Is Nothing Then img = Resources.resBlank
        If img2 Is Nothing Then img2 = img

        ' Both lists are given the same key here, so a key points to the small and large versions
        ' of one picture.
        m_ImageList1.Images.Add(key, img)
        m_ImageList2.Images.Add(key, img2)

        Return m_ImageList1.Images.IndexOfKey(key)

        Exit Function

Done:
        Common.DealError(Err.Description & " @ PresenceView.PictureIndex")
        Resume Next
    End Function


    ''' <summary>
    ''' Disposes the device and user collections, and disposes each image list only when it is empty
    ''' or tagged "CUSTOM".
    ''' </summary>
    Private Sub PresenceView_Disposed() Handles Me.Disposed
        On Error GoTo Done

        If Not m_Devices Is Nothing Then m_Devices.Dispose()
        If Not m_Users Is Nothing Then m_Users.Dispose()
        m_Devices = Nothing
        m_Users = Nothing

        If m_ImageList1.Images.Count = 0 OrElse m_ImageList1.Tag & "" = "CUSTOM" Then
            m_ImageList1.Dispose()
        End If

        If m_ImageList2.Images.Count = 0 OrElse m_ImageList2.Tag & "" = "CUSTOM" Then
            m_ImageList2.Dispose()
        End If

        Exit Sub

Done:
        Common.DealError(Err.Description & " @ PresenceView.PresenceView_Disposed")
        Resume Next
    End Sub


    ''' <summary>
    ''' Sort the collection..
    ''' </summary>
    Public Sub Sort(ByVal sGroup As String, ByVal sSort As String)
        On Error GoTo Done

        ' Column names are normalised: "colShortName" becomes "SHORTNAME" and then "TEL", and
        ' "colCurrentTel" also becomes "TEL"; other names only lose the prefix and are uppercased.
        If UCase(Strings.Left(sSort, 3)) = "COL" Then sSort = Mid(sSort, 4)
        sSort = UCase(sSort)
        If sSort = "SHORTNAME" Then sSort = "TEL"
        If sSort = "CURRENTTEL" Then sSort = "TEL"

        ListView1.Sorting = Windows.Forms.SortOrder.Ascending
        ' A new comparer is installed on every call, and Sort then reorders the items by group and
        ' key.
        ListView1.ListViewItemSorter = New PresenceComparer(sGroup, sSort)
        ListView1.Sort()

        Exit Sub

Done:
        Common.DealError(Err.Description & "  @  PresenceView.Sort")
        Resume Next
    End Sub


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Translate controls that are translatable..
    ''' </summary>
    Public Sub Translate()
        On Error GoTo Done

        Toolbar.RightToLeft = gTranslate.RightToLeft
        ListView1.RightToLeft = gTranslate.RightToLeft
        ' The Boolean layout flag is set from whether the RightToLeft setting differs from False.
        ListView1.RightToLeftLayout = gTranslate.RightToLeft <> False

        ' Each column header is translated in place from its current text.
        For i As Integer = 0 To ListView1.Columns.Count - 1
            ListView1.Columns(i).Text = gTranslate.Translate(ListView1.Columns(i).Text)
        Next


        gTranslate.TranslateControl(mnuContext)
        gTranslate.TranslateComponent(tsMenu)

        Exit Sub

Done:
        Common.DealError(Err.Description & "  @  PresenceView.Translate")
        Resume Next
    End Sub

    Private Sub RedrawActions(ByVal sLocalState As String, ByVal xOther As dbPacket, Optional ByVal bTransfer As Boolean = False)
        On Error GoTo Done

        Dim i As Integer
        Dim sOtherTel As String = xOther.Value("CurrentTel", Nothing)
        Dim sState As String = xOther.Value("State", Nothing)

        ' Dial-only mode hides every context menu item except make call and skips the rest of the
        ' setup.
        If ShowDialOnly Then
            For Each tsItem As ToolStripItem In mnuContext.Items
                tsItem.Visible = False
            Next
            mnuMakeCall.Visible = True
            Exit Sub
        End If

        mnuMakeCall.Enabled = True


        mnuVM.Visible = Common.IsTrue(m_Caps.Value("VoiceMail", Nothing))
        mnuAddPage.Visible = m_Page <= 1 And (Not bTransfer)
        mnuRemove.Visible = m_Page > 1 And (Not bTransfer)

        mnuAddPage.DropDownItems.Clear()
        ' i counts every toolbar item, skipped ones included, so each submenu entry's Tag is the
        ' toolbar index of its page button; the all, users and untagged items are skipped.
        i = -1
        Dim tsi As ToolStripItem
        For Each ts As ToolStripItem In Toolbar.Items
            i = i + 1
            If ts Is tsAll Then Continue For
            If ts Is tsUsers Then Continue For
            If ts.Tag Is Nothing Then Continue For

            tsi = mnuAddPage.DropDownItems.Add(ts.Text, ts.Image, AddressOf mnuPage_Click)
            tsi.Tag = i
            tsi = Nothing
        Next

        ' The new-page entry always comes last, after the page list is rebuilt.
        mnuAddPage.DropDownItems.Add(mnuNewPage)

        m_ActionTel = xOther.Value("CurrentTel", Nothing)
        mnuDeflect.Visible = False

        ' A ringing connection on the local device forces the local state to RINGING for the
        ' deflect choice below.
        If Not m_DeviceT Is Nothing Then
            If Len(m_DeviceT.GetConnectionId("RINGING")) > 0 Then sLocalState = "RINGING"
        End If


        ' Priority: the other entry ringing gives Pickup, held with the PickupHold capability also
        ' gives Pickup, and local ringing gives Deflect; otherwise the item stays hidden.
        If sState = "RINGING" Then
            mnuDeflect.Text = UCClientUi.Translate("Pickup", False, "", "")
            mnuDeflect.Tag = "Pickup"
            mnuDeflect.Visible = Common.IsTrue(m_Caps.Value("Pickup", "1")) And Not bTransfer
            If Not gSession Is Nothing Then mnuDeflect.Enabled = gSession.HasPolicy("Pickup")

        ElseIf sState = "HELD" AndAlso Common.IsTrue(m_Caps.Value("PickupHold", "0")) Then
            mnuDeflect.Text = UCClientUi.Translate("Pickup", False, "", "")
            mnuDeflect.Tag = "Pickup"
            mnuDeflect.Visible = (Not m_FirstParty) And Common.IsTrue(m_Caps.Value("Pickup", "1")) And Not bTransfer
            If Not gSession Is Nothing Then mnuDeflect.Enabled = gSession.HasPolicy("Pickup")

        ElseIf sLocalState = "RINGING" Then
            mnuDeflect.Text = UCClientUi.Translate("Deflect", False, "", "")
            mnuDeflect.Tag = "Deflect"
            mnuDeflect.Visible = (Not m_FirstParty) And Common.IsTrue(m_Caps.Value("Deflect", "1"))

        End If

        ' A connected call makes the local state OFFHOOK, but a HELDXFER connection is checked
        ' last and wins. HELD falls to the final branch, where transfer is disabled.
        If Not m_DeviceT Is Nothing Then
            If Len(m_DeviceT.GetConnectionId("CONNECTED")) > 0 Then sLocalState = "OFFHOOK"
            If Len(m_DeviceT.GetConnectionId("HELDXFER")) > 0 Then sLocalState = "HELD"
        End If

        ' Entries of ClassType "DP" turn transfer into Park, which is enabled only while the local
        ' phone is off hook; make call and voicemail are disabled.
        If xOther.Value("ClassType", Nothing) = "DP" Then
            mnuMakeCall.Enabled = False
            mnuTransfer.Text = UCClientUi.Translate("Park", False, "", "")
            mnuTransfer.Enabled = (sLocalState = "OFFHOOK")  'phone
            mnuVM.Enabled = False

        ElseIf sLocalState = "OFFHOOK" Then
            mnuTransfer.Text = UCClientUi.Translate("Transfer", False, "", "")
            ' The Consult capability defaults to "Yes"; when it holds, make call is relabelled as
            ' a consult call.
            mnuMakeCall.Enabled = Common.IsTrue(m_Caps.Value("Consult", "Yes"))
            If mnuMakeCall.Enabled Then
                mnuMakeCall.Text = trConsult
                mnuMakeCall.Tag = "Consult"
            End If

            mnuTransfer.Enabled = Common.IsTrue(m_Caps.Value("BlindTransfer", "Yes"))
            ' Voicemail transfer is enabled when the other entry is on the same equipment or
            ' m_VMAny is set.
            mnuVM.Enabled = (m_EquipmentId = xOther.Value("EquipmentId", Nothing)) Or m_VMAny

        Else
            mnuTransfer.Text = UCClientUi.Translate("Transfer", False, "", "")
            mnuMakeCall.Text = UCClientUi.Translate("Make call", False, "", "")
            mnuMakeCall.Tag = "MakeCall"

            mnuTransfer.Enabled = False
            mnuVM.Enabled = False

        End If

        ' Entries with a federation domain disable history, which also hides the map and, further
        ' down, history itself.
        mnuHistory.Enabled = Len(xOther.Value("Federation\Domain", Nothing)) = 0
        mnuTransfer.Tag = "Transfer"
        mnuSendMsg.Tag = "SendMsg"
        mnuSendEmail.Visible = Len(xOther.Value("Email", Nothing)) > 0
        mnuShowMap.Visible = mnuHistory.Enabled And Len(xOther.Value("Location\LatLong", Nothing)) > 0
        ' The calendar needs the OtherAvailability policy and "-beta" on the command line, matched
        ' without regard to case.
        mnuCalendar.Visible = gSession.HasPolicy("OtherAvailability") And InStr(Command(), "-beta", CompareMethod.Text) > 0


        mnuCalendar.Enabled = Len(xOther.Value("Email", Nothing)) > 0

        ToolStripSeparator1.Visible = gSession.HasPolicy("Administrator") And (Not m_FirstParty)
        mnuEdit.Visible = gSession.HasPolicy("Administrator") And (Not m_FirstParty)

        If Not gSession Is Nothing Then
            mnuMakeCall.Visible = gSession.HasPolicy("Control")
            mnuTransfer.Visible = gSession.HasPolicy("Control") And Common.IsTrue(m_Caps.Value("BlindTransfer", "1"))
            mnuSendMsg.Visible = gSession.HasPolicy("Messaging") And ExtendedSupport And (Not gSession.User Is Nothing) And Not bTransfer
            mnuHistory.Visible = mnuHistory.Enabled And gSession.HasPolicy("OtherHistory") And ExtendedSupport And (Not gSession.User Is Nothing) And Not bTransfer

            ' A private entry hides history even when every policy allows it.
            If Common.IsTrue(xOther.Value("Privacy", Nothing)) Then mnuHistory.Visible = False

        End If
        mnuSendEmail.Tag = "SendEmail"
        mnuHistory.Tag = "History"

        ToolStripSeparator2.Visible = Not bTransfer
        tsForward.Tag = "FORWARD"
        tsDND.Tag = "DND"

        ' Any forward state other than empty or "OFF" offers Cancel Forward. Otherwise an active
        ' DNDState offers Cancel Do Not Disturb, and if neither applies, the normal forward and
        ' DND items show according to the capabilities.
        Dim bForwarded = Len(xOther.Value("ForwardState", Nothing)) > 0
        If bForwarded And UCase(xOther.Value("ForwardState", Nothing)) <> "OFF" Then
            tsForward.Visible = False
            tsDND.Visible = False
            tsForwardCancel.Visible = (Not m_FirstParty) And Common.IsTrue(m_Caps.Value("Forward", "1")) And Not bTransfer
            tsForwardCancel.Text = QT("&Cancel Forward", True, "", "")
            tsForwardCancel.Tag = "FORWARDCANCEL"

        ElseIf Common.IsTrue(xOther.Value("DNDState", "OFF")) Then
            tsForward.Visible = False
            tsDND.Visible = False
            tsForwardCancel.Visible = (Not m_FirstParty) And Common.IsTrue(m_Caps.Value("Dnd", "1")) And Not bTransfer
            tsForwardCancel.Text = QT("&Cancel Do Not Disturb", True, "", "")
            tsForwardCancel.Tag = "DNDCANCEL"

        Else
            tsForward.Visible = (Not m_FirstParty) And Common.IsTrue(m_Caps.Value("Forward", "1")) And Not bTransfer
            tsDND.Visible = (Not m_FirstParty) And Common.IsTrue(m_Caps.Value("Dnd", "1")) And Not bTransfer
            tsForwardCancel.Visible = False

        End If

        Exit Sub

Done:
        Common.DealError(Err.Description & "  @  PresenceView.RedrawActions")
        Resume Next
    End Sub


End Class
