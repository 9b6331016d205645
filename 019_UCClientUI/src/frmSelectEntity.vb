' Shows a modal picker that loads entities of one type from the session, fills a grid with one
' column per requested field, and returns the chosen rows as a packet. AttemptSelect stores its
' arguments in the form's fields, calls Init to fetch and build the grid, then blocks in
' ShowDialog until OK, a double-click or Cancel sets DialogResult. While the form is open, Updated
' and Removed events from the entity list edit matching rows on the UI thread. RingTimer_Tick
' blinks state images, and the search box hides rows that don't match. Closing the form disposes
' the entity list.
Imports UCClient

Friend Class frmSelectEntity

    ''' <summary>
    ''' Upper-cased entity type. Init may turn EXTENSION into DEVICE, and later comparisons see the
    ''' changed value.
    ''' </summary>
    Private m_EntityType As String
    ''' <summary>
    ''' Declared WithEvents so the Removed and Updated handlers bind to it. It is Nothing when the
    ''' fetch in Init fails, which AttemptSelect reports as UNDERLYING.
    ''' </summary>
    Private WithEvents m_Entities As Entities
    ''' <summary>
    ''' Fields to fetch and show as columns. When the caller passes Nothing, Init fills in a default
    ''' list for the entity type.
    ''' </summary>
    Private m_Fields As dbFields
    Private m_Filter As dbFilter
    Private m_KeepUpdated As Boolean
    Private m_Multiple As Boolean

    ''' <summary>
    ''' Returns SUCCESS with a packet holding EntityName and an Entities subpacket of one Entity
    ''' packet per selected row. Otherwise it returns FAILURE with UNDERLYING (fetch failed), NODATA
    ''' (OK with nothing selected) or ABORTED (dialog not confirmed).
    ''' </summary>
    Public Function AttemptSelect(sEntity As String, sCaption As String, Filter As dbFilter, Fields As dbFields, bAllowMultiple As Boolean, bKeepUpdated As Boolean) As dbResult

        ' Any error is passed to DealError and execution resumes at the statement after the
        ' failing one, so the function carries on rather than throwing; every handler here uses
        ' this pattern.
        On Error GoTo L0
L1:
        ' Upper-casing lets the Select Case blocks in Init match whatever casing the caller used.
        m_EntityType = UCase(sEntity)
        m_KeepUpdated = bKeepUpdated
        m_Fields = Fields
        m_Filter = Filter
        m_Multiple = bAllowMultiple

        ' Init must run before ShowDialog, because it fetches the entities and builds every column
        ' and row the user picks from.
        Init()

        If m_Entities Is Nothing Then
            AttemptSelect = New dbResult("FAILURE", "UNDERLYING")
            Exit Function
        End If

        If Len(sCaption) = 0 Then
            ' Default caption example: sEntity "Device" with bAllowMultiple True gives "Select
            ' devices" before translation.
            sCaption = "Select " & LCase(sEntity) & IIf(bAllowMultiple, "s", "")
        End If
        Me.Text = Translate(sCaption, False, "", "")

        ' ShowDialog blocks until OK_Click, Cancel_Click or grid_DoubleClick sets DialogResult;
        ' closing the window any other way falls to Case Else.
        Select Case ShowDialog()
            Case Windows.Forms.DialogResult.OK

                If Grid.SelectedRows.Count = 0 Then
                    Return New dbResult("FAILURE", "NODATA")
                End If

                Dim ResultPacket As New dbPacket
                ' Holds the type after Init's remapping, so a request for EXTENSION reports
                ' DEVICE.
                ResultPacket.Value("EntityName") = m_EntityType
                With ResultPacket.SubPacket("Entities", True)

                    For Each row As DataGridViewRow In Grid.SelectedRows
                        Dim EntityPacket As New dbPacket("Entity")
                        ' Tag holds the entity Id, set in Init only when the field list includes
                        ' Id.
                        EntityPacket.Value("Id") = row.Tag

                        For Each col As DataGridViewColumn In Grid.Columns
                            ' The image column is skipped, so each entity packet carries the
                            ' displayed cell values under the column (field) names, e.g.
                            ' translated state text rather than raw codes.
                            If UCase(col.Name) <> "IMGSTATE" Then
                                EntityPacket.Value(col.Name) = row.Cells(col.Name).Value
                            End If
                        Next

                        .Append(EntityPacket)
                    Next
                End With

                AttemptSelect = New dbResult("SUCCESS", ResultPacket)

            Case Else
                AttemptSelect = New dbResult("FAILURE", "ABORTED")
        End Select

        Exit Function
L0:
        Call DealError(Err.Description & "  @  frmSelectEntity.AttemptSelect")
        Resume Next
    End Function

    Private Sub OK_Click(sender As System.Object, e As System.EventArgs) Handles OK.Click

        On Error GoTo L0
L1:
        ' Setting DialogResult on a modal form is what ends ShowDialog with OK in AttemptSelect.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

        Exit Sub
L0:
        Call DealError(Err.Description & "  @  frmSelectEntity.OK_Click")
        Resume Next
    End Sub

    Private Sub Cancel_Click(sender As System.Object, e As System.EventArgs) Handles Cancel.Click

        On Error GoTo L0
L1:
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

        Exit Sub
L0:
        Call DealError(Err.Description & "  @  frmSelectEntity.Cancel_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Builds the grid: resolves default fields, remaps EXTENSION, fetches and sorts entities, adds
    ''' the optional state-image column and one column per field, then fills one row per entity.
    ''' </summary>
    Private Sub Init()

        Dim NewColumn As New DataGridViewImageColumn

        On Error GoTo L0
L1:
        Translate(Me)
        tsSearch.Text = Translate(tsSearch.Text, False, "", "")

        ' Per-type default columns; any unlisted type gets Id, Name and State.
        If m_Fields Is Nothing Then
            Select Case m_EntityType
                Case "DEVICE", "EXTENSION"
                    m_Fields = New dbFields("Id,ShortName,Name,State")
                Case "USER"
                    m_Fields = New dbFields("Id,ShortName,Name,State")
                Case "CONNECTION"
                    m_Fields = New dbFields("Id,Direction,Device\ShortName,Device\Name,Contact\DisplayTel,Contact\DisplayName,State")
                Case "CALL"
                    m_Fields = New dbFields("Id,Direction,CallerContact\Tel,CallerContact\Name,CalledContact\Tel,CalledContact\Name,State")
                Case "PACKAGE"
                    m_Fields = New dbFields("Id,Name,Version")
                Case "USERPROFILE"
                    m_Fields = New dbFields("Id,Name")
                Case "CERTIFICATE"
                    m_Fields = New dbFields("Id,Subject,Issuer,Local,Private,DateRange")
                Case Else
                    m_Fields = New dbFields("Id,Name,State")
            End Select
        End If
        ' EXTENSION becomes a DEVICE query limited to ClassType DE, DA or DV, and this replaces
        ' any filter the caller passed.
        If m_EntityType = "EXTENSION" Then
            m_EntityType = "DEVICE"
            m_Filter = New dbFilter("ClassType", "DE")
            m_Filter.Add("ClassType", "DA")
            m_Filter.Add("ClassType", "DV")
        End If

        ' bKeepUpdated is passed through; the list's Added, Removed and Updated events drive the
        ' handlers below.
        m_Entities = gSession.dbGetEntities(m_EntityType, m_Filter, m_Fields, m_KeepUpdated)
        If m_Entities Is Nothing Then Exit Sub
        ' Sorted on Name before any row is added, so grid order follows this sort.
        m_Entities.Packet.Sort("Name", True)

        Dim NewRow As DataGridViewRow
        Dim entity As dbPacket
        Dim entityField As dbPacket
        Dim sState As String
        Dim iColumn As Integer

        Grid.MultiSelect = m_Multiple
        Grid.Rows.Clear()
        Grid.Columns.Clear()

        NewColumn.DefaultCellStyle.NullValue = Nothing
        NewColumn.Name = "imgState"
        NewColumn.HeaderText = ""
        ' The second argument is a default, so "@@" comes back only when State is not among the
        ' fields. Only then is the image column inserted at index 0 and the ring timer attached,
        ' which RingTimer_Tick relies on to find a State cell.
        If m_Fields.Value("State", "@@") <> "@@" Then
            iColumn = Grid.Columns.Add(NewColumn)
            Grid.Columns(iColumn).Width = 40
            RingTimer.AttachEvent(AddressOf RingTimer_Tick)
        End If

        ' Columns are named after the fields so later Cells(field name) lookups find them. Id gets
        ' no column because it is kept in each row's Tag.
        For Each field As dbPacket In m_Fields.SubPackets
            Select Case UCase(field.Name)
                Case "ID"
                Case "NAME"
                    iColumn = Grid.Columns.Add(field.Name, Proper(field.Name, False))
                    Grid.Columns(iColumn).Width = 200
                Case "DEVICE", "CONTACT"
                    iColumn = Grid.Columns.Add(field.Name, Proper(field.Name, False))
                    Grid.Columns(iColumn).Width = 120
                Case "CALLERCONTACT", "CALLEDCONTACT"
                    ' Only the first six characters of the heading are kept for the two contact
                    ' columns.
                    iColumn = Grid.Columns.Add(field.Name, Mid(Proper(field.Name, False), 1, 6))
                    Grid.Columns(iColumn).Width = 120
                Case "DIRECTION"
                    iColumn = Grid.Columns.Add(field.Name, Translate(Proper(field.Name, False), False, "", ""))
                    Grid.Columns(iColumn).Width = 60
                Case "ISSUER", "SUBJECT", "DATERANGE"
                    iColumn = Grid.Columns.Add(field.Name, Proper(field.Name, False))
                    Grid.Columns(iColumn).Width = 200
                Case "LOCAL", "PRIVATE"
                    iColumn = Grid.Columns.Add(field.Name, Proper(field.Name, False))
                    Grid.Columns(iColumn).Width = 60
                    Grid.Columns(iColumn).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                Case Else
                    iColumn = Grid.Columns.Add(field.Name, Proper(field.Name, False))
                    Grid.Columns(iColumn).Width = 80
            End Select
        Next

        gTranslate.TranslateControl(Grid)

        For Each entity In m_Entities
            NewRow = Grid.Rows(Grid.Rows.Add)

            ' Calls and connections take their row picture from Direction; every other type takes
            ' it from State.
            If m_EntityType = "CONNECTION" Or m_EntityType = "CALL" Then
                NewRow.Cells(0).Value = EntityPicture("Direction", entity.Value("Direction"), 0)
            Else
                NewRow.Cells(0).Value = EntityPicture(m_EntityType, entity.Value("State"), 0)
            End If

            For Each entityField In m_Fields.SubPackets
                Select Case UCase(entityField.Name)
                    Case "ID"
                        ' The Id goes in the Tag, not a cell; Removed, Updated and AttemptSelect
                        ' all find rows by it.
                        NewRow.Tag = entity.Id
                    Case "STATE"
                        NewRow.Cells(entityField.Name).Value = Translate(Proper(entity.Value(entityField.Name).ToString, False), False, "", "")
                    Case "DIRECTION"
                        sState = entity.Value("Direction")
                        Select Case sState
                            Case "O" : sState = "Out"
                            Case "I" : sState = "In"
                            Case "N" : sState = "Int"
                        End Select
                        NewRow.Cells(entityField.Name).Value = Translate(sState, False, "", "")
                    Case "CONTACT", "DEVICE", "CALLEDCONTACT", "CALLERCONTACT"
                        ' Prefers DisplayTel, falling back to Tel, and DisplayName, falling back
                        ' to Name, joined by a space. Example: no DisplayTel, Tel "200",
                        ' DisplayName "Reception" gives "200 Reception".
                        NewRow.Cells(entityField.Name).Value = entity.Value(entityField.Name & "\DisplayTel", entity.Value(entityField.Name & "\Tel")) & " " & entity.Value(entityField.Name & "\DisplayName", entity.Value(entityField.Name & "\Name"))
                    Case Else
                        NewRow.Cells(entityField.Name).Value = entity.Value(entityField.Name).ToString
                End Select
            Next
        Next

        Exit Sub
L0:
        Call DealError(Err.Description & "  @  frmSelectEntity.Init")
        Resume Next
    End Sub

    Private Sub grid_DoubleClick(sender As Object, e As System.EventArgs) Handles Grid.DoubleClick

        On Error GoTo L0
L1:
        ' A double-click confirms the current selection exactly as OK does.
        OK_Click(Nothing, Nothing)

        Exit Sub
L0:
        Call DealError(Err.Description & "  @  frmSelectEntity.List_DoubleClick")
        Resume Next
    End Sub

    ''' <summary>
    ''' Entities added after loading get no row.
    ''' </summary>
    Private Sub m_Entities_Added(ByVal sEntityId As String, ByVal _Entity As Entity) Handles m_Entities.Added
    End Sub

    Private Sub m_Entities_Removed(ByVal sEntityId As String) Handles m_Entities.Removed

        On Error GoTo L0
L1:
        ' List events may arrive off the UI thread; BeginInvoke queues this same handler on the
        ' form's thread and returns at once.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_Removed(AddressOf m_Entities_Removed), sEntityId)
        Else
            For Each row As DataGridViewRow In Grid.Rows
                ' Only the first row carrying the Id is removed.
                If row.Tag = sEntityId Then
                    Grid.Rows.Remove(row)
                    Exit For
                End If
            Next
        End If

        Exit Sub
L0:
        Call DealError(Err.Description & "  @  frmSelectEntity.m_Entities_Removed")
        Resume Next
    End Sub

    ''' <summary>
    ''' sChanges is a comma-separated list of changed field names. New values are read from the live
    ''' list entry, not from the packet passed in.
    ''' </summary>
    Private Sub m_Entities_Updated(ByVal sEntityId As String, ByVal _Entity As dbPacket, ByVal sChanges As String) Handles m_Entities.Updated

        Dim NewEntity As Entity
        Dim sField As String

        On Error GoTo L0
L1:
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_ListUpdated(AddressOf m_Entities_Updated), sEntityId, _Entity, sChanges)
        Else
            NewEntity = m_Entities.Item(sEntityId)
            If NewEntity Is Nothing Then Exit Sub

            For Each row As DataGridViewRow In Grid.Rows
                If row.Tag = sEntityId Then
                    ' The loop consumes sChanges, so only the first row with a matching Id is
                    ' updated.
                    Do While Len(sChanges) > 0
                        ' Example: "State,Name" gives "State", then Mid from position 7 leaves
                        ' "Name", which gives "Name" and then an empty string, ending the loop.
                        sField = Mid(sChanges, 1, InStr(sChanges & ",", ",") - 1)
                        Select Case UCase(sField)
                            Case "ID"
                            Case "STATE"
                                ' A STATE change also refreshes the row picture, using the same
                                ' Direction-or-State rule as Init.
                                If m_EntityType = "CONNECTION" Or m_EntityType = "CALL" Then
                                    row.Cells(0).Value = EntityPicture("Direction", NewEntity.Value("Direction"), 0)
                                Else
                                    row.Cells(0).Value = EntityPicture(m_EntityType, NewEntity.Value("State"), 0)
                                End If
                                row.Cells(sField).Value = Translate(Proper(NewEntity.Value(sField).ToString, False), False, "", "")
                            Case Else
                                row.Cells(sField).Value = NewEntity.Value(sField).ToString
                        End Select
                        sChanges = Mid(sChanges, Len(sField) + 2)
                    Loop
                End If
            Next
        End If

        Exit Sub
L0:
        Call DealError(Err.Description & "  @  frmSelectEntity.m_Entities_Updated")
        Resume Next
    End Sub

    Private Sub frmSelectEntity_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        On Error GoTo L0
L1:
        ' Releases the list when the dialog closes, whatever the result.
        m_Entities.Dispose()

        Exit Sub
L0:
        Call DealError(Err.Description & "  @  frmSelectEntity.frmSelectEntity_FormClosed")
        Resume Next
    End Sub

    ''' <summary>
    ''' Quarter runs 0 to 3. Ringing rows show their image on 0 and a blank on 2, so they blink once
    ''' per cycle. Held rows alternate every quarter. Matching is on the State cell's displayed
    ''' text.
    ''' </summary>
    Public Sub RingTimer_Tick(ByVal Quarter As Integer)

        On Error GoTo L0
L1:
        For Each row As DataGridViewRow In Grid.Rows
            If row.Visible AndAlso row.Cells(0).Visible Then
                If UCase(row.Cells("State").Value) = "RINGING" Then
                    Select Case Quarter
                        Case 0 : row.Cells(0).Value = EntityPicture(m_EntityType, "RINGING", 0)
                        Case 2 : row.Cells(0).Value = EntityPicture(m_EntityType, "UNKNOWN", 0)
                    End Select
                ElseIf UCase(row.Cells("State").Value) = "HELD" Then
                    Select Case Quarter
                        Case 0, 2 : row.Cells(0).Value = EntityPicture(m_EntityType, "HELD", 0)
                        Case 1, 3 : row.Cells(0).Value = EntityPicture(m_EntityType, "UNKNOWN", 0)
                    End Select
                End If
            End If
        Next

        Exit Sub
L0:
        Call DealError(Err.Description & "  @  frmSelectEntity.RingTimer_Tick")
        Resume Next
    End Sub

    Private Sub tsSearch_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsSearch.Enter

        On Error GoTo L0
L1:
        ' An italic font marks the placeholder text, so entering the box clears it and switches to
        ' normal black text.
        If tsSearch.Font.Italic Then
            tsSearch.Font = New System.Drawing.Font(tsSearch.Font, System.Drawing.FontStyle.Regular)
            tsSearch.ForeColor = System.Drawing.Color.Black
            tsSearch.Text = ""
        End If

        Exit Sub
L0:
        Call DealError(Err.Description & "  @  PresenceList.tsSearch_Enter")
        Resume Next
    End Sub

    Private Sub tsSearch_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsSearch.Leave

        On Error GoTo L0
L1:
        ' When left empty, the placeholder returns in light gray italic. Setting Text here fires
        ' TextChanged, which then sees gray text.
        If Len(tsSearch.Text) = 0 Then
            tsSearch.Font = New System.Drawing.Font(tsSearch.Font, System.Drawing.FontStyle.Italic)
            tsSearch.ForeColor = System.Drawing.Color.LightGray
            tsSearch.Text = Translate("(Enter search text)", False, "", "")
        End If

        Exit Sub
L0:
        Call DealError(Err.Description & "  @  PresenceList.tsSearch_Leave")
        Resume Next
    End Sub

    Private Sub tsSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsSearch.TextChanged

        Dim sSearch As String
        Dim bBlankSearch As Boolean
        Dim bFoundFirst As Boolean
        Dim iColumn As Integer

        On Error GoTo L0
L1:
        sSearch = tsSearch.Text
        ' Light gray foreground is the placeholder marker, meaning no search: every row is shown
        ' again.
        bBlankSearch = tsSearch.ForeColor = Color.LightGray
        bFoundFirst = False

        For index = 0 To Grid.RowCount - 1
            If bBlankSearch Then
                Grid.Rows(index).Visible = True
            Else
                ' Starts after the picture column, when there is one. When nothing matches, iColumn
                ' ends equal to Columns.Count.
                For iColumn = If(Grid.Columns.Contains("imgState"), 1, 0) To Grid.Columns.Count - 1
                    If InStr(Grid.Rows(index).Cells(iColumn).Value, sSearch, CompareMethod.Text) > 0 Then Exit For
                Next
                ' Only the first matching row is selected, so a later OK returns that row unless
                ' the user picks others. Each non-matching row is deselected and hidden.
                If iColumn < Grid.Columns.Count And Not bFoundFirst Then
                    Grid.Rows(index).Selected = True
                    bFoundFirst = True
                Else
                    Grid.Rows(index).Selected = False
                End If
                Grid.Rows(index).Visible = iColumn < Grid.Columns.Count
            End If
        Next

        Exit Sub
L0:
        Call DealError(Err.Description & "  @  PresenceList.tsSearch_TextChanged")
        Resume Next
    End Sub

    Private Sub frmSelectEntity_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        On Error GoTo L0
L1:
        UCClientUI.ShowHelp(Me, 0)

        Exit Sub
L0:
        Call DealError(Err.Description & "  @  frmSelectEntity.Load")
        Resume Next
    End Sub

End Class
