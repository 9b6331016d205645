' Shows a grid of group header rows, member rows and, in combined view, device rows nested under
' user rows, and lets the user fold and unfold them. A header row is any row whose packet has an
' "Open" value (Y or N). A nested row carries an "OpenUser" value: 0 or 1 on a user row, 2
' (hidden) or 3 (shown) on its device rows. GroupAndSort rebuilds the headers, sorts, nests
' devices and restores visibility, keeping closed groups in m_Closed and opened users in
' m_OpenUser so later calls and clicks keep that state. The other handlers lay out the toolbars
' and run the search box, and each one sends errors to DealError and resumes at the next line.
Partial Public Class PresenceList
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' A left click on a header flips its Open value and shows or hides the rows up to the next
    ''' header. A left click in column 2 of a user row flips only that user's device rows. A right
    ''' click on a non-header row opens the context menu, but only while a device is selected.
    ''' </summary>
    Private Sub Grid_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles Grid.CellMouseClick
        Dim RowOpen As Boolean
        Dim Rect As Rectangle
        Dim Packet As UCClient.dbPacket

        On Error GoTo PROC_ERR

        ' Row index -1 is the column header, which has no packet.
        If e.RowIndex < 0 Then GoTo PROC_EXIT

        Packet = Grid.Rows(e.RowIndex).Tag

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If Packet.Value("Open") = "Y" Then
                ' The highlighted icon is used when the click lands on the picture cell, because
                ' the pointer is still over it, as in Grid_CellMouseEnter.
                Grid.Rows(e.RowIndex).Cells(colPicture.Index).Value = IIf(e.ColumnIndex = colPicture.Index, My.Resources.TreeClosedHi, My.Resources.TreeClosed)
                Packet.Value("Open") = "N"
                RowOpen = False
            ElseIf Packet.Value("Open") = "N" Then
                Grid.Rows(e.RowIndex).Cells(colPicture.Index).Value = IIf(e.ColumnIndex = colPicture.Index, My.Resources.TreeOpenHi, My.Resources.TreeOpen)
                Packet.Value("Open") = "Y"
                RowOpen = True
            Else
                If e.ColumnIndex = 2 Then
                    ' The "@@@" default keeps rows without OpenUser from matching. Only user rows
                    ' that GroupAndSort gave at least one device row hold 0 or 1.
                    If Packet.Value("OpenUser", "@@@") = "0" Or Packet.Value("OpenUser", "@@@") = "1" Then
                        Packet.Value("OpenUser") = IIf(Packet.Value("OpenUser") = "1", "0", "1")
                        RowOpen = IsTrue(Packet.Value("OpenUser"))
                        ' m_OpenUser is a comma-wrapped list of names. Example: ",bob,amy," with
                        ' amy closing gives ",bob,", and joe opening then gives ",bob,joe,".
                        m_OpenUser = Replace(m_OpenUser, "," & Packet.Value("ShortName") & ",", ",") & IIf(RowOpen, Packet.Value("ShortName") & ",", "")
                        ' Device rows sit directly after their user. The run ends at the first row
                        ' whose OpenUser is below 2, because Val("") is 0 for users and plain
                        ' rows.
                        For i As Integer = e.RowIndex + 1 To Grid.RowCount - 1
                            Packet = Grid.Rows(i).Tag
                            If Val(Packet.Value("OpenUser", "0")) < 2 Then Exit For
                            Packet.Value("OpenUser") = IIf(RowOpen, "3", "2")
                            Grid.Rows(i).Visible = RowOpen
                            RedrawRow(Grid.Rows(i))
                        Next
                        RedrawRow(Grid.Rows(e.RowIndex))
                    End If
                End If
                ' Leaving here skips the header loop below, which would otherwise change row
                ' visibility again.
                Exit Sub
            End If

            ' Every row up to the next header (the next packet with an Open value) follows the
            ' header's new state.
            For i As Integer = e.RowIndex + 1 To Grid.RowCount - 1
                Packet = Grid.Rows(i).Tag
                If Packet.Value("Open", "@@@") <> "@@@" Then Exit For
                Grid.Rows(i).Visible = RowOpen
            Next
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then

            If m_DeviceT Is Nothing Then GoTo PROC_EXIT                 'If no device selected then too bad
            If Packet.Value("Open") = "Y" Then GoTo PROC_EXIT                 'If this is group header row then too bad
            If Packet.Value("Open") = "N" Then GoTo PROC_EXIT

            If e.Button = Windows.Forms.MouseButtons.Right Then
                Grid.Rows(e.RowIndex).Selected = True
                ' Called directly so that selection-dependent state is updated before the menu
                ' opens.
                Grid_SelectionChanged(Me, e)

                Rect = Grid.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
                ' Menu item handlers read the clicked row's packet from the menu Tag.
                mnuContext.Tag = Grid.Rows(e.RowIndex).Tag
                ' The menu position is the cell's rectangle plus the mouse offset inside that
                ' cell.
                mnuContext.Show(Grid, New Point(Rect.Left + e.X, Rect.Top + e.Y - 14), ToolStripDropDownDirection.Right)
            End If


        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceList.Grid_CellMouseClick")
        ' Resume Next continues with the line after the one that failed.
        Resume Next
    End Sub

    ''' <summary>
    ''' Swaps a header's tree icon for its highlighted variant while the pointer is over the picture
    ''' cell. Grid_CellMouseLeave swaps it back.
    ''' </summary>
    Private Sub Grid_CellMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellMouseEnter
        Dim Packet As UCClient.dbPacket
        On Error GoTo PROC_ERR

        If e.RowIndex < 0 Then GoTo PROC_EXIT
        Packet = Grid.Rows(e.RowIndex).Tag

        If e.ColumnIndex <> colPicture.Index Then GoTo PROC_EXIT

        If Packet.Value("Open") = "Y" Then           'Change unselected icon fore group header row
            Grid.Rows(e.RowIndex).Cells(colPicture.Index).Value = My.Resources.TreeOpenHi
        ElseIf Packet.Value("Open") = "N" Then       'Change unselected icon fore group header row
            Grid.Rows(e.RowIndex).Cells(colPicture.Index).Value = My.Resources.TreeClosedHi
        Else
            Exit Sub                                 'Exit if not the right type of row
        End If


PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  Grid_CellMouseEnter")
        Resume Next
    End Sub

    Private Sub Grid_CellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellMouseLeave
        Dim Packet As UCClient.dbPacket
        On Error GoTo PROC_ERR

        If e.RowIndex < 0 Then GoTo PROC_EXIT
        Packet = Grid.Rows(e.RowIndex).Tag

        If e.ColumnIndex <> colPicture.Index Then GoTo PROC_EXIT

        If Packet.Value("Open") = "Y" Then           'Change unselected icon fore group header row
            Grid.Rows(e.RowIndex).Cells(colPicture.Index).Value = My.Resources.TreeOpen
        ElseIf Packet.Value("Open") = "N" Then       'Change unselected icon fore group header row
            Grid.Rows(e.RowIndex).Cells(colPicture.Index).Value = My.Resources.TreeClosed
        Else
            Exit Sub                                 'Exit if not the right type of row
        End If


PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  Grid_CellMouseLeave")
        Resume Next
    End Sub

    ''' <summary>
    ''' Empty arguments keep the previous group and sort settings. Header rows sort first within
    ''' their group because their column 0 key ends in "-A000" and member rows end in "-A001".
    ''' </summary>
    Public Sub GroupAndSort(ByVal sGroupBy As String, ByVal sSortBy As String)

        ' Every list here is built as ",,,A,,,B,,," so a name is found only with sig on both
        ' sides.
        Const sig = ",,,"
        Dim gGroup As String
        Dim gAll As String
        Dim sAll As String
        Dim AllGroups As String
        Dim CombineGroups As Boolean
        Dim sClosed As String
        Dim r As DataGridViewRow
        Dim s3 As String
        Dim [lib] As Integer
        Dim rr As DataGridViewRow
        Dim s1 As String
        Dim Packet As UCClient.dbPacket
        Dim RowOpen As Boolean

        On Error GoTo PROC_ERR

        gAll = ",,,"
        AllGroups = ",,,"
        sAll = ",,,"


        CombineGroups = m_View = "COMBINED"
        ' Same rule as in PresenceList_Resize: the grid takes over the panel's 70 pixels when the
        ' peer panel is hidden.
        If Not gSession Is Nothing AndAlso (BottomToolStripMenuItem.CheckState = CheckState.Checked And gSession.HasPolicy("OtherHistory")) Then
            pnlPeer.Visible = True
            Grid.Height = pnlPeer.Top - Grid.Top
        Else
            Grid.Height = pnlPeer.Top - Grid.Top + 70
            pnlPeer.Visible = False
        End If

        If Len(sGroupBy) > 0 Then m_Group = UCase(sGroupBy)
        If Len(sSortBy) > 0 Then m_Sort = UCase(sSortBy)
        ' Grouping and sorting on the same column falls back to sorting by COLNAME.
        If m_Group = m_Sort Then m_Sort = "COLNAME"

        Dim GroupColumn As Boolean = Len(m_Group) > 0
        ' A group column that is not in the grid turns grouping off.
        If ColumnIndex(Grid, m_Group) < 0 Then GroupColumn = False

        Dim i As Integer = 0
        ' This first pass deletes Clone rows left by an earlier combined view, collects existing
        ' header groups into gAll, and gives each member row its group sort key. i is not advanced
        ' after a removal because the next row moves into slot i.
        Do While i <= Grid.RowCount - 1

            'PATCH
            'Patch to remove duplicate rows!
            If Grid.Rows(i).Cells(0).Tag = "Clone" Then
                Grid.Rows.RemoveAt(i)
            Else
                'Find all peer groups
                gGroup = CStr(DirectCast(Grid.Rows(i).Tag, UCClient.dbPacket).Value("Group", ""))
                If Len(gGroup) > 0 Then             'Collect all groups we find because of peer
                    gAll = gAll & gGroup & sig

                ElseIf GroupColumn Then          'If this column is a group then save values

                    gGroup = Grid.Rows(i).Cells(ColumnIndex(Grid, m_Group)).Value
                    ' Rows with a blank group value go under "ZZZZZZ", which is shown as "(None)"
                    ' when its header is created.
                    If Len(gGroup) = 0 Then gGroup = "ZZZZZZ"
                    Grid.Rows(i).Cells(0).Value = UCase(gGroup) & "-A001"

                    ' A text-compare search stops the same group from being added twice with
                    ' different case.
                    If InStr(AllGroups, sig & gGroup & sig, CompareMethod.Text) = 0 Then
                        AllGroups = AllGroups & gGroup & sig
                    End If
                Else
                    ' With no grouping, the key is cleared so that it does not affect the sort.
                    Grid.Rows(i).Cells(0).Value = ""
                End If
                i += 1
            End If
        Loop


        ' Keeps every group that has member rows. The last pass deletes headers whose group is not
        ' in this list.
        Dim tAllGroups As String = AllGroups

        ' Strips the leading sig and then takes one name at a time. Example: ",,,Sales,,,Ops,,,"
        ' gives "Sales", leaving "Ops,,,". Groups that already have a header are removed from
        ' AllGroups so that no second header is made.
        gAll = Mid$(gAll, 4)
        Do While Len(gAll) > 0
            gGroup = Mid$(gAll, 1, InStr(gAll & sig, sig) - 1)
            gAll = Mid$(gAll, InStr(gAll & sig, sig) + 3) 'Next

            If InStr(AllGroups, sig & gGroup & sig, CompareMethod.Text) > 0 Then
                AllGroups = AllGroups.Replace(sig & gGroup & sig, sig)

            End If
        Loop

        ' Creates one header row for each group still in AllGroups.
        AllGroups = Mid$(AllGroups, 4)
        Do While Len(AllGroups) > 0
            gGroup = Mid$(AllGroups, 1, InStr(AllGroups & sig, sig) - 1)
            AllGroups = Mid$(AllGroups, InStr(AllGroups & sig, sig) + 3) 'Next

            r = New DataGridViewRow
            r.CreateCells(Grid)
            r.Cells(0).Value = UCase(gGroup) & "-A000"
            ' A group listed in m_Closed from the previous call starts closed ("N"). Any other
            ' group starts open ("Y").
            sClosed = IIf(InStr(m_Closed, sig & gGroup & sig, CompareMethod.Text) <> 0, "N", "Y")
            r.Cells(1).Value = Resources.resBlank

            r.Cells(2).Value = IIf(sClosed = "N", My.Resources.TreeClosed, My.Resources.TreeOpen)
            ' The Open value is what marks this row as a header to every other handler.
            Dim p As New UCClient.dbPacket("Row", "Open=" & sClosed)
            p.Value("Group", True) = gGroup
            ' The real group name is already stored in the packet, so only the displayed text is
            ' translated.
            If gGroup = "ZZZZZZ" Then gGroup = gTranslate.Translate("(None)")
            r.Cells(colName.Index).Value = gGroup
            r.Tag = p
            r.DefaultCellStyle = StyleGroup
            Grid.Rows.Add(r)
        Loop

        Grid.Sort(New PresenceComparer(m_Group, m_Sort))

        ' sAll collects device names already moved under some user. A later user listing the same
        ' device gets a Clone row instead.
        sAll = ","
        ' Combined view: each USER row pulls the device rows named in its CurrentTel and
        ' RegisteredDevices into the rows right below it. i is advanced past each inserted row so
        ' that they are not scanned as users.
        If CombineGroups Then
            i = 0
            Do While i <= Grid.RowCount - 1
                Packet = CType(Grid.Rows(i).Tag, UCClient.dbPacket)
                If Packet.Attribute("Type") = "USER" Then
                    r = Grid.Rows(i)

                    s3 = Packet.Value("CurrentTel") & "," & Packet.Value("RegisteredDevices")
                    sClosed = ""
                    s1 = ","
                    ' Skipped when the joined string is at most two characters, for example just
                    ' the joining comma.
                    If Len(s3) > 2 Then
                        For Each s2 As String In s3.Split(",")
                            If Len(s2) = 0 Then Continue For
                            ' s1 drops duplicate names within one user's list.
                            If InStr(s1, "," & s2 & ",") <> 0 Then Continue For
                            s1 = s1 & s2 & ","

                            [lib] = GetRowFromDeviceTel(s2)
                            If [lib] >= 0 Then

                                ' The device gets OpenUser "3" (shown) if the user is in
                                ' m_OpenUser, else "2". The user row gets "1" or "0" at the end of
                                ' this block.
                                sClosed = IIf(InStr(m_OpenUser, "," & Packet.Value("ShortName") & ",") > 0, "1", "0")
                                rr = Grid.Rows([lib])
                                rr.Tag("OpenUser") = Val(sClosed) + 2 & ""
                                If InStr(sAll, "," & s2 & ",") = 0 Then
                                    Grid.Rows.RemoveAt([lib])
                                    ' A removal above the user shifts the user up one slot, so i
                                    ' follows it.
                                    If [lib] < i Then i -= 1
                                    sAll = sAll & s2 & ","
                                    Grid.Rows.Insert(i + 1, rr)
                                Else
                                    ' The clone has empty cells but shares the device's packet,
                                    ' and the "Clone" tag on cell 0 gets it deleted on the next
                                    ' call.
                                    rr = New DataGridViewRow
                                    rr.CreateCells(Grid)
                                    rr.Tag = Grid.Rows([lib]).Tag
                                    rr.Cells(0).Tag = "Clone"
                                    Grid.Rows.Insert(i + 1, rr)
                                    rr = Grid.Rows(i + 1)
                                End If
                                RedrawRow(rr)
                                i += 1
                            End If
                        Next
                    End If
                    ' A user with no matching device row gets an empty OpenUser, so a click in
                    ' column 2 on that row does nothing.
                    If Packet.Value("OpenUser") <> sClosed Then
                        Packet.Value("OpenUser") = sClosed
                        RedrawRow(r)
                    End If
                ElseIf Len(Packet.Value("OpenUser")) > 0 Then
                    Packet.Value("OpenUser") = ""
                    RedrawRow(Grid.Rows(i))
                End If
                i += 1
            Loop

        End If

        ' m_Closed is rebuilt from the header states seen in the pass below.
        m_Closed = ",,,"

        RowOpen = True
        i = 0
        ' Last pass: deletes headers of groups that no longer have members, records closed groups,
        ' and makes each following row match its header. Rows before the first header stay visible
        ' because RowOpen starts as True.
        Do While i < Grid.RowCount
            gGroup = CStr(CType(Grid.Rows(i).Tag, UCClient.dbPacket).Value("Group", "@@@"))
            If gGroup <> "@@@" Then
                If InStr(tAllGroups, sig & gGroup & sig, CompareMethod.Text) = 0 Then
                    Grid.Rows.RemoveAt(i)
                    Continue Do
                End If
                s3 = CStr(CType(Grid.Rows(i).Tag, UCClient.dbPacket).Value("Open", "Y"))
                If s3 = "N" Then m_Closed = m_Closed & gGroup & sig
                RowOpen = s3 = "Y"
            Else
                Grid.Rows(i).Visible = RowOpen
            End If
            i += 1
        Loop

        ' Applies the current search filter again to the rebuilt rows.
        tsSearch_TextChanged(Nothing, Nothing)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceList.Resort")
        Resume Next
    End Sub

    ''' <summary>
    ''' Scans from the top for a DEVICE row whose ShortName equals sTel and returns its index, or -1
    ''' if there is none.
    ''' </summary>
    Public Function GetRowFromDeviceTel(ByVal sTel As String) As Integer
        On Error GoTo PROC_ERR

        For i As Integer = 0 To Grid.RowCount - 1
            If Grid.Rows(i).Tag.attribute("Type") = "DEVICE" Then
                If Grid.Rows(i).Tag("ShortName") = sTel Then Return i
            End If
        Next

        Return -1

PROC_EXIT:
        Exit Function

PROC_ERR:
        DealError(Err.Description & " @ PresenceList.GetRowFromDeviceTel")
        Resume Next
    End Function

    Private Sub PresenceList_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles Grid.DataError
        On Error GoTo PROC_ERR

        ' Cancelling swallows the grid's cell data errors so that they raise nothing further.
        e.Cancel = True

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceList.PresenceList_DataError")
        Resume Next
    End Sub


    ''' <summary>
    ''' Disposes the device and peer objects, clears the grid, and drops the references and the
    ''' custom id list.
    ''' </summary>
    Private Sub PresenceList_Disposed() Handles Me.Disposed
        On Error GoTo PROC_ERR

        If Not m_Devices Is Nothing Then m_Devices.Dispose()
        If Not m_Devices2 Is Nothing Then m_Devices2.Dispose()
        If Not m_Peers Is Nothing Then m_Peers.Dispose()

        ClearGrid()

        m_Peers = Nothing
        m_Devices = Nothing
        m_Devices2 = Nothing
        m_Device = Nothing
        m_CustomIds = ""

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ PresenceList.PresenceList_Disposed")
        Resume Next
    End Sub

    Private Sub PresenceList_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim gTotal As Integer
        Dim i As Integer
        Dim ToolsL As Integer
        Dim ToolsR As Integer

        On Error GoTo PROC_ERR

        ' The search box is narrower when mnuViewCustom is checked, and the dial button sits at
        ' its right edge.
        tsSearch.Width = IIf(mnuViewCustom.Checked, Me.Width - 80, Me.Width - 36)
        btnDial.Left = tsSearch.Width - btnDial.Width + 2

        ' Without a device, the toolbar, grid and panel layout below are all skipped.
        If m_Device Is Nothing Then GoTo PROC_EXIT

        ToolsL = tsActions.Items.Count - 1
        ToolsR = ToolsL

        ' Finds the largest c at which items 1..c at full width plus 20 pixels for each later item
        ' fit in the toolbar width minus 10. Example: four items of 60 pixels in a 200-pixel
        ' toolbar: c=4 needs 240, c=3 needs 200, c=2 needs 160, so items 1 and 2 show text and
        ' items 3 and 4 show only icons. Item 0 is never resized.
        For c As Integer = ToolsL To 0 Step -1
            gTotal = (ToolsL - c) * 20
            For i = c To 1 Step -1
                gTotal = gTotal + m_ActionWidth(i)
            Next

            If gTotal <= (tsActions.Width - 10) Then
                For i = 1 To c
                    tsActions.Items(i).Width = m_ActionWidth(i)
                    tsActions.Items(i).DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                Next

                For i = c + 1 To ToolsR
                    tsActions.Items(i).Width = 20
                    tsActions.Items(i).DisplayStyle = ToolStripItemDisplayStyle.Image

                Next

                Exit For

            End If
        Next

        ' If not even the all-icon layout fits, every item is still set to icon-only.
        If gTotal > (tsActions.Width - 10) Then
            For i = 1 To ToolsL
                tsActions.Items(i).Width = 20
                tsActions.Items(i).DisplayStyle = ToolStripItemDisplayStyle.Image
            Next
        End If

        Grid.Top = Toolbar.Bottom
        ' The peer panel takes the bottom 70 pixels of the control.
        pnlPeer.Top = Me.Height - 70

        If Not gSession Is Nothing AndAlso (BottomToolStripMenuItem.CheckState = CheckState.Checked And gSession.HasPolicy("OtherHistory")) Then
            pnlPeer.Visible = True
            Grid.Height = pnlPeer.Top - Grid.Top
        Else
            Grid.Height = pnlPeer.Top - Grid.Top + 70
            pnlPeer.Visible = False
        End If

        pnlPeer.Width = Me.Width + 3
        Grid.Width = Me.Width

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  PresenceList.Resize")
        Resume Next
    End Sub

    Private Sub tsSearch_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsSearch.Enter
        On Error GoTo PROC_ERR

        ' An italic font marks the placeholder text, which is cleared when the box gets focus. The
        ' dial button is shown but left disabled.
        If tsSearch.Font.Italic Then
            tsSearch.Font = New System.Drawing.Font(tsSearch.Font, FontStyle.Regular)
            tsSearch.ForeColor = System.Drawing.Color.Black
            tsSearch.Text = ""
            btnDial.Enabled = False
            btnDial.Visible = True
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  PresenceList.tsSearch_Enter")
        Resume Next
    End Sub

    ''' <summary>
    ''' Up and Down in the search box move the grid selection by one row. A hidden row at the target
    ''' ends the move without skipping over it.
    ''' </summary>
    Private Sub tsSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tsSearch.KeyDown
        Dim r As Integer
        Dim i As Integer

        On Error GoTo PROC_ERR

        If Grid.SelectedRows.Count = 0 Then GoTo PROC_EXIT

        Select Case e.KeyCode
            Case Keys.Up : r = Math.Max(Grid.SelectedRows(0).Index - 1, 0)
            Case Keys.Down : r = Math.Min(Grid.SelectedRows(0).Index + 1, Grid.RowCount - 1)
            Case Keys.Right : Exit Sub
            Case Else : Exit Sub
        End Select

        If Not Grid.Rows(r).Visible Then Exit Sub

        Grid.Rows(r).Selected = True
        ' CurrentCell must be a visible cell, so the first visible column is used.
        For i = 0 To Grid.ColumnCount - 1
            If Grid.Columns.Item(i).Visible Then
                Grid.CurrentCell = Grid.Rows(r).Cells(i)
                Exit For
            End If
        Next

        e.Handled = True

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  PresenceList.tsSearch_KeyDown")
        Resume Next
    End Sub


    Private Sub tsSearchOrGrid_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Grid.KeyPress, tsSearch.KeyPress
        On Error GoTo PROC_ERR

        ' Enter in the search box or the grid dials, but only when the dial button is enabled.
        If e.KeyChar = vbCr And btnDial.Enabled Then
            btnDial_Click(Nothing, Nothing)
            e.Handled = True
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  PresenceList.tsSearchOrGrid_KeyPress")
        Resume Next
    End Sub

    Private Sub tsSearch_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsSearch.Leave
        On Error GoTo PROC_ERR

        ' An empty box gets the italic grey placeholder back, and the dial button is hidden.
        If Len(tsSearch.Text) = 0 Then
            tsSearch.Font = New System.Drawing.Font(tsSearch.Font, FontStyle.Italic)
            tsSearch.ForeColor = System.Drawing.Color.LightGray
            tsSearch.Text = UCClientUi.Translate("(Enter search text or number to dial)", False, "", "")
            btnDial.Visible = False
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  PresenceList.tsSearch_Leave")
        Resume Next
    End Sub
End Class
