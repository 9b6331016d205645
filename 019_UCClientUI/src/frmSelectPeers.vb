' Runs a modal picker for choosing peers. AttemptSelect stores the filter, fills the type list
' through Init, then shows the dialog. Search sends that filter, plus name and type conditions, to
' Device.GetPeers and rebuilds the grid. OK, a double-click on a row, or Cancel sets the
' DialogResult and closes the form. On OK, AttemptSelect copies the selected rows into Peer
' packets under "Entities" and wraps them in a SUCCESS result; any other close gives FAILURE
' "ABORTED". Each handler passes its error text to DealError and then resumes at the next
' statement.
Imports UCClient

Friend Class frmSelectPeers
  Private m_Filter As dbPacket = Nothing
  Private m_Multiple As Boolean = False

  ''' <summary>
  ''' Defaults to devCommon, and the field is public so callers can assign it before AttemptSelect.
  ''' Every query in the form goes through it.
  ''' </summary>
  Public Device As UCClient.Interfaces.IDevicePeers = devCommon

  Private Sub Search_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Search.Click
    On Error GoTo ErrorHandler

    Dim pckRequest As dbPacket
    Dim pckPeers As dbPacket
    Dim pckPeer As dbPacket
    Dim bStates As Boolean

    ' Builds on m_Filter, which already carries the PeerType set by AttemptSelect and any
    ' conditions from the caller.
    pckRequest = m_Filter
    ' --- PROFILE FILTER ---
    bStates = False
    ' The typed text is tested with Like against both ShortName and Name under one Condition.Or,
    ' so a match on either field keeps the peer.
    pckRequest.Value("Condition.Or\ShortName", True) = txtName.Text
    pckRequest.SubPacket("Condition.Or\ShortName", False).Attribute("Operator") = "Like"
    pckRequest.Value("Condition.Or\Name", True) = txtName.Text
    pckRequest.SubPacket("Condition.Or\Name", False).Attribute("Operator") = "Like"
    ' The combo's selection replaces the PeerType that AttemptSelect wrote into the filter.
    pckRequest.Value("PeerType") = cmbType.SelectedItem("ShortName")
    pckPeers = Device.GetPeers(pckRequest)

    Grid.Rows.Clear()
    For Each pckPeer In pckPeers.SubPackets
      Dim rowPeer As New DataGridViewRow()
      rowPeer.CreateCells(Grid)
      ' The Id has no visible column, so the row Tag keeps it for AttemptSelect to return.
      rowPeer.Tag = pckPeer.Value("Id")
      ' The State column is shown only if at least one returned peer has a non-empty State.
      If Len(pckPeer.Value("State")) > 0 Then bStates = True
      rowPeer.Cells(colPicture.Index).Value = EntityPicture(pckPeer.Value("Type"), pckPeer.Value("State"), 0)
      rowPeer.Cells(colPhoto.Index).Value = Resources.resBlank
      rowPeer.Cells(colCurrentTel.Index).Value = pckPeer.Value("CurrentTel")
      rowPeer.Cells(colShortName.Index).Value = pckPeer.Value("ShortName")
      If Not colState Is Nothing Then rowPeer.Cells(colState.Index).Value = Translate(Proper(pckPeer.Value("State"), False), False, "", "")
      rowPeer.Cells(colName.Index).Value = pckPeer.Value("Name")
      rowPeer.Cells(colType.Index).Value = Translate(pckPeer.Value("Type"))
      ' The cell displays the translated type, while its Tag keeps the raw value that
      ' AttemptSelect hands back.
      rowPeer.Cells(colType.Index).Tag = pckPeer.Value("Type")
      Grid.Rows.Add(rowPeer)
    Next pckPeer
    colState.Visible = bStates

    Grid.Sort(colName, System.ComponentModel.ListSortDirection.Ascending)

    ' Once a search has run, pressing Enter confirms through OK.
    AcceptButton = OK

    Exit Sub
ErrorHandler:
    DealError(Err.Description & "  @  frmSelectPeers.Search_Click")
    Resume Next
  End Sub

  Private Sub Init()
    On Error GoTo ErrorHandler

    Dim pckRequest As New dbPacket("PeerType")
    ' When the NoUsers branding flag is true, the "All" entry is left out and any type named USER,
    ' in any letter case, is skipped.
    Dim bNoUser As Boolean = IsTrue(GetBrandingText("NoUsers", "0"))
    Dim pckTypes As dbPacket
    Dim pckType As dbPacket

    Search.Image = GetBrandingImage("Search16")
    Translate(Me)

    pckRequest.Value("Name") = QT("All", False, "", "")
    pckRequest.ToStringName = "Name"
    cmbType.Items.Clear()

    pckTypes = Device.GetProperty("PeerTypes")
    Tag = Nothing

    If Not bNoUser Then
      cmbType.Items.Add(pckRequest)
    End If
    ' If no types come back, the method leaves before any item is selected.
    If pckTypes Is Nothing Then Exit Sub
    For Each pckType In pckTypes.SubPackets
      If bNoUser Then
        If UCase(pckType.Value("Name")) = "USER" Then Continue For
      End If
      pckType.Value("Name") = QT(pckType.Value("Name"), False, "", "")
      pckType.ToStringName = "Name"
      cmbType.Items.Add(pckType)
    Next pckType
    ' The first item is selected by default. The loop then switches to the item whose ShortName
    ' equals the requested PeerType; if several match, the last one wins.
    cmbType.SelectedIndex = 0
    For Each pckType In cmbType.Items
      If pckType.Value("ShortName") = m_Filter.Value("PeerType") Then cmbType.SelectedItem = pckType
    Next pckType

    Exit Sub
ErrorHandler:
    DealError(Err.Description & "  @  frmSelectPeers.Init")
    Resume Next
  End Sub

  Public Function AttemptSelect(ByVal sPeerType As String, ByVal Filter As dbFilter, ByVal bAllowMultiple As Boolean) As dbResult
    On Error GoTo ErrorHandler

    Dim dlgResult As DialogResult
    Dim pckReply As dbPacket
    Dim pckRow As dbPacket
    Dim pckSubPeers As dbPacket
    Dim rowRow As DataGridViewRow

    m_Filter = Filter
    m_Multiple = bAllowMultiple

    ' With no filter supplied, an empty packet named "Filter" is used instead.
    If m_Filter Is Nothing Then
      m_Filter = New dbFilter("Filter")
    End If

    ' This must be written before Init, because Init selects the combo item from it.
    m_Filter.Value("PeerType") = sPeerType
    Init()
    ' For a device without the FirstParty capability, a session that exists but is not connected
    ' returns FAILURE "UNDERLYING" and the dialog is never shown.
    If IsFalse(Device.GetProperty("Capabilities").value("FirstParty")) Then
      If Not gSession Is Nothing Then
        If Not gSession.Connected Then
          Return New dbResult("FAILURE", "UNDERLYING")
        End If
      End If
    End If

    dlgResult = Me.ShowDialog

    ' Only rows marked Selected are copied, in grid order, which is by name after a search.
    If dlgResult = DialogResult.OK Then
      pckReply = New dbPacket()
      pckSubPeers = pckReply.SubPacket("Entities", True)
      For Each rowRow In Grid.Rows
        If Not rowRow.Selected Then Continue For
        pckRow = New dbPacket("Peer")
        pckRow.Value("Id") = rowRow.Tag
        pckRow.Value("CurrentTel") = rowRow.Cells(colCurrentTel.Index).Value
        pckRow.Value("ShortName") = rowRow.Cells(colShortName.Index).Value
        pckRow.Value("Name") = rowRow.Cells(colName.Index).Value
        pckRow.Value("Type") = rowRow.Cells(colType.Index).Tag
        pckSubPeers.Append(pckRow)
      Next rowRow
      AttemptSelect = New dbResult("SUCCESS", pckReply)
    Else
      AttemptSelect = New dbResult("FAILURE", "ABORTED")
    End If

    Exit Function
ErrorHandler:
    DealError(Err.Description & "  @  frmSelectPeers.AttemptSelect")
    Resume Next
  End Function

  Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
    On Error GoTo ErrorHandler

    DialogResult = DialogResult.OK
    Me.Close()

    Exit Sub
ErrorHandler:
    DealError(Err.Description & "  @  frmSelectPeers.OK_Click")
    Resume Next
  End Sub

  Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
    On Error GoTo ErrorHandler

    DialogResult = DialogResult.Cancel
    Me.Close()

    Exit Sub
ErrorHandler:
    DealError(Err.Description & "  @  frmSelectPeers.Cancel_Click")
    Resume Next
  End Sub

  Private Sub Grid_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellDoubleClick
    On Error GoTo ErrorHandler

    ' A double-click on the column header gives RowIndex -1 and is ignored.
    If e.RowIndex < 0 Then Exit Sub
    OK_Click(Nothing, Nothing)

    Exit Sub
ErrorHandler:
    DealError(Err.Description & "  @  frmSelectPeers.Grid_CellDoubleClick")
    Resume Next
  End Sub

  Private Sub frmSelectPeers_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    On Error GoTo ErrorHandler

    ShowHelp(Me, 0)

    Exit Sub
ErrorHandler:
    DealError(Err.Description & "  @  frmSelectPeers.Load")
    Resume Next
  End Sub

End Class
