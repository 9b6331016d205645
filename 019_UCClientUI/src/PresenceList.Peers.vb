' Presence grid rows are built and kept current from peer records; each row's Tag holds the packet
' that every method here reads. AddPeer checks for duplicates, creates the peer, subscribes to its
' Updated and Removed events, adds a row and fills it through RedrawRow. Those events go on to the
' Devices_Updated and Devices_Removed handlers, while RingTimer_Tick flashes the picture cell of
' ringing or held rows. Grid clicks start call actions or sorts. Each handler logs errors through
' DealError and then resumes at the next statement rather than stopping.
Imports UCClient

Partial Class PresenceList
    Inherits System.Windows.Forms.UserControl


    Public Sub AddPeer(sId As String)
        On Error GoTo ErrorHandler

        ' Calls from another thread are repeated through Invoke on the control's own thread, so
        ' the grid and m_CustomIds are only changed there.
        If InvokeRequired Then
            Invoke(New Delegate_AddPeer(AddressOf AddPeer), sId)
            Exit Sub
        End If

        ' m_CustomIds is a comma-terminated list such as "A,B,". A leading comma is added so that
        ' ",B," matches only a whole id, and "B" never matches inside "AB".
        If InStr("," & m_CustomIds, "," & sId & ",", CompareMethod.Binary) > 0 Then Exit Sub
        ' The id is recorded before the hide and disabled checks, so an id that is skipped below
        ' also returns at the duplicate check on any later call.
        m_CustomIds = m_CustomIds & sId & ","

        Dim iRow As New DataGridViewRow
        If Len(sId) = 0 Then Exit Sub

        Dim cP = New UCClient.Peer(m_Device, sId, True)
        If IsTrue(cP.Value("Hide")) Or IsTrue(cP.Value("Disabled")) Then Exit Sub

        iRow.CreateCells(Grid)
        iRow.Tag = cP

        ' Later changes to the peer reach the grid only through these handlers, which forward to
        ' the device handlers.
        AddHandler cP.Updated, AddressOf Peer_Updated
        AddHandler cP.Removed, AddressOf Peer_Removed

        Dim idx = Grid.Rows.Add(iRow)
        RedrawRow(Grid.Rows(idx))

        ' Bulk loaders can set m_NoRescan so that Rescan runs once at the end rather than after
        ' every row.
        If Not m_NoRescan Then Rescan()

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  PresenceList.AddPeer")
        Resume Next
    End Sub

    Public Sub AddPeer(_Peer As UCClient.Peer)
        On Error GoTo ErrorHandler
        ' Passes only the id, so this overload goes through the same duplicate, hide and disabled
        ' checks as the string version.
        If _Peer.Valid Then AddPeer(_Peer.Id)
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  PresenceList.AddPeer2")
        Resume Next
    End Sub


    ' Flash the "Ringing" Person
    Private Sub RingTimer_Tick(Quarter As Integer)
        ' Quarter selects one of four phases. Ringing rows show RINGING in phases 0 and 1 and
        ' UNKNOWN in phases 2 and 3, since phase 3 has no case and keeps the phase 2 image. Held
        ' rows switch between HELD and UNKNOWN in every phase.
        On Error GoTo ErrorHandler

        For Each iRow As DataGridViewRow In Grid.Rows
            If iRow.Tag IsNot Nothing Then

                Dim cP As UCClient.dbPacket = Nothing
                cP = CType(iRow.Tag, UCClient.dbPacket)

                Dim sState As String = ""
                sState = CStr(cP.Value("State"))

                ' Is it ringing or on hold ?
                Dim sType As String = CStr(iRow.Tag.Attribute("Type", m_EntityType))

                ' Now Work out who to change the images for
                If sState = "RINGING" Then
                    For idx As Integer = 0 To iRow.Cells.Count - 1
                        If UCase$(Grid.Columns(idx).DataPropertyName) = "PICTURE" Then
                            Select Case Quarter
                                Case 0 ' Q1.
                                    iRow.Cells(idx).Value = PeerPicture(sType, "RINGING", cP.Value("Availability"), cP.Value("DirectionState"), cP.Value("ForwardState"), cP.Value("DndState"), cP.Value("OpenUser"))
                                Case 1
                                    ' Leave as Ringing
                                Case 2
                                    iRow.Cells(idx).Value = PeerPicture(sType, "UNKNOWN", cP.Value("Availability"), cP.Value("DirectionState"), cP.Value("ForwardState"), cP.Value("DndState"), cP.Value("OpenUser"))
                            End Select

                            ' Only the first column bound to PICTURE is changed.
                            Exit For
                        End If
                    Next

                ElseIf sState = "HELD" Then
                    For idx As Integer = 0 To iRow.Cells.Count - 1
                        If UCase$(Grid.Columns(idx).DataPropertyName) = "PICTURE" Then
                            Select Case Quarter
                                Case 0, 2 ' Q1, Q3.
                                    iRow.Cells(idx).Value = PeerPicture(sType, "HELD", cP.Value("Availability"), cP.Value("DirectionState"), cP.Value("ForwardState"), cP.Value("DndState"), cP.Value("OpenUser"))
                                Case 1, 3
                                    iRow.Cells(idx).Value = PeerPicture(sType, "UNKNOWN", cP.Value("Availability"), cP.Value("DirectionState"), cP.Value("ForwardState"), cP.Value("DndState"), cP.Value("OpenUser"))
                            End Select

                            Exit For
                        End If
                    Next
                End If
            End If
        Next

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  PresenceList.RingTimer_Tick")
        Resume Next
    End Sub

    Friend Sub HandleAction(sAction As String, xValues As UCClient.dbPacket)
        On Error GoTo ErrorHandler

        If Len(sAction) = 0 Then Exit Sub

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PresenceList.HandleAction")
        Resume Next
    End Sub

    Private Function RedrawRow(Row As DataGridViewRow) As Boolean
        On Error GoTo ErrorHandler

        ' This becomes True when a row's value in the grouping column differs from its packet, so
        ' a caller can tell that the row now belongs to another group.
        Dim RET_Redraw As Boolean = False

        ' Image we are going to put in to the picture column
        Dim iImage As Image = Nothing

        If Row Is Nothing Then Return RET_Redraw

        If Row.Tag Is Nothing Then
            ' A row without a Tag gets an empty peer, so the packet reads below do not run on
            ' Nothing.
            Row.Tag = New UCClient.Peer("", False)
        End If

        ' iColumn assumes that cell indexes follow the order of Grid.Columns.
        Dim iColumn As Integer = 0

        Dim cPacket As UCClient.dbPacket = CType(Row.Tag, UCClient.dbPacket)
        ' A missing UserState is written back to the packet as OFFLINE, which later reads and the
        ' font choice then use.
        If Len(cPacket.Value("UserState")) = 0 Then cPacket.Value("UserState") = "OFFLINE"

        ' Change font style based on user state
        If m_FirstParty Then
            SetRowFont(Row, FontStyle.Regular)
        Else
            If cPacket.Value("UserState") = "ONLINE" Then
                SetRowFont(Row, FontStyle.Bold)
            ElseIf cPacket.Value("UserState") = "IDLE" Then
                SetRowFont(Row, FontStyle.Italic)
            Else
                SetRowFont(Row, FontStyle.Regular)
            End If
        End If

        For Each iCol As DataGridViewColumn In Grid.Columns
            If UCase(iCol.Name) = m_Group Then
                ' This runs before the Select overwrites the cell. It compares the old shown value
                ' with the new data, ignoring case, so a cell showing "Sales" against packet value
                ' "SUPPORT" sets the flag.
                If UCase(Row.Cells(iColumn).Value) <> UCase(cPacket.Value(iCol.DataPropertyName)) Then RET_Redraw = True
            End If

            Select Case UCase(iCol.DataPropertyName)
                Case "PHOTO"
                    iImage = Nothing
                    If UCase$(cPacket.Attribute("Type")) = "PEER" Then
                        ' Peer-type rows get their photo from the Peer object itself. Others use
                        ' the packet's Photo key only when m_v3 is set, falling back to the
                        ' generic contact icon.
                        iImage = Row.Tag.Photo()
                    ElseIf m_v3 AndAlso Len(cPacket.Value("Photo")) > 0 Then
                        iImage = m_Device.GetPicture("Photo.16", cPacket.Value("Photo"))
                        If iImage Is Nothing Then iImage = My.Resources.Contact16
                    Else
                        iImage = Resources.resBlank
                    End If
                    Row.Cells(iColumn).Value = iImage

                Case "PICTURE"
                    Dim sType As String = UCase$(cPacket.Attribute("Type"))

                    ' Strips the prefix, so "DEVUC.DEVICE" becomes "DEVICE" and maps to the same
                    ' picture as a plain type.
                    If Mid$(sType, 1, 6) = "DEVUC." Then sType = Mid$(sType, 7)
                    Row.Cells(iColumn).Value = PeerPicture(sType, cPacket.Value("State"), cPacket.Value("Availability"), cPacket.Value("DirectionState"), cPacket.Value("ForwardState"), cPacket.Value("DndState"), cPacket.Value("OpenUser"))

                Case "CURRENTTEL"
                    Dim sType As String = UCase$(cPacket.Attribute("Type"))
                    ' A non-empty intersite code becomes a prefix with a hyphen. For example, "2"
                    ' becomes "2-".
                    Dim sIntersite As String = cPacket.Value("Equipment\Intersite")
                    If Len(sIntersite) > 0 Then sIntersite = sIntersite & "-"

                    If Mid$(sType, 1, 6) = "DEVUC." Then sType = Mid$(sType, 7)

                    If sType = "DEVICE" Then
                        Row.Cells(iColumn).Value = sIntersite & cPacket.Value("ShortName")
                        ' The composed number is stored back as CurrentTel, so the double-click
                        ' call actions dial the same text the cell shows.
                        cPacket.Value("CurrentTel") = sIntersite & cPacket.Value("ShortName")
                    Else
                        Dim sTel As String = cPacket.Value("CurrentTel", cPacket.Value("Tel"))
                        ' CurrentTel falls back to Tel. With intersite "2" and Tel "4501" this
                        ' gives "2-4501". A value that already starts with "2-" is kept as it is,
                        ' so repeated redraws do not stack prefixes.
                        If Len(sIntersite) > 0 AndAlso Strings.Left(sTel, Len(sIntersite)) <> sIntersite Then sTel = sIntersite & sTel
                        cPacket.Value("CurrentTel") = sTel
                        Row.Cells(iColumn).Value = cPacket.Value("CurrentTel")
                    End If

                Case "DIRECTIONSTATE", "DIRECTION"
                    ' Direction codes other than O, I, N or empty leave the cell's previous value
                    ' unchanged.
                    Select Case UCase(cPacket.Value("DirectionState"))
                        Case "O"
                            Row.Cells(iColumn).Value = UCClientUi.Translate("Out", False, "", "")
                        Case "I"
                            Row.Cells(iColumn).Value = UCClientUi.Translate("In", False, "", "")
                        Case "N"
                            Row.Cells(iColumn).Value = UCClientUi.Translate("Internal", False, "", "")
                        Case ""
                            Row.Cells(iColumn).Value = ""
                    End Select

                Case "AVAILABILITY"
                    ' First-party mode with a global device takes the text from that device.
                    ' Otherwise branding text is used, with the availability text from the
                    ' database as its default.
                    If m_FirstParty And Not gDevice Is Nothing Then
                        Row.Cells(iColumn).Value = QT(Proper(gDevice.GetProperty("AvailabilityText:" & cPacket.Value("AVAILABILITY")), False), False, "", "")
                    Else
                        Row.Cells(iColumn).Value = QT(GetBrandingText("Availability-" & cPacket.Value("AVAILABILITY"), UCDatabase.GetText("Availability", cPacket.Value("AVAILABILITY"))), False, "", "")
                    End If

                Case "STATE", "USERSTATE", "AGENTSTATE", "FORWARDSTATE", "DNDSTATE", "MESSAGESTATE"
                    ' The raw state is changed to proper case before lookup, so "RINGING" is
                    ' translated as "Ringing".
                    Row.Cells(iColumn).Value = UCClientUi.Translate(Proper(cPacket.Value(iCol.DataPropertyName), False), False, "", "")

                Case "MESSAGE"
                    Row.Cells(iColumn).Value = cPacket.Value(iCol.DataPropertyName, cPacket.Value("AbsenceText"))

                Case "LOCATION"
                    Row.Cells(iColumn).Value = cPacket.Value("Location\DisplayName")

                Case Else
                    ' Columns with no DataPropertyName are left untouched.
                    If Len(iCol.DataPropertyName) > 0 Then Row.Cells(iColumn).Value = cPacket.Value(iCol.DataPropertyName)
            End Select

            iColumn += 1

        Next

        If Toolbar.Tag Is Nothing Then
        Else
            ' If this row's packet is the one the toolbar currently shows, the selection handler
            ' runs again so the toolbar reflects the new values.
            If cPacket.Id = CType(Toolbar.Tag, UCClient.dbPacket).Id Then
                Grid_SelectionChanged(Nothing, Nothing)
            End If
        End If

        Return RET_Redraw

ErrorHandler:
        DealError(Err.Description & " @ PresenceList.RedrawRow")
        Resume Next
    End Function

    Private Sub SetRowFont(Row As DataGridViewRow, eStyle As FontStyle)
        Dim oOld As Font = Row.DefaultCellStyle.Font
        Row.DefaultCellStyle.Font = New Font(Grid.Font, eStyle)
        ' The replaced font is disposed to release its handle, except when it is the grid's own
        ' font, which other rows still use.
        If oOld IsNot Nothing AndAlso oOld IsNot Grid.Font Then oOld.Dispose()
    End Sub

    Private Sub Peer_Removed(sEntityId As String)
        On Error GoTo ErrorHandler
        Devices_Removed(sEntityId)
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PresenceList.Peer_Removed")
        Resume Next
    End Sub

    Private Sub Peer_Updated(sEntityId As String, Packet As UCClient.dbPacket, sChanges As String)
        On Error GoTo ErrorHandler
        Devices_Updated(sEntityId, Packet, sChanges)
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PresenceList.Peer_Updated")
        Resume Next
    End Sub

    Private Sub Grid_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellDoubleClick
        On Error GoTo ErrorHandler

        ' A RowIndex of -1 means the header was double-clicked.
        If e.RowIndex < 0 Then Exit Sub
        If m_DeviceT Is Nothing Then Exit Sub
        If m_Control = False Then Exit Sub

        Dim xrow As UCClient.dbPacket = CType(Grid.Rows(e.RowIndex).Tag, UCClient.dbPacket)
        ' Action priority: an existing connected or conferenced call is transferred to the peer's
        ' CurrentTel, a ringing call is deflected there, and otherwise a new call is made.
        Dim sConnection As String = m_DeviceT.GetConnectionId("Connected,Conferenced")

        If Len(sConnection) > 0 Then
            m_DeviceT.SetupTransfer(sConnection, xrow.Value("CurrentTel"))
        Else
            sConnection = m_DeviceT.GetConnectionId("Ringing")
            If Len(sConnection) > 0 Then
                m_DeviceT.Deflect(sConnection, xrow.Value("CurrentTel"))
            Else
                m_DeviceT.MakeCall(xrow.Value("CurrentTel"), "")
            End If
        End If

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PresenceList.Grid_CellDoubleClick")
        Resume Next
    End Sub

    Private Sub Grid_ColumnHeaderMouseClick(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles Grid.ColumnHeaderMouseClick
        On Error GoTo ErrorHandler

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ' A right click on any header only opens the column chooser at the cursor and does not
            ' sort.
            mnuColumns.Show(Cursor.Position)
            Exit Sub
        End If

        Dim sColumn As String = UCase$(Grid.Columns(e.ColumnIndex).Name)

        ' Each sortable column runs the matching sort menu item's handler, so header clicks and
        ' menu choices sort in the same way. Other columns are ignored.
        Select Case sColumn
            Case "COLDEPARTMENT"
                mnuSort_Click(mnuSortDept, Nothing)
            Case "COLDIRECTION"
                mnuSort_Click(mnuSortDirection, Nothing)
            Case "COLNAME"
                mnuSort_Click(mnuSortName, Nothing)
            Case "COLSTATE"
                mnuSort_Click(mnuSortState, Nothing)
            Case "COLCURRENTTEL"
                mnuSort_Click(mnuSortTel, Nothing)
            Case "COLAVAILABILITY"
                mnuSort_Click(mnuSortAvailability, Nothing)
            Case "COLLOCATION"
                mnuSort_Click(mnuSortLocation, Nothing)
            Case "COLUSERSTATE"
                mnuSort_Click(mnuSortUserState, Nothing)
            Case "COLAGENTSTATE"
                mnuSort_Click(mnuSortAgentState, Nothing)
            Case Else
                Exit Sub
        End Select

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PresenceList.Grid_ColumnHeaderMouseClick")
        Resume Next
    End Sub

End Class
