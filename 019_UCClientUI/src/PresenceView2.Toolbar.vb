' Handles the toolbar, context menus and search box of a presence list view, with one toolbar
' button per page. Each page button keeps a dbPacket in its Tag holding a label, a
' comma-terminated list of device ids and a column count. Clicking a page sets m_Page, the entity
' type and the id filter, then sizes the tiles and rebuilds the rows. Editing pages and changing
' grouping, sorting or view style all end in SaveConfig. SaveConfig gathers every tagged toolbar
' item, writes the result to an XML file or the database, and raises ConfigurationChanged. A
' nested comparer orders list items by group and then by sort field, and a renderer outlines
' selected buttons.
Imports UCClient
Imports UCClient.Interfaces
Imports System.IO
Imports System.Environment

Partial Public Class PresenceView2
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Listview1_Resize picks the mode from m_Cols: a positive count gives Manual, zero gives
    ''' FitText and a negative count gives FitAll.
    ''' </summary>
    Public Enum TileSizeMode
        FitText
        FitAll
        Manual
    End Enum

    ''' <summary>
    ''' Event and callback signatures; each configuration or page change passes the whole dbPacket,
    ''' not a delta.
    ''' </summary>
    Public Delegate Sub ConfigurationChangedEventHandler(xConfig As dbPacket)
    Public Delegate Sub Delegate_AddPeer(sId As String)
    Public Delegate Sub Delegate_SearchCalled(ConnId As String, sCalled As String)
    Public Delegate Sub DoActionEventHandler(sAction As String, xValues As dbPacket)
    Public Delegate Sub InitializeDev_Delegate(_Device As IDevice, sEntityType As String, Filter As dbFilter, sPictureType As String)
    Public Delegate Sub ItemChangedEventHandler(sId As String, Item As ListViewItem)

    Private Sub Toolbar_Resize(sender As Object, e As System.EventArgs) Handles Toolbar.Resize
        ' Every handler here uses the same pattern: an error is reported to dealerror and
        ' execution resumes at the statement after the one that failed, so a failure part-way
        ' leaves later steps still running.
        On Error GoTo ErrHandler
        GoTo Body

ErrHandler:
        dealerror(Err.Description & " @ PresenceView.Toolbar_Resize")
        Resume Next
Body:
        ' Gives the spacer tsBlank whatever width the visible items leave. For example, a
        ' 401-pixel toolbar with 300 pixels of other items leaves 100, so the spacer becomes 95.
        Dim nWidth As Integer = Toolbar.Width - 1
        For Each tsItm As ToolStripItem In Toolbar.Items
            If tsItm Is tsBlank Then Continue For
            ' Search and users buttons that are hidden by their Show flags take no space, so they
            ' are left out of the sum.
            If tsItm Is tsSearch AndAlso Not ShowSearch Then Continue For
            If tsItm Is tsUsers AndAlso Not ShowUsers Then Continue For
            ' A toolbar taller than two item heights means the items have wrapped, so the width
            ' budget is dropped to 0 instead of being subtracted.
            If Toolbar.Height > (tsItm.Height * 2) Then
                nWidth = 0
                Exit For
            End If
            nWidth -= tsItm.Width
        Next
        tsBlank.Width = nWidth - 5
    End Sub
    Private Sub Listview1_Resize(sender As Object, e As System.EventArgs) Handles ListView1.Resize
        On Error GoTo ErrHandler
        GoTo Body

ErrHandler:
        dealerror(Err.Description & " @ PresenceView.Listview1_Resize")
        Resume Next
Body:
        If ListView1.View <> View.Tile Then
            SizeMode = TileSizeMode.FitText
        Else
            ' Manual tiles split the client width evenly and subtract one pixel per column for
            ' spacing. For example, width 601 with 3 columns gives Int(600/3) - 3 = 197.
            If m_Cols > 0 Then
                SizeMode = TileSizeMode.Manual
                m_TileWidth = Int((ListView1.ClientSize.Width - 1) / m_Cols) - m_Cols
            ElseIf m_Cols = 0 Then
                SizeMode = TileSizeMode.FitText
            Else
                SizeMode = TileSizeMode.FitAll
            End If
            ' Only tile view resizes tiles; other views just leave SizeMode at FitText.
            ResizeTileWidth()
        End If
    End Sub

    Private Sub tsButton_Click(sender As System.Object, e As System.EventArgs) Handles tsAdd.Click, tsEdit.Click, tsRemove.Click
        On Error GoTo ErrHandler
        GoTo Body
ErrHandler:
        dealerror(Err.Description & " @ PresenceView.tsButton_Click")
        Resume Next
Body:
        ' Dispatch is by the sender's control name, so other handlers can call this with tsAdd or
        ' tsEdit directly and get the same behaviour.
        Select Case UCase(sender.name)
            Case "TSADD"   'Add a New Page
                Dim oEdit As New frmEdit
                Dim xPage As dbPacket = oEdit.ShowPVPageDialog(Nothing)
                ' The dialog returns Nothing on cancel; exiting here also skips the refresh and
                ' SaveConfig at the end.
                If xPage Is Nothing Then Exit Sub
                AddPage(xPage)
            Case "TSEDIT"
                Dim oEdit As New frmEdit
                ' m_Page is an index into Toolbar.Items, so the button being edited is the
                ' currently selected page.
                Dim tsEdit As ToolStripButton = Toolbar.Items(m_Page)
                Dim xPage As dbPacket = tsEdit.Tag
                If xPage Is Nothing Then xPage = New dbPacket
                ' The two built-in pages always reopen the dialog marked All with their default
                ' translated label, whatever label was stored before.
                If tsEdit Is tsAll Then
                    xPage.Value("All", Nothing) = "1"
                    xPage.Value("Label", Nothing) = QT("All extensions", False, "", "")
                ElseIf tsEdit Is tsUsers Then
                    xPage.Value("All", Nothing) = "1"
                    xPage.Value("Label", Nothing) = QT("All users", False, "", "")
                End If
                xPage = oEdit.ShowPVPageDialog(xPage)
                If xPage Is Nothing Then Exit Sub

                tsEdit.Tag = xPage.Clone("Page")
                tsEdit.Text = xPage.Value("Label", Nothing)
                tsEdit.ToolTipText = tsEdit.Text
                ' Clicking the edited page again reapplies its new filter and column count before
                ' the toolbar change is signalled.
                tsPage_Click(Toolbar.Items(m_Page), Nothing)
                Toolbar_ItemChanged(Nothing, Nothing)
            Case "TSREMOVE"     'Remove Current Page
                ' Indexes 0 and 1 are the built-in All and Users pages, which tsPage_Click maps to
                ' m_Page 0 and 1, so they cannot be removed. Removing any page falls back to All.
                If m_Page > 1 Then
                    Toolbar.Items.RemoveAt(m_Page)
                End If
                tsPage_Click(tsAll, Nothing)

        End Select
        Toolbar.Refresh()
        SaveConfig()
    End Sub

    Private Sub tsPage_Click(sender As System.Object, e As System.EventArgs) Handles tsAll.Click, tsUsers.Click
        On Error GoTo ErrHandler
        GoTo Body
ErrHandler:
        dealerror(Err.Description & " @ PresenceView.tsPage_Click")
        Resume Next
Body:
        Dim xPage As dbPacket = Nothing

        ' Un-highlights the previous page before m_Page is reassigned.
        Toolbar.Items(m_Page).BackColor = Toolbar.BackColor
        m_Page = 0
        If sender Is tsAll Then
            m_EntityType2 = "DEVICE"    ' If page isn't fully qualified with user or group, go for the DEVICE
            tsEdit.Enabled = True
            tsRemove.Enabled = False
            m_PageIds = "" 'Filter is in Xpacket
            tsAll.BackColor = Color.FromArgb(&HFFC2E0FF)
            tsAll.Select()
            xPage = tsAll.Tag
            If xPage Is Nothing Then xPage = New dbPacket

        ElseIf sender Is tsUsers Then
            m_Page = 1
            m_EntityType2 = "USER"
            tsEdit.Enabled = True
            tsRemove.Enabled = False
            m_PageIds = ""
            tsUsers.BackColor = Color.FromArgb(&HFFC2E0FF)
            tsUsers.Select()
            xPage = tsUsers.Tag
            If xPage Is Nothing Then xPage = New dbPacket

        Else
            m_EntityType2 = "ALL"
            Dim I As Integer
            ' The index counts every toolbar item, including tsBlank, so m_Page stays a direct
            ' index into Toolbar.Items.
            For Each ctl As ToolStripItem In Toolbar.Items
                If ctl Is tsBlank Then
                ElseIf ctl Is sender Then
                    ctl.BackColor = Color.FromArgb(&HFFC2E0FF)
                    ctl.Select()
                    m_Page = I
                    xPage = ctl.Tag
                Else
                    ' Errors while recolouring the other items are ignored, and then the normal
                    ' handler is restored.
                    On Error Resume Next
                    ctl.BackColor = Toolbar.BackColor
                    On Error GoTo ErrHandler
                End If
                I += 1
            Next
            ' A button without a page packet stops here, before columns, sizing and rows are
            ' reloaded.
            If xPage Is Nothing Then
                Exit Sub
            End If
            tsEdit.Enabled = True
            tsRemove.Enabled = True
            ' Custom pages filter on their own device id list; the built-in pages clear m_PageIds
            ' and take the DEVICE or USER entity type instead.
            m_PageIds = xPage.Value("Devices", Nothing)
        End If
        ' Val of a missing Columns value gives 0, which Listview1_Resize turns into FitText.
        m_Cols = Val(xPage.Value("Columns", Nothing))

        ' Sizing mode must be set before RebuildRows lays out the items.
        Listview1_Resize(Nothing, Nothing)
        RebuildRows()
    End Sub

    Private Sub tsPage_DoubleClick(sender As System.Object, e As System.EventArgs) Handles tsAll.DoubleClick, tsUsers.DoubleClick
        On Error GoTo ErrHandler
        GoTo Body
ErrHandler:
        dealerror(Err.Description & " @ PresenceView.tsPage_DoubleClick")
        Resume Next
Body:
        ' Opens the edit dialog for the page at m_Page.
        tsButton_Click(tsEdit, Nothing)
    End Sub

    Private Sub mnuNewPage_Click(sender As System.Object, e As System.EventArgs) Handles mnuNewPage.Click
        On Error GoTo ErrHandler
        GoTo Body
ErrHandler:
        dealerror(Err.Description & " @ PresenceView.mnuNewPage_Click")
        Resume Next
Body:
        ' An unchanged item count means the add dialog was cancelled.
        Dim n As Integer = Toolbar.Items.Count
        tsButton_Click(tsAdd, Nothing)
        If n = Toolbar.Items.Count Then Exit Sub
        ' The new page button is expected to be the fourth item from the end. For example, 10
        ' items after the add gives index 6.
        AddSelectedToPage(Toolbar.Items.Count - 4)
        tsPage_Click(Toolbar.Items(Toolbar.Items.Count - 4), Nothing)
    End Sub
    Private Sub mnuPage_Click(sender As System.Object, e As System.EventArgs)
        On Error GoTo ErrHandler
        GoTo Body
ErrHandler:
        dealerror(Err.Description & " @ PresenceView.mnuPage_Click")
        Resume Next
Body:
        ' The menu item's Tag holds the toolbar index of the target page.
        AddSelectedToPage(Val(sender.tag))
    End Sub
    Public Sub AddSelectedToPage(iPage As Integer)
        On Error GoTo ErrHandler
        GoTo Body
ErrHandler:
        dealerror(Err.Description & " @ PresenceView.AddSelectedToPage")
        Resume Next
Body:
        ' Index 0 is the All page, which has no device list of its own, so nothing is added.
        If iPage = 0 Then Exit Sub
        Dim sIds As String
        Dim xPage As dbPacket = Toolbar.Items(iPage).Tag
        sIds = xPage.Value("Devices", Nothing)
        For Each oItem As ListViewItem In ListView1.SelectedItems
            ' Ids are stored as "a,b,c," with a trailing comma. Prefixing a comma lets each id be
            ' matched whole as ",id,". For example, "12,7," contains ",7," so 7 is skipped, while
            ' 5 is appended to give "12,7,5,". The match is case-sensitive.
            If InStr("," & sIds, "," & oItem.Tag.id & ",", CompareMethod.Binary) = 0 Then
                sIds &= oItem.Tag.id & ","
            End If
        Next
        xPage.Value("Devices", Nothing) = sIds
        Toolbar.Items(iPage).Tag = xPage

        SaveConfig()
    End Sub
    Private Sub mnuRemove_Click(sender As System.Object, e As System.EventArgs) Handles mnuRemove.Click
        On Error GoTo ErrHandler
        GoTo Body
ErrHandler:
        dealerror(Err.Description & " @ PresenceView.mnuRemove_Click")
        Resume Next
Body:
        Dim sIds As String
        Dim xPage As dbPacket = Toolbar.Items(m_Page).Tag
        sIds = xPage.Value("Devices", Nothing)
        For Each oItem As ListViewItem In ListView1.SelectedItems
            ' Removes the whole ",id," token and then drops the added leading comma. For example,
            ' "12,7,5," without 7 becomes ",12,5," and then "12,5,".
            sIds = Mid(Replace("," & sIds, "," & oItem.Tag.id & ",", ","), 2)
            ListView1.Items.Remove(oItem)
        Next
        xPage.Value("Devices", Nothing) = sIds
        Toolbar.Items(m_Page).Tag = xPage
        SaveConfig()
    End Sub

    Public Sub SaveConfig()
        On Error GoTo ErrHandler
        GoTo Body

ErrHandler:
        dealerror(Err.Description & "  @  PresenceView.SaveConfig")
        Resume Next
Body:
        Dim xConfig As New dbPacket
        ' A fresh packet is built on each call, so pages removed from the toolbar vanish from the
        ' saved configuration. Pages are appended in toolbar order.
        Dim xPages As dbPacket = xConfig.SubPacket("Pages", True)
        For Each ctl As ToolStripItem In Toolbar.Items
            If ctl.Tag Is Nothing Then Continue For
            xPages.Append(ctl.Tag)
        Next
        m_Config = xConfig.Clone("")
        m_Config.Value("Sort", Nothing) = m_Sort
        m_Config.Value("Group", True) = m_Group
        m_Config.Value("View", True) = m_View

        ' In first-party mode the configuration goes to OperatorPresence.xml under the user's
        ' application-data folder, and the folder is created if it is missing.
        If m_FirstParty Then
            Dim sFilename As String = GetFolderPath(SpecialFolder.ApplicationData) & "\" & gAppName & "\OperatorPresence.xml"
            If Exist(sFilename) Then

            Else
                Directory.CreateDirectory(GetFolderPath(SpecialFolder.ApplicationData) & "\" & gAppName)
            End If
            ' False overwrites the file rather than appending to it.
            My.Computer.FileSystem.WriteAllText(sFilename, m_Config.OuterXml, False)
        Else
            'Save to Database
            If Not gSession Is Nothing Then
                ' Otherwise the configuration is stored as an EXTRADATA record keyed to the
                ' current user; CanCreate allows the record to be created when it does not exist.
                ' With no session, nothing is persisted, but the event below is still raised.
                Dim xRes As dbResult = gSession.dbSet("EXTRADATA", New dbFilter("EntityId=" & gSession.User.id & ",EntityType=US,Type=OPERATORPRESENCE"), m_Config.XmlElement(""), New dbOptions("CanCreate"))
            End If
        End If
        RaiseEvent ConfigurationChanged(m_Config)
    End Sub

    Private Sub mnuGroup_Click(sender As System.Object, e As System.EventArgs) Handles mnuGroupDept.Click, mnuGroupNone.Click, mnuGroupLocation.Click, mnuGroupEquipment.Click
        On Error GoTo ErrHandler
        GoTo Body

ErrHandler:
        dealerror(Err.Description & "  @  PresenceView.mnuGroup_Click")
        Resume Next
Body:
        ' The menu item's Tag carries the group key, and the current sort is kept.
        GroupAndSort(sender.tag, m_Sort)
        SaveConfig()
    End Sub

    Private Sub mnuSort_Click(sender As System.Object, e As System.EventArgs) Handles mnuSortShortName.Click, mnuSortName.Click
        On Error GoTo ErrHandler
        GoTo Body

ErrHandler:
        dealerror(Err.Description & "  @  PresenceView.mnuSort_Click")
        Resume Next
Body:
        ' The menu item's Tag carries the sort key, and the current grouping is kept.
        GroupAndSort(m_Group, sender.tag)
        SaveConfig()
    End Sub

    Private Sub mnuView_Click(sender As System.Object, e As System.EventArgs) Handles mnuStyleTiles.Click, mnuStyleList.Click, mnuStyleLarge.Click, mnuStyleSmall.Click
        On Error GoTo ErrHandler
        GoTo Body

ErrHandler:
        dealerror(Err.Description & "  @  PresenceView.mnuView_Click")
        Resume Next
Body:
        ' A real sender stores and saves the new style. Passing Nothing only reapplies m_View to
        ' the list and menu checks.
        If Not sender Is Nothing Then
            ' The style is the name after its first eight characters, so mnuStyleTiles gives
            ' "TILES".
            m_View = UCase(Mid(sender.name, 9))
            SaveConfig()
        End If

        mnuStyleLarge.Checked = False
        mnuStyleSmall.Checked = False
        mnuStyleTiles.Checked = False
        mnuStyleList.Checked = False
        Select Case m_View
            Case "LIST"
                ChangeView(View.Details)
                mnuStyleList.Checked = True
            Case "LARGE"
                ChangeView(View.LargeIcon)
                mnuStyleLarge.Checked = True
            Case "SMALL"
                ChangeView(View.SmallIcon)
                mnuStyleSmall.Checked = True
            ' Any unrecognised style, including TILES, shows tile view.
            Case Else
                ChangeView(View.Tile)
                mnuStyleTiles.Checked = True
        End Select


    End Sub
    Private Sub tsSearch_Enter(sender As Object, e As EventArgs) Handles tsSearch.Enter
        On Error GoTo ErrHandler
        GoTo Body
ErrHandler:
        dealerror(Err.Description & "  @  PresenceList.tsSearch_Enter")
        Resume Next
Body:
        ' Italic text marks the grey placeholder prompt, which is cleared when the box gets focus.
        If tsSearch.Font.Italic Then
            tsSearch.Font = New Font(tsSearch.Font, FontStyle.Regular)
            tsSearch.ForeColor = Color.Black
            tsSearch.Text = ""
        End If

    End Sub
    Private Sub tsSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles tsSearch.KeyDown
        On Error GoTo ErrHandler
        GoTo Body
ErrHandler:
        dealerror(Err.Description & "  @  PresenceList.tsSearch_KeyDown")
        Resume Next
Body:
        '   this is intended as a lazy re-entrancy thing
        Static bBusy As Boolean = False
        ' The static flag persists across calls and ignores key presses that arrive while
        ' MoveUpDown is still running.
        If bBusy Then Exit Sub

        Dim nPos As Integer = 0
        ' Only arrow keys are taken over; they are passed as their Keys code values, and every
        ' other key exits so it reaches the text box normally.
        Select Case e.KeyCode
            Case Keys.Up
                nPos = 38
            Case Keys.Down
                nPos = 40
            Case Keys.Left
                nPos = 37
            Case Keys.Right
                nPos = 39
            Case Else
                Exit Sub
        End Select
        bBusy = True
        MoveUpDown(nPos, e)
        bBusy = False
        ' Marks the arrow key as handled so the text box does not also move its caret.
        e.Handled = True

    End Sub
    Private Sub tsSearch_Leave(sender As Object, e As EventArgs) Handles tsSearch.Leave
        On Error GoTo ErrHandler
        GoTo Body
ErrHandler:
        dealerror(Err.Description & "  @  PresenceList.tsSearch_Leave")
        Resume Next
Body:
        If Len(tsSearch.Text) = 0 Then
            ' ForeColor is set to LightGray before Text, so the TextChanged raised by the new
            ' prompt already sees the placeholder and clears the filter instead of searching for
            ' the prompt text.
            tsSearch.Font = New Font(tsSearch.Font, FontStyle.Italic)
            tsSearch.ForeColor = Color.LightGray
            tsSearch.Text = UCClientUi.Translate("(Enter search text or number to dial)", False, "", "")
        End If
    End Sub
    Private Sub tsSearch_TextChanged(sender As Object, e As EventArgs) Handles tsSearch.TextChanged
        On Error GoTo ErrHandler
        GoTo Body

ErrHandler:
        dealerror(Err.Description & "  @  PresenceList.tsSearch_TextChanged")
        Resume Next
Body:
        ' Grey text is the placeholder, so it counts as empty just like a zero-length box.
        Dim bEmpty As Boolean = tsSearch.ForeColor = Color.LightGray Or Len(tsSearch.Text) = 0
        If bEmpty Then
            TextFilter("")
        Else
            TextFilter(tsSearch.Text)
        End If
    End Sub
    Private Sub btnDial_Click(sender As Object, e As EventArgs)
        On Error GoTo ErrHandler
        GoTo Body
ErrHandler:
        dealerror(Err.Description & "  @  PresenceList.btnDial_Click")
        Resume Next
Body:
        Dim sDig As String
        sDig = ""
        If Not m_DeviceT Is Nothing Then
            If Len(tsSearch.Text) > 0 Then
                ' Dials only when DigitsOnly leaves the text unchanged, meaning the text is all
                ' digits.
                If DigitsOnly(tsSearch.Text, False) = tsSearch.Text Then sDig = tsSearch.Text
            End If
        End If
        If Len(sDig) > 0 Then
            ' A call that is connected, held for transfer or in conference turns the dial into a
            ' transfer setup; otherwise a new call is made.
            Dim sConnId As String = m_DeviceT.GetConnectionId("Connected,HeldXfer,Conferenced")
            If Len(sConnId) > 0 Then
                m_DeviceT.SetupTransfer(sConnId, sDig)
            Else
                m_DeviceT.MakeCall(sDig, "")
            End If
        End If
        ' The box is cleared whether or not anything was dialled.
        tsSearch.Text = ""

    End Sub

    ''' <summary>
    ''' Orders ListViewItems whose Tag is a dbPacket, first by the group field and then by the sort
    ''' field.
    ''' </summary>
    Private Class PresenceComparer
        Implements IComparer

        Private m_Group As String = ""
        Private m_Sort As String = ""
        ''' <summary>
        ''' When set, blank sort values are ordered after filled ones, as blank groups always are.
        ''' </summary>
        Private m_BlankAtEnd As Boolean = False
        ''' <summary>
        ''' When set, the sort field is compared as a date, newest first.
        ''' </summary>
        Private m_Date As Boolean = False

        Public Sub New(sGroup As String, sSort As String)
            On Error GoTo ErrHandler
            GoTo Body
ErrHandler:
            dealerror(Err.Description & "  @  PresenceComparer.New")
            Resume Next
Body:
            m_BlankAtEnd = False
            m_Group = sGroup
            m_Sort = sSort
            ' "TEL" is an alias for the CURRENTTEL field, and only that field puts blanks last.
            If UCase(m_Sort) = "TEL" Then m_Sort = "CURRENTTEL"
            If UCase(m_Sort) = "LASTSPOKE" Then m_Date = True
            If m_Sort = "CURRENTTEL" Then m_BlankAtEnd = True
        End Sub

        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            On Error GoTo ErrHandler
            GoTo Body
ErrHandler:
            dealerror(Err.Description & "  @  PresenceComparer.Compare")
            Resume Next
Body:
            ' With neither a group nor a sort field, every pair compares equal.
            If m_Group.Length = 0 And m_Sort.Length = 0 Then Return 0
            Dim oItemX As ListViewItem = CType(x, ListViewItem)
            Dim oItemY As ListViewItem = CType(y, ListViewItem)
            Dim sX As String
            Dim sY As String
            If m_Group.Length > 0 Then
                sX = CType(oItemX.Tag, dbPacket).Value(m_Group, "")
                sY = CType(oItemY.Tag, dbPacket).Value(m_Group, "")
                ' Blank groups become "ZZZZZZZ" so that, under String.Compare, they fall after
                ' most real group names.
                If Len(sX) = 0 Then sX = "ZZZZZZZ"
                If Len(sY) = 0 Then sY = "ZZZZZZZ"
                ' Within the same group, the sort field decides.
                If sX <> sY Then Return String.Compare(sX, sY)
            End If
            If m_Date Then
                ' A missing date defaults to Now, so items with no value sort with the most recent
                ' ones.
                Dim dX As Date = CType(oItemX.Tag, dbPacket).Value(m_Sort, Now)
                Dim dY As Date = CType(oItemY.Tag, dbPacket).Value(m_Sort, Now)
                ' Arguments are reversed to give descending order, newest first.
                Return Date.Compare(dY, dX)
            End If
            sX = CType(oItemX.Tag, dbPacket).Value(m_Sort, "")
            sY = CType(oItemY.Tag, dbPacket).Value(m_Sort, "")
            If m_BlankAtEnd Then
                If Len(sX) = 0 Then sX = "ZZZZZZZ"
                If Len(sY) = 0 Then sY = "ZZZZZZZ"
            End If
            Return String.Compare(sX, sY)
        End Function
    End Class

    ''' <summary>
    ''' Keeps the professional look and adds a light blue outline around the selected button.
    ''' </summary>
    Public Class CustomRenderer
        Inherits ToolStripProfessionalRenderer

        Protected Overrides Sub OnRenderButtonBackground(e As ToolStripItemRenderEventArgs)
            MyBase.OnRenderButtonBackground(e)
            If e.Item.Selected Then
                e.Graphics.DrawRectangle(Pens.LightBlue, e.Item.ContentRectangle)
            End If
        End Sub
    End Class
End Class
