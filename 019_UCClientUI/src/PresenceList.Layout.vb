' Stores and restores the presence grid's layout and handles a few grid and toolbar actions.
' LoadCustom reads settings from a local Presence.xml when m_FirstParty is set, from the server's
' EXTRADATA record when a session is connected, or uses an empty packet otherwise. It then applies
' the view, sort and group choices to the menu check marks and the column order, width and
' visibility, and rebuilds the column menu. SaveCustom writes the same settings back to the same
' place. Column toggles and grid width or order changes call SaveCustom, and m_NoSave blocks it
' while LoadCustom is still applying a layout.
Imports System.ComponentModel
Imports UCClient
Imports UCClient.Interfaces
Imports GlobalHook
Imports System.DirectoryServices

Partial Public Class PresenceList
    Inherits System.Windows.Forms.UserControl

#Region " TYPES "

    Public Delegate Sub DoActionEventHandler(ByVal sAction As String, ByVal xValues As dbPacket)

    Private Delegate Sub Delegate_PendingEvent(ByVal Result As dbResult)
    Private Delegate Sub Delegate_Devices_Added(ByVal sEntityId As String, ByVal EntityOrPeer As dbPacket)

    Public Delegate Sub Delegate_AddPeer(ByVal sId As String)
    Public Delegate Sub InitializeDev_Delegate(ByVal Device As IDeviceTelephony, ByVal sView As String)

#End Region

    ''' <summary>
    ''' Compares grid rows in three steps: first cell ascending, then the row Tag's "Type" attribute
    ''' descending, then the m_Sort column ascending when one is set.
    ''' </summary>
    Private Class PresenceComparer
        Implements IComparer

        Private m_Group As String = ""
        Private m_Sort As String = ""


        Public Sub New(ByVal _Group As String, ByVal _Sort As String)
            m_Group = _Group
            m_Sort = _Sort
        End Sub

        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare

            ' On any error the catch block reports it and Resume Next goes on at the statement
            ' after the failing one, so a failed test falls through to the next test and can end
            ' at Return 0.
            On Error GoTo [catch]

            Dim Row1 As DataGridViewRow = DirectCast(x, DataGridViewRow)
            Dim Row2 As DataGridViewRow = DirectCast(y, DataGridViewRow)

            If Row1.Cells(0).Value < Row2.Cells(0).Value Then Return -1
            If Row1.Cells(0).Value > Row2.Cells(0).Value Then Return 1

            ' The operators are reversed here, so a higher Type sorts first; for example Type "B"
            ' comes before Type "A".
            If Row1.Tag.attribute("Type") > Row2.Tag.attribute("Type") Then Return -1
            If Row1.Tag.attribute("Type") < Row2.Tag.attribute("Type") Then Return 1

            If Len(m_Sort) > 0 Then
                ' ColumnIndex is looked up in each row's own grid, so both rows must belong to a
                ' grid that has a column matching m_Sort.
                If Row1.Cells(ColumnIndex(Row1.DataGridView, m_Sort)).Value < Row2.Cells(ColumnIndex(Row2.DataGridView, m_Sort)).Value Then Return -1
                If Row1.Cells(ColumnIndex(Row1.DataGridView, m_Sort)).Value > Row2.Cells(ColumnIndex(Row2.DataGridView, m_Sort)).Value Then Return 1
            End If

            Return 0

[catch]:
            DealError(Err.Description & "  @  PresenceComparer.Compare")
            Resume Next
        End Function

    End Class

#Region " AUTHOR LAYOUT "

    Public Sub LoadCustom()
        '***--- Load Custom Layout
        On Error GoTo [catch]

        Dim pckResult As dbPacket
        Dim arr() As String
        Dim lIdx As Integer
        Dim t As dbResult
        Dim Col As DataGridViewColumn
        Dim sColumns As String = Columns
        Dim mnuItem As ToolStripMenuItem
        Dim FileName As String
        Dim xml As String

        '***--- Load Settings
        If m_FirstParty Then
            ' The settings file sits in the roaming AppData folder under gAppName; if it is
            ' missing, an empty string is handed to StringToPacket.
            FileName = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & gAppName & "\Presence.xml"
            xml = ""
            If Exist(FileName) Then xml = My.Computer.FileSystem.ReadAllText(FileName)
            pckResult = UCDatabase.StringToPacket(xml)
        ElseIf gSession IsNot Nothing AndAlso gSession.Connected Then
            If gSession.User IsNot Nothing Then
                ' A logged-in user keys the record by user id with EntityType US; otherwise it
                ' uses the first account with EntityType XX. SaveCustom builds the same filters so
                ' that both read and write one record.
                t = gSession.dbGet("EXTRADATA", New dbFilter("EntityId=" & gSession.User.Id & ",EntityType=US,Type=CUSTOMPRESENCE"))
            Else
                t = gSession.dbGet("EXTRADATA", New dbFilter("EntityId=" & gAccounts(0).Id & ",EntityType=XX,Type=CUSTOMPRESENCE"))
            End If
            pckResult = t.FirstEntity
        Else
            ' Non connected UCServer
            pckResult = New dbPacket
            ' With no server connection, defaults are used and the custom view cannot be picked.
            mnuViewCustom.Visible = False
        End If

        ' Ids, Closed and OpenUser default to Nothing and are written back by SaveCustom as held
        ' in memory.
        m_CustomIds = pckResult.Value("Ids", Nothing)
        m_Closed = pckResult.Value("Closed", Nothing)
        m_OpenUser = pckResult.Value("OpenUser", Nothing)

        ' The current Columns value is the fallback when nothing was saved.
        sColumns = pckResult.Value("Columns", sColumns)
        ' A saved view replaces the current one only when m_View is "LAST"; the branding value
        ' comes next, then "DEVICE".
        If m_View = "LAST" Then m_View = pckResult.Value("View", libBranding.GetBrandingText("PresenceView", "DEVICE"))
        ' Upper-cased so that the comparisons with the menu names below match.
        m_Sort = UCase(pckResult.Value("Sort", ""))
        m_Group = UCase(pckResult.Value("Group", "ColDepartment"))
        ' The stored "1" or "0" string is converted to a CheckState on assignment.
        BottomToolStripMenuItem.CheckState = pckResult.Value("Bottom", "1")

        mnuViewExts.Checked = (m_View = "DEVICE")
        mnuViewUsers.Checked = (m_View = "USER")
        mnuViewCombined.Checked = (m_View = "COMBINED")
        ' Any view other than the three named ones counts as custom.
        mnuViewCustom.Checked = Not (mnuViewExts.Checked Or mnuViewUsers.Checked Or mnuViewCombined.Checked)

        mnuSortDept.Checked = m_Sort = "COLDEPARTMENT"
        mnuSortDirection.Checked = m_Sort = "COLDIRECTION"
        mnuSortName.Checked = m_Sort = "COLNAME"
        mnuSortState.Checked = m_Sort = "COLSTATE"
        mnuSortTel.Checked = m_Sort = "COLCURRENTTEL"
        mnuSortAgentState.Checked = m_Sort = "COLAGENTSTATE"
        mnuSortUserState.Checked = m_Sort = "COLUSERSTATE"
        ' Availability is the fallback mark when no other sort mark is set, including when m_Sort
        ' is empty.
        mnuSortAvailability.Checked = Not (mnuSortDept.Checked Or mnuSortDirection.Checked Or mnuSortName.Checked Or mnuSortState.Checked Or mnuSortTel.Checked Or mnuSortAgentState.Checked Or mnuSortUserState.Checked Or mnuSortLocation.Checked)

        mnuGroupDept.Checked = m_Group = "COLDEPARTMENT"
        mnuGroupDirection.Checked = m_Group = "COLDIRECTION"
        mnuGroupState.Checked = m_Group = "COLSTATE"
        mnuGroupUserState.Checked = m_Group = "COLUSERSTATE"
        mnuGroupAvailability.Checked = m_Group = "COLAVAILABILITY"
        mnuGroupAgentState.Checked = m_Group = "COLAGENTSTATE"
        mnuGroupNone.Checked = Not (mnuGroupDept.Checked Or mnuGroupDirection.Checked Or mnuGroupState.Checked Or mnuGroupAvailability.Checked Or mnuGroupUserState.Checked Or mnuGroupAgentState.Checked)

        ' Setting widths and display indexes below raises Grid_ColumnChanged, which would save a
        ' half-applied layout without this flag.
        m_NoSave = True

        ' Entries are separated by ";" and read as "Name,DisplayIndex,Width". For example
        ' "ColName,2,150" puts the column at position 2 with width 150. A width of -1 hides the
        ' column, -2 shows it and keeps its width, and any other width is raised to at least 10.
        For Each s As String In sColumns.Split(";")
            If Len(s) = 0 Then Continue For
            arr = s.Split(",")

            Col = Grid.Columns(arr(0))
            If Col Is Nothing Then Continue For

            If Val(arr(2)) = -1 Then
                Col.Visible = False
            ElseIf Val(arr(2)) = -2 Then
                Col.Visible = True
            Else
                Col.Width = Math.Max(Val(arr(2)), 10)
            End If
            lIdx = Val(arr(1))
            ' Indexes outside the grid are ignored.
            If lIdx >= 0 And lIdx < Grid.ColumnCount Then Col.DisplayIndex = lIdx
        Next

        ' Photo column visibility follows m_v3 whatever the saved layout says.
        colPhoto.Visible = m_v3

        ' One menu item per column that has a header; the item's Tag holds the column name that
        ' tsColumn_Click uses.
        mnuColumns.Items.Clear()
        For Each Col In Grid.Columns

            If Len(Col.HeaderText) Then
                mnuItem = New ToolStripMenuItem(Col.HeaderText)
                mnuItem.Tag = Col.Name
                AddHandler mnuItem.Click, AddressOf tsColumn_Click
                mnuItem.Checked = Col.Visible
                mnuColumns.Items.Add(mnuItem)
            End If

        Next

        ' Re-runs the resize layout by hand, since no resize event caused this call.
        PresenceList_Resize(Nothing, Nothing)
        ' Saving is turned back on only after every column change above has been applied.
        m_NoSave = False
        Exit Sub

[catch]:
        DealError(Err.Description & " @ PresenceList.LoadCustom")
        Resume Next

    End Sub

    Public Sub SaveCustom()

        On Error GoTo [catch]

        ' Counts calls for the life of the process and is only ever incremented.
        Static cnt As Integer
        Dim t As dbResult
        Dim val As New dbValues
        Dim lIdx As Integer
        Dim s As String = ""
        Dim FileName As String
        Dim xml As String
        Dim pckResult As dbPacket

        If m_NoSave Then Exit Sub

        '***--- Sort
        GroupAndSort("", "")

        cnt += 1
        '***--- Update Widths
        For lIdx = 0 To Grid.ColumnCount - 1
            ' Writes the format LoadCustom parses. Hidden columns get width -1, so on reload they
            ' are hidden and keep their current width.
            s &= Grid.Columns(lIdx).Name & "," & Grid.Columns(lIdx).DisplayIndex & "," & IIf(Grid.Columns(lIdx).Visible, Grid.Columns(lIdx).Width, -1) & ";"
        Next

        ' Outside the custom view in first-party mode, Ids are re-read from the file so that the
        ' stored custom id list is written back rather than the in-memory copy.
        If m_FirstParty AndAlso m_View <> "CUSTOM" Then
            FileName = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & gAppName & "\Presence.xml"
            xml = ""
            If Exist(FileName) Then xml = My.Computer.FileSystem.ReadAllText(FileName)
            pckResult = UCDatabase.StringToPacket(xml)
            m_CustomIds = pckResult.Value("Ids", Nothing)
        End If

        val.Add("Ids", m_CustomIds)
        val.Value("View", True) = m_View
        val.Value("Sort", True) = m_Sort
        val.Value("Group", True) = m_Group
        val.Value("Columns", True) = s
        val.Value("Closed", True) = m_Closed
        val.Value("OpenUser", True) = m_OpenUser
        val.Value("Bottom", True) = IIf(BottomToolStripMenuItem.CheckState = CheckState.Checked, "1", "0")

        If m_FirstParty Then
            FileName = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & gAppName & "\Presence.xml"
            ' The folder is created only when the file is missing, so that the first save can
            ' write.
            If Not Exist(FileName) Then System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & gAppName)
            ' Passing False replaces the whole file on every save.
            My.Computer.FileSystem.WriteAllText(FileName, val.OuterXml, False)
        Else

            ' Without a connected session the settings are dropped without any message.
            If gSession Is Nothing Then Exit Sub
            If Not gSession.Connected Then Exit Sub

            If gSession.User IsNot Nothing Then
                t = gSession.dbSet("EXTRADATA", New dbFilter("EntityId=" & gSession.User.Id & ",EntityType=US,Type=CUSTOMPRESENCE"), val, New dbOptions("CanCreate"))
            Else
                t = gSession.dbSet("EXTRADATA", New dbFilter("EntityId=" & gAccounts(0).Id & ",EntityType=XX,Type=CUSTOMPRESENCE"), val, New dbOptions("CanCreate"))
            End If

        End If
        Exit Sub

[catch]:
        DealError(Err.Description & " @ PresenceList.SaveCustom")
        Resume Next

    End Sub

#End Region

#Region " DEVICE LAYOUT "

    ''' <summary>
    ''' sender is late-bound: its Tag holds the column name set in LoadCustom, and its check mark is
    ''' flipped here, then copied to the column.
    ''' </summary>
    Private Sub tsColumn_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        '***--- Show/Hide Columns
        On Error GoTo [catch]

        sender.checked = Not sender.checked
        Grid.Columns.Item(sender.tag).visible = sender.checked

        SaveCustom()
        Exit Sub

[catch]:
        DealError(Err.Description & "  @  PresenceList.tsColumn_Click")
        Resume Next

    End Sub

    ''' <summary>
    ''' Translates the control, its action strip, toolbar and context menu, and the search box text.
    ''' </summary>
    Public Sub Translate()

        On Error GoTo [catch]

        UCClientUi.Translate(Me)
        UCClientUi.Translate(tsActions)
        UCClientUi.Translate(Toolbar)
        UCClientUi.Translate(mnuContext)
        tsSearch.Text = UCClientUi.Translate(tsSearch.Text, False, "", "")
        Exit Sub

[catch]:
        DealError(Err.Description & "  @  PresenceList.Translate")
        Resume Next

    End Sub

    ''' <summary>
    ''' Picks a number: the search text if it is all digits; otherwise the selected row's
    ''' CurrentTel; otherwise the search text if it holds any digit. For example "555 1234" is not
    ''' all digits, so with no row selected it is dialled as typed. An existing connection that is
    ''' connected, held for transfer or conferenced gets a transfer set up instead of a new call.
    ''' </summary>
    Private Sub btnDial_Click(sender As Object, e As EventArgs) Handles btnDial.Click
        On Error GoTo [catch]
        Dim dial As String = ""
        Dim row As dbPacket

        If m_DeviceT IsNot Nothing Then

            If Len(tsSearch.Text) > 0 AndAlso Common.DigitsOnly(tsSearch.Text, False) = tsSearch.Text Then
                'Si se puede marcar TEXT
                'Intentar marcar el texto
                dial = tsSearch.Text
            ElseIf Grid.SelectedRows.Count > 0 Then
                row = Nothing
                If Grid.SelectedRows.Count = 0 Then Exit Sub

                ' When filtering has hidden the selected row, the first visible row is dialled
                ' instead.
                If Not Grid.SelectedRows(0).Visible Then
                    For idx = 0 To Grid.Rows.Count - 1
                        If Grid.Rows(idx).Visible Then
                            row = Grid.Rows(idx).Tag
                            Exit For
                        End If
                    Next
                Else
                    row = Grid.SelectedRows(0).Tag
                End If
                If row IsNot Nothing Then
                    dial = row.Value("CurrentTel", Nothing)
                ElseIf Len(Common.DigitsOnly(tsSearch.Text, False)) > 0 Then
                    dial = tsSearch.Text
                End If
            ElseIf Len(Common.DigitsOnly(tsSearch.Text, False)) > 0 Then
                dial = tsSearch.Text
            End If

            If Len(dial) > 0 Then
                Dim hConn As String

                hConn = m_DeviceT.GetConnectionId("Connected,HeldXfer,Conferenced")
                If Len(hConn) > 0 Then
                    m_DeviceT.SetupTransfer(hConn, dial)
                Else
                    m_DeviceT.MakeCall(dial, "")
                End If
            End If
        End If

        ' The search box is cleared and focus goes back to the grid even when nothing was dialled
        ' or no device is set.
        tsSearch.Text = ""
        Grid.Focus()
        Exit Sub

[catch]:
        DealError(Err.Description & "  @  PresenceList.btnDial_Click")
        Resume Next

    End Sub

    Public ReadOnly Property View() As String
        Get

            View = m_View

        End Get
    End Property

    Private Sub Grid_KeyDown(sender As Object, e As KeyEventArgs) Handles Grid.KeyDown
        On Error GoTo [catch]

        ' Marking Enter handled stops the grid from moving the selection down a row.
        If e.KeyCode = Keys.Enter Then e.Handled = True
        Exit Sub

[catch]:
        DealError(Err.Description & "  @  PresenceList.Grid_KeyDown")
        Resume Next

    End Sub

    Private Sub Grid_ColumnChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles Grid.ColumnWidthChanged, Grid.ColumnDisplayIndexChanged
        On Error GoTo [catch]

        Static dLast As Date

        ' Events within about a second of the last save are skipped; the first event always saves
        ' because dLast starts at the default Date.
        If DateDiff(DateInterval.Second, dLast, Now) <= 1 Then Exit Sub
        dLast = Now

        SaveCustom()
        Exit Sub

[catch]:
        DealError(Err.Description & "  @  PresenceList.Grid_ColumnDisplayIndexChanged")
        Resume Next

    End Sub

#End Region

    ''' <summary>
    ''' In basic mode the setter trims the menus according to branding: with BasicPresence set to 1
    ''' the view menu is hidden and mnuView_Click is run for the extensions view whenever its check
    ''' mark differs from the new value; otherwise only the combined view is hidden, with a switch
    ''' away from it if it was chosen.
    ''' </summary>
    Public Property Basic As Boolean
        Get
            Return m_Basic
        End Get
        Set(value As Boolean)
            On Error GoTo [catch]
            m_Basic = value

            If libBranding.GetBrandingInteger("BasicPresence", 0) = 1 Then
                mnuView.Visible = Not m_Basic
                If mnuViewExts.Checked <> m_Basic Then mnuView_Click(mnuViewExts, Nothing)
            Else
                If m_Basic Then
                    mnuViewCombined.Visible = False
                    If mnuViewCombined.Checked Then mnuView_Click(mnuViewExts, Nothing)
                End If
            End If

            ' This path only ever clears the bottom panel mark, and only when the HideBottomPanel
            ' branding value is set.
            If BottomToolStripMenuItem.Checked <> Not m_Basic Then
                If IsTrue(libBranding.GetBrandingInteger("HideBottomPanel", 0)) Then
                    BottomToolStripMenuItem.CheckState = CheckState.Unchecked
                End If
            End If

            ' History is disabled in basic mode and is not re-enabled here when Basic is set back
            ' to False.
            If m_Basic Then mnuHistory.Enabled = False
            Exit Property
[catch]:
            DealError(Err.Description & "  @  PresenceList.Basic (Set)")
            Resume Next
        End Set
    End Property

End Class
