Imports UCClient

Partial Class PresenceList

    ''' <summary>
    ''' The selected peer becomes the one the toolbar and the action menu act on (Toolbar.Tag,
    ''' m_ActionId, m_ActionTel). A group header selects nobody.
    ''' </summary>
    Private Sub Grid_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Grid.SelectionChanged
        On Error GoTo ErrorHandler

        Dim Peer As dbPacket = Nothing
        If Grid.SelectedRows.Count > 0 Then Peer = Grid.SelectedRows(0).Tag
        If Not Peer Is Nothing AndAlso Peer.Value("Open", "@@@") <> "@@@" Then Peer = Nothing

        Toolbar.Tag = Peer
        If Peer Is Nothing Then
            m_ActionId = ""
            m_ActionTel = ""
        Else
            m_ActionId = Peer.Id
            m_ActionTel = Peer.Value("CurrentTel", "")
        End If
        tsMakeCall.Enabled = Len(m_ActionTel) > 0
        tsTransfer.Enabled = Len(m_ActionTel) > 0
        tsSendMsg.Enabled = Not Peer Is Nothing
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PresenceList.Grid_SelectionChanged")
        Resume Next
    End Sub

    ''' <summary>
    ''' The sort menu: the item's Tag names the column to sort by.
    ''' </summary>
    Private Sub mnuSort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSortAgentState.Click, mnuSortAvailability.Click, mnuSortDept.Click, mnuSortDirection.Click, mnuSortEquipment.Click, mnuSortLocation.Click, mnuSortName.Click, mnuSortState.Click, mnuSortTel.Click, mnuSortUserState.Click
        On Error GoTo ErrorHandler

        For Each mnu As ToolStripMenuItem In New ToolStripMenuItem() {mnuSortAgentState, mnuSortAvailability, mnuSortDept, mnuSortDirection, mnuSortEquipment, mnuSortLocation, mnuSortName, mnuSortState, mnuSortTel, mnuSortUserState}
            mnu.Checked = mnu Is sender
        Next
        GroupAndSort("", sender.Tag & "")
        SaveCustom()
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PresenceList.mnuSort_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' The group menu: the item's Tag names the column to group by; colNone, which no column
    ''' has, groups nothing.
    ''' </summary>
    Private Sub mnuGroup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuGroupAgentState.Click, mnuGroupAvailability.Click, mnuGroupDept.Click, mnuGroupDirection.Click, mnuGroupEquipment.Click, mnuGroupLocation.Click, mnuGroupNone.Click, mnuGroupState.Click, mnuGroupUserState.Click
        On Error GoTo ErrorHandler

        For Each mnu As ToolStripMenuItem In New ToolStripMenuItem() {mnuGroupAgentState, mnuGroupAvailability, mnuGroupDept, mnuGroupDirection, mnuGroupEquipment, mnuGroupLocation, mnuGroupNone, mnuGroupState, mnuGroupUserState}
            mnu.Checked = mnu Is sender
        Next
        GroupAndSort(sender.Tag & "", "")
        SaveCustom()
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PresenceList.mnuGroup_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows or hides the bottom panel; GroupAndSort lays the grid out for it.
    ''' </summary>
    Private Sub BottomToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BottomToolStripMenuItem.Click
        On Error GoTo ErrorHandler

        BottomToolStripMenuItem.Checked = Not BottomToolStripMenuItem.Checked
        GroupAndSort("", "")
        SaveCustom()
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PresenceList.BottomToolStripMenuItem_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' The search box filters the peers by name or number; header rows stay. The placeholder
    ''' (light grey) filters nothing. Typed digits can be dialled with btnDial.
    ''' </summary>
    Private Sub tsSearch_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tsSearch.TextChanged
        On Error GoTo ErrorHandler

        Dim sText As String = IIf(tsSearch.ForeColor = Color.LightGray, "", tsSearch.Text)
        Dim Packet As dbPacket
        For Each Row As DataGridViewRow In Grid.Rows
            Packet = Row.Tag
            If Packet Is Nothing OrElse Packet.Value("Open", "@@@") <> "@@@" Then Continue For
            ' Rows under a closed group or a closed user stay hidden.
            If Packet.Value("OpenUser", "3") = "2" Then Continue For
            Row.Visible = Len(sText) = 0 OrElse InStr(Packet.Value("Name", "") & " " & Packet.Value("CurrentTel", ""), sText, CompareMethod.Text) > 0
        Next
        btnDial.Enabled = Len(sText) > 0 AndAlso DigitsOnly(sText, False) = sText
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PresenceList.tsSearch_TextChanged")
        Resume Next
    End Sub
    ''' <summary>
    ''' The index of the column named so, whatever the case (m_Group and m_Sort hold the names in
    ''' capitals; Mono's grid, unlike .NET's, matches column names with case); -1 when none is.
    ''' </summary>
    Private Shared Function ColumnIndex(ByVal grd As DataGridView, ByVal sName As String) As Integer
        For Each col As DataGridViewColumn In grd.Columns
            If String.Equals(col.Name, sName, StringComparison.OrdinalIgnoreCase) Then Return col.Index
        Next
        Return -1
    End Function
End Class
