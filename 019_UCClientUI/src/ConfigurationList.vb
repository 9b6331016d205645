' Shows the entities of one type in a grid under a toolbar, and keeps the rows in step with a live
' entity collection. Setting EntityType picks which toolbar buttons show and rebuilds the grid
' columns. Initialize then sets that type, stores the filter, loads the entities through gSession
' and fills the grid with Redraw. After that, the Added, Updated and Removed events of m_Entities
' update single rows through RedrawRow and RemoveRow. Each row's Tag holds its entity Id, and row
' lookup, the toolbar commands and cell-edit write-back all rely on it.
Imports UCClient

Public Class ConfigurationList
    ''' <summary>
    ''' These delegates let RedrawRow and RemoveRow queue themselves onto the control's own thread
    ''' through BeginInvoke when they are called from another thread.
    ''' </summary>
    Public Delegate Sub Delegate_RedrawRow(ByVal e As dbPacket)
    Public Delegate Sub Delegate_RemoveRow(ByVal sEntityId As String)

    ''' <summary>
    ''' This is always stored upper-cased, so every Select Case on it compares against upper-case
    ''' literals.
    ''' </summary>
    Public m_EntityType As String
    ''' <summary>
    ''' Declared WithEvents, so the m_Entities_* handlers follow whichever collection Initialize
    ''' last loaded; it is Nothing until then.
    ''' </summary>
    Public WithEvents m_Entities As Entities = Nothing
    ''' <summary>
    ''' The filter passed to Initialize, which is handed on to gSession.dbGetEntities.
    ''' </summary>
    Dim m_Filter As dbPacket = Nothing
    ''
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    ''
    ''
    ''
    <System.ComponentModel.Browsable(True)> _
    Public Property EntityType() As String
        Get
            Return m_EntityType
        End Get
        Set(ByVal value As String)
            ' The pattern used throughout: on a runtime error, DealError gets the message and a
            ' location tag, then Resume Next carries on from the statement after the one that
            ' failed, so a setter or handler never stops part-way.
            On Error GoTo ErrHandler
            GoTo SkipHandler
ErrHandler:
            DealError(Err.Description & "  @  ctlToolbar.EntityType.Set")
            Resume Next
SkipHandler:
            Dim col As DataGridViewTextBoxColumn
            ' Column spec as semicolon-separated entries, each a property name with an optional
            ' comma and header text; this default applies to every type whose case below does not
            ' replace it.
            Dim sList As String = "ShortName,Short name;Name"
            ''
            '' Set the available tool buttons in the toolstrip
            ''
            m_EntityType = UCase(value)

            ' Baseline toolbar state, set on every call so no button setting stays over from the
            ' previous entity type; the Select Case below only changes what differs.
            tsAdd.Visible = True
            tsDuplicate.Visible = False
            tsEdit.Visible = True
            tsRemove.Visible = True
            tsPrint.Visible = False

            tsTasks.Visible = True
            tsTask1.Visible = True
            tsTask2.Visible = False
            tsTask3.Visible = False
            tsTask4.Visible = False

            tsCustom1.Visible = False
            tsCustom2.Visible = False

            tsSearch.Visible = True
            tsLabel.Visible = True

            ' The Tag set on a button is its command name for the task handlers, while its Text is
            ' what the user sees.
            Select Case m_EntityType

                Case "USER"
                    tsTask1.Text = "Apply user settings"
                    tsTask1.Tag = "SendSettings"
                    sList = "ShortName,Short name;Name;State"

                Case "COMPUTER"
                    tsTask1.Text = "Send software package"
                    tsTask1.Tag = "SendPackage"

                Case "PACKAGE"
                    tsTask1.Text = "Import package"
                    tsTask1.Tag = "ImportPackage"
                    '' Use defaults

                Case "USERPROFILE"
                    tsTask1.Text = "Create new settings from user"
                    tsTask1.Tag = "CreateProfile"
                    '' Use defaults

                Case "DEVICE"
                    tsTask1.Text = "Reset"
                    tsTask1.Tag = "Reset"
                    sList = "ShortName,Short name;Name;Department;State"

                Case "CALL"
                    tsAdd.Visible = False
                    tsEdit.Visible = False
                    tsRemove.Visible = False
                    tsTasks.Visible = False

                Case "SESSION"
                    tsAdd.Visible = False
                    tsEdit.Visible = False
                    tsRemove.Visible = False
                    tsTask1.Text = "Reset"
                    tsTask1.Tag = "Reset"

                Case "ADRECOMMENDATION"
                    tsAdd.Visible = False
                    tsEdit.Visible = False
                    tsRemove.Visible = True
                    tsTasks.Visible = False

                    tsCustom1.Visible = True
                    tsCustom2.Visible = True
                    tsCustom1.Text = "Do recommendation"
                    tsCustom1.Tag = "DoSelected"
                    tsCustom1.Image = Resources.GetPicture("ActionSel16")

                Case "MATCHING"
                    tsSearch.Visible = False
                    tsLabel.Visible = False
                    tsTasks.Visible = False

                Case "EQUIPMENT"
                    tsTasks.Visible = False
                    sList = "Name;State"

                Case Else
                    tsTasks.Visible = False

            End Select
            ''
            '' Build the grid
            ''
            Dim sHeader, sProperty As String

            ' The id and icon columns always come first, so the first column from the spec list is
            ' at index 2, which Initialize sorts on.
            Grid.Columns.Clear()
            Grid.Columns.Add(colId)
            Grid.Columns.Add(colIcon)

            ' Worked example: for "ShortName,Short name", InStr("ShortName,Short name,", ",") is
            ' 10, so the header is Mid from 11, "Short name", and the property is the first 9
            ' chars, "ShortName". For "Name", InStr("Name,", ",") is 5 and Mid("Name", 6) is
            ' empty, so the header falls back to "Name". Empty entries are skipped by the Len
            ' test.
            For Each sProperty In sList.Split(";"c)
                If Len(sProperty) Then
                    sHeader = Mid(sProperty, InStr(sProperty & ",", ",") + 1)
                    sProperty = Strings.Left(sProperty, InStr(sProperty & ",", ",") - 1)
                    If Len(sHeader) = 0 Then sHeader = sProperty
                    Select Case UCase(sProperty)

                        ' The id and icon columns were already added above; adding them again here
                        ' would duplicate them.
                        Case "ID", "ICON"
                            '' Do nothing
                            Continue For

                        Case "SHORTNAME"
                            col = colShortName

                        Case "NAME"
                            col = colName

                        Case "STATE"
                            col = colState

                        ' Any property without a designer column gets a new plain text column,
                        ' sortable by header click.
                        Case Else
                            col = New DataGridViewTextBoxColumn
                            col.Width = 120
                            col.SortMode = DataGridViewColumnSortMode.Automatic

                    End Select

                    col.DataPropertyName = sProperty
                    col.HeaderText = QT(sHeader, False, "", "")

                    Grid.Columns.Add(col)

                End If

            Next


        End Set
    End Property

    Private Sub tsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsAdd.Click, tsDuplicate.Click, tsEdit.Click, tsPrint.Click, tsRemove.Click
        On Error GoTo ErrHandler
        GoTo SkipHandler
ErrHandler:
        DealError(Err.Description & "  @  ctlToolbar.GetPropertyType")
        Resume Next
SkipHandler:
        ' The command is the button's name minus its first two characters, for example "tsRemove"
        ' gives "Remove", compared upper-cased below.
        Dim sCmd As String = Mid(sender.name, 3)
        Dim xResult As dbResult
        Dim xFilter As New dbFilter
        Dim xRow As DataGridViewRow

        ' Only selected rows still visible under the search filter add their Id to the filter, so
        ' rows hidden by the search are never acted on.
        For Each xRow In Grid.SelectedRows
            If xRow.Visible Then xFilter.Add("Id", xRow.Tag.ToString)
        Next

        Select Case UCase(sCmd)
            ''
            '' Add will be handled in the main form
            ''
            Case "ADD"
                Exit Sub
            Case "EDIT"
                If Grid.SelectedRows.Count = 0 Then
                    MsgBox(QT("No items are selected", False, "", ""), MsgBoxStyle.Exclamation, gAppDisplayName)
                    Exit Sub
                End If
            Case "REMOVE"
                If Grid.SelectedRows.Count = 0 Then
                    MsgBox(QT("No items are selected", False, "", ""), MsgBoxStyle.Exclamation, gAppDisplayName)
                    Exit Sub
                ElseIf MsgBox(QT("Are you sure you want to delete these items?", False, "", ""), MsgBoxStyle.Question + MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton2, gAppDisplayName) = MsgBoxResult.Ok Then
                    xResult = gSession.dbDelete(EntityType, xFilter)
                End If
                Exit Sub
            Case "LOGIN"
                If Grid.SelectedRows.Count <> 1 Then
                    MsgBox(QT("You must select one user only", False, "", ""), MsgBoxStyle.Exclamation, gAppDisplayName)
                    Exit Sub
                End If
            Case "RESET"
                ' Reset is sent one row at a time, each with its own packet carrying "Id=" and the
                ' row's Tag.
                For Each xRow In Grid.SelectedRows
                    gSession.dbCommand(EntityType, "Reset", New dbPacket("Packet", "Id=" & xRow.Tag.ToString))
                Next
            Case "CREATEPROFILE"
            Case "SENDSETTINGS"
            Case "IMPORTPACKAGE"
            Case "SENDPACKAGE"
        End Select

    End Sub

    Private Sub tsTask_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsTask1.Click, tsTask2.Click, tsTask3.Click, tsTask4.Click, tsCustom1.Click, tsCustom2.Click
        On Error GoTo ErrHandler
        Exit Sub
ErrHandler:
        DealError(Err.Description & "  @  ctlToolbar.GetPropertyType")
        Resume Next
    End Sub

    Private Sub tsSearch_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsSearch.Enter
        On Error GoTo ErrHandler
        GoTo SkipHandler
ErrHandler:
        DealError(Err.Description & "  @  ctlToolbar.tsSearch_Enter")
        Resume Next
SkipHandler:
        ' Italic marks the placeholder text; on entering the box it is cleared and the normal
        ' style restored so the user types into an empty field.
        If tsSearch.Font.Italic Then
            tsSearch.Font = New Font(tsSearch.Font, FontStyle.Regular)
            tsSearch.ForeColor = Color.Black
            tsSearch.Text = ""
        End If
    End Sub

    Private Sub tsSearch_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsSearch.Leave
        On Error GoTo ErrHandler
        GoTo SkipHandler
ErrHandler:
        DealError(Err.Description & "  @  ctlToolbar.tsSearch_Leave")
        Resume Next
SkipHandler:
        ' When the box is left empty, the grey italic placeholder comes back; TextChanged knows it
        ' by its LightGray colour.
        If Len(tsSearch.Text) = 0 Then
            tsSearch.Font = New Font(tsSearch.Font, FontStyle.Italic)
            tsSearch.ForeColor = Color.LightGray
            tsSearch.Text = QT("(Enter search text)", False, "", "")
        End If
    End Sub

    Private Sub tsSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsSearch.TextChanged
        On Error GoTo ErrHandler
        GoTo SkipHandler
ErrHandler:
        DealError(Err.Description & "  @  ctlToolbar.tsSearch_TextChanged")
        Resume Next
SkipHandler:
        Dim bTextFound As Boolean, sSearch As String
        ' The colour, not the text, tells the placeholder from real input, so the placeholder
        ' never filters rows.
        If tsSearch.ForeColor = Color.LightGray Then
            sSearch = ""
        Else
            sSearch = tsSearch.Text
        End If
        For Each xRow As DataGridViewRow In Grid.Rows
            If Len(sSearch) = 0 Then
                xRow.Visible = True
            Else
                bTextFound = False
                For i As Integer = 0 To Grid.ColumnCount - 1
                    If Grid.Columns(i).Visible Then
                        ' CompareMethod.Text makes the match case-insensitive. InStr returns 0
                        ' when the text is absent, which counts as False, and any position from 1
                        ' up counts as a match. Only visible columns are searched.
                        If InStr(xRow.Cells(i).Value.ToString, sSearch, CompareMethod.Text) Then
                            bTextFound = True
                            Exit For
                        End If
                    End If
                Next
                xRow.Visible = bTextFound
            End If
            ' Hidden rows are deselected so SelectedRows and the button states that depend on it
            ' only count what the user can see.
            If xRow.Visible = False Then xRow.Selected = False
        Next


    End Sub

    Public Sub Initialize(ByVal sEntityType As String, ByVal xFilter As dbPacket)
        On Error GoTo ErrHandler
        GoTo SkipHandler
ErrHandler:
        DealError(Err.Description & "  @  ctlMonitorGrid.Initialize")
        Resume Next
SkipHandler:
        Dim sFields As String = ""

        ' Assigning through the property, not the field, rebuilds the toolbar and columns before
        ' the field list below is read from them.
        Me.EntityType = sEntityType
        Me.m_Filter = xFilter

        ' Builds a comma-separated list of the bound property names for the query. Columns with no
        ' DataPropertyName and the Icon column are left out, since the icon is derived from State
        ' in RedrawRow.
        For Each col As DataGridViewColumn In Grid.Columns
            If Len(col.DataPropertyName) Then
                If UCase(col.DataPropertyName) = "ICON" Then GoTo SkipColumn
                sFields = sFields & col.DataPropertyName & ","
            End If
SkipColumn:
        Next
        ' Drops the trailing comma left by the loop, for example "ShortName,Name," becomes
        ' "ShortName,Name".
        sFields = Strings.Left(sFields, Len(sFields) - 1)

        m_EntityType = UCase(sEntityType)


        Select Case m_EntityType
            ' For these types the computed column list is replaced by "All", so every field is
            ' requested.
            Case "PACKAGE_PC", "COMPUTER", "ADDRESSBOOK"
                sFields = "All"
            Case "CHANNEL", "RULE", "FEDERATION"
                sFields = "All"
        End Select

        ' The True argument is passed through unchanged to gSession. The returned collection
        ' becomes the event source for the m_Entities_* handlers.
        m_Entities = gSession.dbGetEntities(m_EntityType, m_Filter, New dbFields(sFields), True)

        ' Rows are cleared before the Nothing check, so a failed load leaves an empty grid.
        Grid.Rows.Clear()
        If m_Entities Is Nothing Then Exit Sub
        ''
        '' Add all records to the grid
        ''
        Redraw()

        ' Index 2 is the first column after the fixed id and icon columns.
        Grid.Sort(Grid.Columns(2), System.ComponentModel.ListSortDirection.Ascending)
        ' Called directly so the Edit, Remove and Tasks buttons match the new, empty selection
        ' without waiting for a user click.
        Grid_SelectionChanged(Nothing, Nothing)

    End Sub

    Public Sub Redraw()
        On Error GoTo ErrHandler
        GoTo SkipHandler
ErrHandler:
        DealError(Err.Description & "  @  ctlMonitorGrid.Redraw")
        Resume Next
SkipHandler:
        ' Each entity goes through RedrawRow, which updates its row if the Id is already shown and
        ' adds a row if not, so Redraw can be called again without duplicating rows.
        For Each e As dbPacket In m_Entities
            RedrawRow(e)
        Next

    End Sub

    Public Sub RedrawRow(ByVal e As dbPacket)
        On Error GoTo ErrHandler
        GoTo SkipHandler
ErrHandler:
        DealError(Err.Description & "  @  ctlMonitorGrid.RedrawRow")
        Resume Next
SkipHandler:
        ' When called off the UI thread, the same call is queued with BeginInvoke and this call
        ' returns at once; the row is updated later on the UI thread.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_RedrawRow(AddressOf RedrawRow), New Object() {e})
            Exit Sub
        End If

        Dim bIsNew As Boolean = True, xRow As DataGridViewRow = Nothing

        ' Rows are matched by the entity Id kept in Tag; if none matches, bIsNew stays True.
        For Each xRow In Grid.Rows
            If xRow.Tag = e.Id Then
                bIsNew = False
                Exit For
            End If
        Next

        ' With no columns yet, building a row would have no cells to fill, so nothing is done.
        If Grid.Columns.Count = 0 Then Exit Sub

        If bIsNew Then
            xRow = New DataGridViewRow
            xRow.CreateCells(Grid)
        End If

        xRow.Tag = e.Id

        For Each col As DataGridViewColumn In Grid.Columns
            Dim sValue As String = ""
            Select Case UCase(col.DataPropertyName)
                Case "ID"
                    sValue = e.Id
                ' Example: a Start stamp converted to local time that falls on today shows only
                ' the time of day; one on any other day shows only the short date.
                Case "START"
                    Dim dStart As Date = CDate(e.Value("Start", Nothing))
                    Dim dLimit As Date = dStart.ToLocalTime
                    If dLimit.Date = Now.Date Then
                        sValue = sValue & dLimit.ToLongTimeString
                    Else
                        sValue = sValue & dLimit.ToShortDateString
                    End If
                ' The icon cell gets an image picked from the entity type and State;
                ' Resources.resBlank is used when none is found. Continue For skips the text
                ' assignment after the Select.
                Case "ICON"
                    xRow.Cells(col.Index).Value = UCClientUi.EntityPicture(m_EntityType, e.Value("State", Nothing), 0)
                    If xRow.Cells(col.Index).Value Is Nothing Then
                        xRow.Cells(col.Index).Value = Resources.resBlank
                    End If
                    Continue For
                Case "STATE"
                    sValue = sValue & QT(Proper(e.Value("State", Nothing), False), False, "", "")
                Case Else
                    sValue = sValue & e.Value(col.DataPropertyName, Nothing)
            End Select
            xRow.Cells(col.Index).Value = sValue
        Next

        ' Only new rows are added; an existing row has already been updated in place through its
        ' cells.
        If bIsNew Then Grid.Rows.Add(xRow)


    End Sub

    Public Sub RemoveRow(ByVal sEntityId As String)
        On Error GoTo ErrHandler
        GoTo SkipHandler
ErrHandler:
        DealError(Err.Description & "  @  ctlMonitorGrid.RemoveRow")
        Resume Next
SkipHandler:
        ' Marshalled the same way as RedrawRow, so removal always runs on the UI thread.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_RemoveRow(AddressOf RemoveRow), New Object() {sEntityId})
            Exit Sub
        End If

        ' Stops at the first row whose Tag matches the Id.
        For Each xRow As DataGridViewRow In Grid.Rows
            If xRow.Tag = sEntityId Then
                Grid.Rows.Remove(xRow)
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Added and Updated events both go through RedrawRow, which works out whether to add a row or
    ''' change an existing one.
    ''' </summary>
    Private Sub m_Entities_Added(ByVal sEntityId As String, ByVal _Entity As Entity) Handles m_Entities.Added
        On Error GoTo ErrHandler
        GoTo SkipHandler
ErrHandler:
        DealError(Err.Description & "  @  ctlMonitorGrid.m_Entities_Added")
        Resume Next
SkipHandler:
        RedrawRow(_Entity)
    End Sub

    Private Sub m_Entities_Removed(ByVal sEntityId As String) Handles m_Entities.Removed
        On Error GoTo ErrHandler
        GoTo SkipHandler
ErrHandler:
        DealError(Err.Description & "  @  ctlMonitorGrid.m_Entities_Removed")
        Resume Next
SkipHandler:
        RemoveRow(sEntityId)
    End Sub

    Private Sub m_Entities_Updated(ByVal sEntityId As String, ByVal _Entity As Entity, ByVal sChanges As String) Handles m_Entities.Updated
        On Error GoTo ErrHandler
        GoTo SkipHandler
ErrHandler:
        DealError(Err.Description & "  @  ctlMonitorGrid.m_Entities_Updated")
        Resume Next
SkipHandler:
        RedrawRow(_Entity)
    End Sub

    Public Sub Translate()
        On Error GoTo ErrHandler
        GoTo SkipHandler
ErrHandler:
        DealError(Err.Description & "  @  ctlToolbar.Translate")
        Resume Next
SkipHandler:
        ' The toolbar items are translated, then the search box text on its own.
        UCClientUi.Translate(tsTools)
        tsSearch.Text = UCClientUi.Translate(tsSearch.Text, False, "", "")
    End Sub

    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellEndEdit
        On Error GoTo ErrHandler
        GoTo SkipHandler
ErrHandler:
        DealError(Err.Description & "  @  ctlToolbar.Translate")
        Resume Next
SkipHandler:
        ' The edited cell is written back as one property: the column's DataPropertyName as the
        ' field, the cell text as the value, and the row's Tag Id as the filter.
        Dim sId As String = Grid.Rows(e.RowIndex).Tag
        Dim sValue As String = Grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
        Dim values As dbValues, xResult As dbResult

        values = New dbValues
        values.Add(Grid.Columns(e.ColumnIndex).DataPropertyName, sValue)

        xResult = gSession.dbSet(Me.EntityType, New dbFilter("Id", sId), values)

    End Sub


    Private Sub Grid_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.SelectionChanged
        On Error GoTo ErrHandler
        GoTo SkipHandler
ErrHandler:
        DealError(Err.Description & "  @  ctlMonitorGrid.Grid_SelectionChanged")
        Resume Next
SkipHandler:
        ' Edit, Remove and the Tasks menu need at least one selected row, so they are turned off
        ' when the selection is empty.
        If Grid.SelectedRows.Count = 0 Then
            tsEdit.Enabled = False
            tsRemove.Enabled = False
            tsTasks.Enabled = False
        Else
            tsEdit.Enabled = True
            tsRemove.Enabled = True
            tsTasks.Enabled = True
        End If
    End Sub

    Private Sub Grid_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellContentClick
    End Sub

End Class
