' Fills, filters and acts on the presence list (ListView1), and marshals calls that arrive on
' other threads onto the UI thread. Peer ids go from AddPeers to AddPeer, which records each one
' in the comma-terminated m_CustomIds list, builds a Peer and routes its Updated and Removed
' events into the shared Devices_Updated and Devices_Removed paths. RebuildRows clears the list
' and refills it from one of three sources, then calls GroupAndSort. TextFilter and IdFilter
' rebuild the list when needed and then prune its items. Drag-and-drop relies on DragOver storing
' the target number in m_DragTarget before DragDrop reads it. Each handler reports errors through
' DealError and resumes at the next statement.
Imports UCClient
Imports UCClient.Interfaces

Partial Public Class PresenceView2
    Inherits System.Windows.Forms.UserControl


#Region "Add Peers"
    ''' <summary>
    ''' Runs on the UI thread: a call from another thread is re-sent through Invoke and blocks until
    ''' it finishes. The comma list is split, and each piece goes to AddPeer, which handles
    ''' duplicates.
    ''' </summary>
    Public Sub AddPeers(ByVal sPeerIds As String)
        Dim aIds As Object()
        Dim sId As String

        On Error GoTo PROC_ERR

        If InvokeRequired Then
            Dim args() As Object = {sPeerIds}
            Invoke(New Delegate_AddPeer(AddressOf AddPeers), args)
            Exit Sub
        End If

        If Len(sPeerIds) = 0 Then Exit Sub

        aIds = sPeerIds.Split(",")
        For Each sId In aIds
            AddPeer(sId)
        Next

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  PresenceView.AddPeers")
        Resume Next

    End Sub

    Public Sub AddPeer(ByVal sId As String)
        Dim oPeer As UCClient.Peer
        Dim oRow As DataGridViewRow

        On Error GoTo PROC_ERR

        If InvokeRequired Then
            Dim args() As Object = {sId}
            Invoke(New Delegate_AddPeer(AddressOf AddPeer), args)
            Exit Sub
        End If

        ' m_CustomIds keeps entries as "id," so adding a leading comma makes every entry ",id,".
        ' With m_CustomIds "12,34," and sId "3", the search for ",3," in ",12,34," finds nothing,
        ' so "3" is not mistaken for part of "34".
        If InStr("," & m_CustomIds, "," & sId & ",") > 0 Then Exit Sub

        ' The id is recorded before the hide and validity checks, so a hidden or invalid peer is
        ' not tried again, and RebuildRows in CUSTOM mode will replay it.
        m_CustomIds = m_CustomIds & sId & ","
        oRow = New DataGridViewRow

        If Len(sId) = 0 Then Exit Sub

        oPeer = New UCClient.Peer(m_Device, sId, True)
        If IsTrue(oPeer.Value("Hide")) Or Not oPeer.Valid Then Exit Sub

        ' Sends the whole peer through Devices_Updated once, with "*" as the change list, before
        ' the handlers are attached. Later changes then arrive only through the Updated event.
        Peer_Updated(sId, oPeer, "*")
        AddHandler oPeer.Updated, AddressOf Peer_Updated
        AddHandler oPeer.Removed, AddressOf Peer_Removed

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  PresenceView.AddPeer")
        Resume Next

    End Sub

    ''' <summary>
    ''' Passes only valid peers on, by id, so they get the same duplicate check and hide check as
    ''' ids given as strings.
    ''' </summary>
    Public Sub AddPeer(ByVal _Peer As UCClient.Peer)

        On Error GoTo PROC_ERR

        If _Peer.Valid Then AddPeer(_Peer.Id)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  PresenceView.AddPeer2")
        Resume Next

    End Sub

    ''' <summary>
    ''' Routes peer removal into the device removal path, so peers and devices leave the list the
    ''' same way.
    ''' </summary>
    Private Sub Peer_Removed(ByVal sEntityId As String)
        On Error GoTo PROC_ERR

        Devices_Removed(sEntityId)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.Peer_Removed")
        Resume Next

    End Sub

    Private Sub Peer_Updated(ByVal sEntityId As String, ByVal Packet As UCClient.dbPacket, ByVal sChanges As String)
        On Error GoTo PROC_ERR

        Devices_Updated(sEntityId, Packet, sChanges)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.Peer_Updated")
        Resume Next

    End Sub

#End Region

    ''' <summary>
    ''' Stores the uppercased keys in m_Group and m_Sort, strips a "COL" prefix ("colName" becomes
    ''' "NAME"), then sorts, redraws and ticks the matching menu items. An empty list exits before
    ''' anything is stored.
    ''' </summary>
    Public Sub GroupAndSort(ByVal sGroupBy As String, ByVal sSortBy As String)
        Dim sGroupOptions As String = ",,,"
        Dim sSortOptions As String = ",,,"

        On Error GoTo PROC_ERR

        If ListView1.Items.Count = 0 Then Exit Sub

        m_Group = UCase(sGroupBy)
        m_Sort = UCase(sSortBy)

        If UCase(Strings.Left(m_Sort, 3)) = "COL" Then m_Sort = Mid(m_Sort, 4)
        If UCase(Strings.Left(m_Group, 3)) = "COL" Then m_Group = Mid(m_Group, 4)
        ' Grouping and sorting on the same key would add nothing, so sorting falls back to
        ' CURRENTTEL. For example, "Department" for both keys sorts by CURRENTTEL.
        If m_Group = m_Sort Then m_Sort = "CURRENTTEL"

        Sort(m_Group, m_Sort)
        Redraw()

        mnuGroupDept.Checked = False
        mnuGroupNone.Checked = False
        mnuGroupEquipment.Checked = False
        mnuGroupLocation.Checked = False

        mnuSortName.Checked = False
        mnuSortShortName.Checked = False

        ' Only NAME ticks the Name item; every other sort key, CURRENTTEL included, ticks the
        ' short-name item.
        Select Case UCase(m_Sort)
            Case "NAME" : mnuSortName.Checked = True
            Case Else : mnuSortShortName.Checked = True
        End Select

        Select Case UCase(m_Group)
            Case "DEPARTMENT" : mnuGroupDept.Checked = True
            ' EQUIPMENT and TENANT share one menu item, and any unknown group key shows as None.
            Case "EQUIPMENT", "TENANT" : mnuGroupEquipment.Checked = True
            Case "LOCATION" : mnuGroupLocation.Checked = True
            Case Else : mnuGroupNone.Checked = True
        End Select

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.GroupAndSort")
        Resume Next

    End Sub

    ''' <summary>
    ''' The list is owner-drawn only in Tile view with operator mode on, and double-buffering
    ''' follows owner drawing. ChangePicture applies the same rule, so the two must stay in step.
    ''' </summary>
    Public Sub ChangeView(ByVal iView As View)
        On Error GoTo PROC_ERR

        ListView1.View = iView
        ListView1.OwnerDraw = (iView = View.Tile) And m_OperatorMode
        SetDoubleBuffered(ListView1.OwnerDraw)
        Redraw()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.ChangeView")
        Resume Next

    End Sub

    Public Sub SetDoubleBuffered(ByVal bEnabled As Boolean)
        Dim oProp As Reflection.PropertyInfo

        On Error GoTo PROC_ERR

        ' DoubleBuffered is a protected member of Control, so it is reached through reflection
        ' with NonPublic binding.
        oProp = GetType(Control).GetProperty("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        ' In a terminal server session double-buffering is always turned off, whatever the caller
        ' asks for.
        If SystemInformation.TerminalServerSession Then bEnabled = False

        oProp.SetValue(Me.ListView1, bEnabled, Nothing)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.SetDoubleBuffered")
        Resume Next

    End Sub

    Public Sub ChangePicture(ByVal sPictureType As String)

        On Error GoTo PROC_ERR

        m_PictureType = sPictureType
        m_PictureSimple = m_PictureType

        ' The comparison is case-sensitive. "OPERATOR" or "ALL" turns on operator mode and forces
        ' the simple picture to "STATE"; any other type is used as the simple picture as it is.
        m_OperatorMode = (m_PictureType = "OPERATOR") Or (m_PictureType = "ALL")
        If m_OperatorMode Then m_PictureSimple = "STATE"

        Me.ListView1.OwnerDraw = (Me.ListView1.View = View.Tile) And m_OperatorMode
        SetDoubleBuffered(Me.ListView1.OwnerDraw)

        Redraw()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.ChangePicture")
        Resume Next

    End Sub

    ''' <summary>
    ''' Filters the list incrementally. When the new text contains the old text, the current items
    ''' already include every match, so they are only pruned. Otherwise the list is rebuilt first.
    ''' For example, going from "sm" to "smi" prunes only, while going from "smi" to "sm" rebuilds.
    ''' Clearing the text to "" rebuilds, and nothing is then removed, because InStr with an empty
    ''' search string returns 1.
    ''' </summary>
    Public Sub TextFilter(ByVal sText As String)
        Dim oItem As ListViewItem

        On Error GoTo PROC_ERR

        If m_SearchText = sText Then Exit Sub
        If InStr(sText, m_SearchText, CompareMethod.Text) = 0 Then
            m_SearchText = sText
            RebuildRows()
        End If

        Me.ListView1.SuspendLayout()
        Me.ListView1.BeginUpdate()
        m_SearchText = sText
        For Each oItem In Me.ListView1.Items
            ' Matching is case-insensitive and checks only the item's Text.
            If InStr(oItem.Text, sText, CompareMethod.Text) = 0 Then oItem.Remove()
        Next
        Me.ListView1.EndUpdate()
        Me.ListView1.ResumeLayout(True)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.TextFilter")
        Resume Next

    End Sub

    ''' <summary>
    ''' Sets a page restriction: it clears the text search, rebuilds, and then removes every item
    ''' whose tag id is not found, case-insensitively, in m_PageIds. Passing the same id string
    ''' again does nothing.
    ''' </summary>
    Public Sub IdFilter(ByVal sIds As String)
        Dim oItem As ListViewItem

        On Error GoTo PROC_ERR

        If m_PageIds = sIds Then Exit Sub

        m_PageIds = sIds
        m_SearchText = ""

        Me.ListView1.BeginUpdate()
        RebuildRows()
        For Each oItem In ListView1.Items
            If InStr(m_PageIds, oItem.Tag.id, CompareMethod.Text) = 0 Then oItem.Remove()
        Next
        Me.ListView1.EndUpdate()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.IdFilter")
        Resume Next

    End Sub

    ''' <summary>
    ''' Rebuilds every row. The sorter is removed while rows go in, and m_NoRedraw stays True until
    ''' population ends. GroupAndSort then puts the stored grouping back and redraws, unless the
    ''' list is empty.
    ''' </summary>
    Public Sub RebuildRows()
        Dim oPacket As dbPacket
        Dim oDevice As dbPacket
        Dim oUser As dbPacket
        Dim oPeer As UCClient.dbPacket
        Dim aIds() As String
        Dim sId As String

        On Error GoTo PROC_ERR

        m_NoRedraw = True
        ListView1.ListViewItemSorter = Nothing
        Me.ListView1.SuspendLayout()
        Me.ListView1.BeginUpdate()
        Me.ListView1.Items.Clear()
        If UCase(m_EntityType) = "CUSTOM" Then

            ' m_CustomIds is emptied before replaying, so AddPeer's duplicate test does not reject
            ' each id. AddPeer appends each accepted id again, and empty pieces from the trailing
            ' comma are skipped.
            aIds = m_CustomIds.Split(",")
            m_CustomIds = ""
            For Each sId In aIds
                If Len(sId) <> 0 Then AddPeer(sId)
            Next

        ElseIf m_FirstParty Or InStr(Command, "Demo1", CompareMethod.Text) Then

            oPacket = m_Device.GetPeers(New dbFilter("PeerType", m_EntityType))
            m_CustomIds = ""
            For Each oPeer In oPacket.SubPackets

                ' An m_Page of 1 or less means no paging, so every peer is added. Otherwise a peer
                ' is added only when its id occurs in m_PageIds.
                If m_Page <= 1 OrElse (InStr(m_PageIds, oPeer.Id) <> 0) Then _
                    AddPeer(oPeer.Id)

            Next

        Else

            ' Otherwise the cached devices and users are used. m_EntityType2 "USER" skips devices
            ' and "DEVICE" skips users, and packets flagged Hide are left out.
            If Not (m_Devices Is Nothing) AndAlso m_EntityType2 <> "USER" Then
                For Each oDevice In m_Devices
                    If m_Page <= 1 OrElse (InStr(m_PageIds, oDevice.Id) <> 0) Then
                        If IsTrue(oDevice.Value("Hide")) Then Continue For
                        Devices_Added(oDevice.Id, oDevice)
                    End If
                Next
            End If

            If Not (m_Users Is Nothing) AndAlso m_EntityType2 <> "DEVICE" Then
                For Each oUser In m_Users
                    If m_Page <= 1 OrElse (InStr(m_PageIds, oUser.Id) <> 0) Then
                        If IsTrue(oUser.Value("Hide")) Then Continue For
                        Users_Added(oUser.Id, oUser)
                    End If
                Next
            End If

        End If

        m_NoRedraw = False
        GroupAndSort(m_Group, m_Sort)

        ListView1.EndUpdate()
        ListView1.ResumeLayout()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.TextFilter")
        Resume Next

    End Sub

    ''' <summary>
    ''' The Object parameter fits a thread-pool callback. The method waits two seconds on the
    ''' calling thread, then posts a click on the tsAll page button to the UI thread without waiting
    ''' for it.
    ''' </summary>
    Public Sub DelayedSort(ByVal state As Object)
        On Error GoTo PROC_ERR

        Threading.Thread.Sleep(2000)
        BeginInvoke(New EventHandler(AddressOf tsPage_Click), Me.tsAll, Nothing)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.DelayedSort")
        Resume Next
    End Sub

#Region "Drag and Drop"
    Private Sub PresenceView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter

        On Error GoTo PROC_ERR


        ' Clears any target left from an earlier drag, so a drop is never sent to a stale number.
        m_DragTarget = ""

PROC_EXIT:
        Exit Sub
PROC_ERR:
        DealError(Err.Description & " @ PresenceView.DragEnter")
        Resume Next
    End Sub

    ''' <summary>
    ''' A call dragged over a peer targets the peer's current number; a drop is allowed only
    ''' there.
    ''' </summary>
    Private Sub PresenceView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver
        On Error GoTo PROC_ERR

        m_DragTarget = ""
        ' Drag coordinates are in screen space and are converted to list-client space for the hit
        ' test.
        Dim oPoint As Point = ListView1.PointToClient(New Point(e.X, e.Y))
        Dim oItem As ListViewItem = ListView1.GetItemAt(oPoint.X, oPoint.Y)
        If Not oItem Is Nothing AndAlso Not oItem.Tag Is Nothing Then m_DragTarget = CType(oItem.Tag, dbPacket).Value("CurrentTel", "")
        ' Move is allowed only when the item under the pointer has a non-empty CurrentTel and the
        ' drag carries a dbPacket. Both conditions are always evaluated.
        e.Effect = IIf(Len(m_DragTarget) > 0 And e.Data.GetDataPresent(GetType(dbPacket)), DragDropEffects.Move, DragDropEffects.None)

PROC_EXIT:
        Exit Sub
PROC_ERR:
        DealError(Err.Description & " @ PresenceView.DragOver")
        Resume Next
    End Sub

    ''' <summary>
    ''' Acts on the dragged call according to its State, using the number DragOver left in
    ''' m_DragTarget. RINGING deflects, and HELD or HELDXFER transfers blind. CONNECTED transfers
    ''' blind unless ContextDrag is set. With ContextDrag set, ShowActions chooses from the target's
    ''' actions, and when ShowActions is off nothing happens. Other states are ignored.
    ''' </summary>
    Private Sub PresenceView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Dim pDrag As dbPacket
        Dim oItem As ListViewItem
        Dim oPoint As Point

        On Error GoTo PROC_ERR


        If e.Data.GetDataPresent(GetType(dbPacket)) Then

            pDrag = e.Data.GetData(GetType(dbPacket))
            If (pDrag IsNot Nothing) AndAlso (Len(pDrag.Id) > 0) Then

                Select Case pDrag.Value("State")

                    Case "RINGING"
                        m_DeviceT.Deflect(pDrag.Id, m_DragTarget)
                        Exit Sub

                    Case "CONNECTED"
                        If Not ContextDrag Then
                            m_DeviceT.TransferBlind(pDrag.Id, m_DragTarget)
                            Exit Sub
                        ElseIf ShowActions Then
                            ' Subtracting the list's screen origin from the drop point converts it
                            ' to list-client coordinates, the same result as PointToClient.
                            oItem = ListView1.GetItemAt(e.X - ListView1.PointToScreen(New Point(0, 0)).X, e.Y - ListView1.PointToScreen(New Point(0, 0)).Y)
                            If oItem Is Nothing Then Exit Sub
                            mnuContext.Tag = oItem.Tag
                            ' Recomputes the context-menu actions for the drop target. Which menu
                            ' items end up enabled decides the transfer: only Make Call sets up a
                            ' consult transfer, only Transfer transfers blind, and anything else
                            ' shows the menu.
                            RedrawActions(m_Device.State, oItem.Tag, True)
                            If mnuMakeCall.Enabled = True And mnuTransfer.Enabled = False Then
                                m_DeviceT.SetupTransfer(pDrag.Id, m_DragTarget)
                            ElseIf mnuMakeCall.Enabled = False And mnuTransfer.Enabled = True Then
                                m_DeviceT.TransferBlind(pDrag.Id, m_DragTarget)
                            Else
                                oPoint = oItem.Position
                                Dim oRect As Rectangle = Me.ListView1.GetItemRect(oItem.Index)
                                oPoint = New Point(oRect.Left, oRect.Bottom)
                                ' The menu is shown relative to the user control, so the item
                                ' rectangle, measured in list coordinates, is shifted down by the
                                ' list's Top.
                                oPoint.Y = oPoint.Y + Me.ListView1.Top
                                mnuContext.Show(Me, oPoint, ToolStripDropDownDirection.BelowRight)
                            End If
                            Exit Sub
                        End If


                    Case "HELD", "HELDXFER"
                        m_DeviceT.TransferBlind(pDrag.Id, m_DragTarget)
                        Exit Sub

                End Select
            End If
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.DragDrop")
        Resume Next

    End Sub
#End Region

    ''' <summary>
    ''' Switches to the toolbar page whose tagged packet has a DDI equal to the called number, and
    ''' clicks only the first match. A repeat of the last number on the same connection is dropped
    ''' before marshalling, and the hop to the UI thread is asynchronous.
    ''' </summary>
    Public Sub SearchCalled(ByVal ConnId As String, ByVal sCalled As String)
        Dim oButton As ToolStripItem

        On Error GoTo PROC_ERR

        If Len(sCalled) = 0 Then Exit Sub
        If sCalled = m_LastDdi And ConnId = m_LastDdiId Then Exit Sub

        If InvokeRequired Then
            Dim args() As Object = {ConnId, sCalled}
            BeginInvoke(New Delegate_SearchCalled(AddressOf SearchCalled), args)
            Exit Sub
        End If

        m_LastDdi = sCalled
        m_LastDdiId = ConnId
        For Each oButton In Me.Toolbar.Items
            If oButton.Tag Is Nothing Then Continue For
            If CType(oButton.Tag, dbPacket).Value("DDI") = sCalled Then
                tsPage_Click(oButton, Nothing)
                Exit Sub
            End If
        Next

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.SearchCalled")
        Resume Next

    End Sub

    ''' <summary>
    ''' Returns the Name of the first selected row's packet, or "" when nothing is selected or the
    ''' packet is missing or invalid.
    ''' </summary>
    Public Function GetSuggestionText(ByVal sStart As String) As String
        Dim oPeer As UCClient.dbPacket

        On Error GoTo PROC_ERR

        If ListView1.SelectedItems.Count = 0 Then Return ""

        oPeer = ListView1.SelectedItems(0).Tag
        If oPeer Is Nothing OrElse oPeer.Valid = False Then Return ""

        Return oPeer.Value("Name")

PROC_EXIT:
        Exit Function

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.GetSuggestionText")
        Resume Next

    End Function

    ''' <summary>
    ''' Returns the first selected row's tag with no validity check, or Nothing when nothing is
    ''' selected.
    ''' </summary>
    Public Function GetSuggestionPeer() As UCClient.dbPacket

        On Error GoTo PROC_ERR

        If ListView1.SelectedItems.Count = 0 Then Return Nothing

        Return ListView1.SelectedItems(0).Tag

PROC_EXIT:
        Exit Function

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.GetSuggestionPeer")
        Resume Next

    End Function

    ''' <summary>
    ''' Returns the same CurrentTel field that drag-and-drop uses as its target.
    ''' </summary>
    Public Function GetSuggestionTel() As String
        Dim oPeer As UCClient.dbPacket

        On Error GoTo PROC_ERR

        If ListView1.SelectedItems.Count = 0 Then Return ""

        oPeer = ListView1.SelectedItems(0).Tag
        If oPeer Is Nothing OrElse oPeer.Valid = False Then Return ""

        Return oPeer.Value("CurrentTel")

PROC_EXIT:
        Exit Function

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.GetSuggestionTel")
        Resume Next

    End Function

    ''' <summary>
    ''' Imitates a key press by sending key-down and key-up messages with key code kUpDown to the
    ''' list. For key-up, 0 minus 1073741824 (2^30) is 0xC0000000 as a 32-bit value, which sets bits
    ''' 31 and 30 of lParam, the transition-state and previous-key-state bits.
    ''' </summary>
    Public Sub MoveUpDown(ByVal kUpDown As Integer, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim lpos As Integer
        Dim j As Boolean
        Dim oItem As ListViewItem

        On Error GoTo PROC_ERR

        lpos = 0
        SendMessage(ListView1.Handle, WM_KEYDOWN, kUpDown, lpos)
        SendMessage(ListView1.Handle, WM_KEYUP, kUpDown, lpos - 1073741824)

        ' With several rows selected, the key is sent a second time. The loop below then keeps
        ' only the first selected row selected.
        If ListView1.SelectedItems.Count > 1 Then
            SendMessage(ListView1.Handle, WM_KEYDOWN, kUpDown, lpos)
            SendMessage(ListView1.Handle, WM_KEYUP, kUpDown, lpos - 1073741824)
        End If

        If ListView1.SelectedItems.Count > 1 Then
            j = True
            For Each oItem In ListView1.SelectedItems
                oItem.Selected = j
                j = False
            Next
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.MoveUpDown")
        Resume Next

    End Sub

    ''' <summary>
    ''' Adds rows from another view's filtered list through Devices_Added, with m_NoRedraw held
    ''' True. Existing rows are not cleared first, and m_CustomIds is emptied.
    ''' </summary>
    Public Sub CopyItems(ByVal MasterView As PresenceView2, ByVal sType As String, ByVal sList As String)
        Dim oPeer As UCClient.dbPacket
        Dim oPacket As UCClient.dbPacket

        On Error GoTo PROC_ERR

        oPacket = MasterView.GetFilteredList(sType, sList)
        m_CustomIds = ""
        m_NoRedraw = True
        For Each oPeer In oPacket.SubPackets
            Devices_Added(oPeer.Id, oPeer)
        Next
        m_NoRedraw = False

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.CopyItems")
        Resume Next

    End Sub

    Public Function GetFilteredList(ByVal sType As String, ByVal sList As String) As UCClient.dbPacket
        Dim oItem As ListViewItem
        Dim oPeer As UCClient.dbPacket
        Dim oResult As New UCClient.dbPacket("List")

        On Error GoTo PROC_ERR

        ' Wraps the list in commas so that whole values match case-insensitively. With "Sales,IT"
        ' the list becomes ",Sales,IT,", and a value "it" matches as ",it,".
        sList = "," & sList & ","
        ' Without cached devices, the rows currently shown are scanned instead. Cached users are
        ' always scanned when present. Matches are appended as Clone() results.
        If m_Devices Is Nothing Then
            For Each oItem In ListView1.Items
                oPeer = oItem.Tag
                If InStr(sList, "," & oPeer.Value(sType) & ",", CompareMethod.Text) <> 0 Then oResult.Append(oPeer.Clone())
            Next
        Else
            For Each oPeer In m_Devices
                If InStr(sList, "," & oPeer.Value(sType) & ",", CompareMethod.Text) <> 0 Then oResult.Append(oPeer.Clone())
            Next
        End If
        If Not m_Users Is Nothing Then
            For Each oPeer In m_Users
                If InStr(sList, "," & oPeer.Value(sType) & ",", CompareMethod.Text) <> 0 Then oResult.Append(oPeer.Clone())
            Next
        End If


PROC_EXIT:
        ' Execution falls through to this label after the loops, so the accumulated list is
        ' returned from here.
        Return oResult

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.GetFilteredList")
        Resume Next

    End Function

#Region "Actions"
    ''' <summary>
    ''' Makes the row under the cursor the only selection, or keeps the current selection when no
    ''' row is hit. It then needs the session's "Control" policy, refreshes the actions for that row
    ''' and triggers Make Call as if the menu item were clicked.
    ''' </summary>
    Private Sub PresenceView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        Dim oPoint As Point
        Dim oItem, oHitItem As ListViewItem

        On Error GoTo PROC_ERR

        oPoint = ListView1.PointToClient(New Point(Cursor.Position.X, Cursor.Position.Y))
        oHitItem = ListView1.GetItemAt(oPoint.X, oPoint.Y)
        If Not (oHitItem Is Nothing) Then
            For Each oItem In ListView1.SelectedItems
                oItem.Selected = False
            Next
            oHitItem.Selected() = True
        End If

        If ListView1.SelectedItems.Count = 0 Then Exit Sub
        If Not UCClientUi.gSession.HasPolicy("Control") Then Exit Sub
        mnuContext.Tag = ListView1.SelectedItems(0).Tag
        RedrawActions(m_Device.State, ListView1.SelectedItems(0).Tag, False)
        tsAction_Click(Me.mnuMakeCall, Nothing)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.DoubleClick")
        Resume Next

    End Sub

#End Region

    ''' <summary>
    ''' Any toolbar item added or removed reruns the resize layout.
    ''' </summary>
    Private Sub Toolbar_ItemChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemEventArgs) Handles Toolbar.ItemRemoved, Toolbar.ItemAdded
        On Error GoTo PROC_ERR

        Toolbar_Resize(Nothing, Nothing)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.Toolbar_ItemChanged")
        Resume Next
    End Sub

    Private Sub Toolbar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Toolbar.Paint

        On Error GoTo PROC_ERR

        ' Draws a light-blue rule two pixels above the toolbar's bottom edge, across its full
        ' width.
        e.Graphics.DrawLine(Pens.LightBlue, 0, Toolbar.Height - 2, Toolbar.Width + 1, Toolbar.Height - 2)


PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceView.Toolbar_Paint")
        Resume Next
    End Sub
End Class
