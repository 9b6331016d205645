' Shows one grid row per entity from an Entities list and keeps the rows in step with that list.
' One Initialize overload takes a preloaded list. The other builds a property list from the
' columns' DataPropertyName values and fetches the entities through gSession, adding a tenant
' column if needed. Both overloads then call Redraw and sort on the second column. RedrawRow
' inserts or updates the row whose Tag equals the entity Id, and the list's Added, Updated and
' Removed events feed RedrawRow and RemoveRow, which hand the work to the UI thread when called
' from another thread.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports UCClient

Public Class ctlMonitorGrid
  Inherits DataGridView

  ''' <summary>
  ''' Upper-cased entity type; after a fetch of a type such as COMPUTER_PC it keeps only the part
  ''' before the underscore.
  ''' </summary>
  Public m_EntityType As String

  '-- Entities list
  Public WithEvents m_Entities As Entities = Nothing
  ''' <summary>
  ''' Filter of the last fetch, compared on the next Initialize to decide whether the list must be
  ''' fetched again.
  ''' </summary>
  Private m_Filter As String = ""

#Region "Declarations and initialization"

  Public Sub New()
    MyBase.New()
    InitializeComponent()
  End Sub

#End Region

  Public Sub Initialize(_Entities As Entities)

    ' Any error is reported through DealError and Resume Next carries on with the following
    ' statement, so a failing step does not stop the rest.
    On Error GoTo ErrorHandler

    '-- Initialize with preloaded entities list
    m_Entities = _Entities
    Me.Rows.Clear()

    If m_Entities Is Nothing Then Exit Sub

    Me.Redraw()
    ' Sorts on the second column, so the grid needs at least two columns.
    Me.Sort(Me.Columns(1), System.ComponentModel.ListSortDirection.Ascending)

    Exit Sub

ErrorHandler:
    DealError(Err.Description & "  @  ctlMonitorGrid.Initialize")
    Resume Next

  End Sub

  Public Sub Initialize(sEntityType As String, sFilter As String)

    On Error GoTo ErrorHandler

    Dim oFilter As New dbFilter(sFilter)
    Dim sField As String
    Dim sProperty As String = ""
    Dim bHasTenant As Boolean = False
    Dim nColumn As DataGridViewColumn

    ' Joins the column fields with commas, e.g. columns Name and State give "Name,State"; the
    ' trailing comma is trimmed below.
    For Each nColumn In Me.Columns
      sProperty &= nColumn.DataPropertyName & ","
    Next
    sProperty = Strings.Left(sProperty, Len(sProperty) - 1)

    m_EntityType = UCase(sEntityType)
    ' These types ask for all properties instead of the column list; AVAILABILITY is fetched as
    ' USER with a Disabled filter that replaces the caller's filter.
    Select Case m_EntityType
    Case "PACKAGE_PC", "COMPUTER_PC", "COMPUTER_PM", "TENANT"
      sProperty = "All"
    Case "ADDRESSBOOK", "CHANNEL", "RULE", "FEDERATION", "GEOLOCATION"
      sProperty = "All"
    Case "AVAILABILITY"
      m_EntityType = "USER"
      sProperty = "All"
      oFilter = New dbFilter("Disabled", "")
    End Select

    ' Wrapping the type in commas makes InStr match whole names only, case-insensitively through
    ' vbTextCompare, so USER matches but a partial name such as SER does not.
    If gTenantId = "*" And InStr(",Call,CallHistory,User,Session,User,Policy,Device_DE,Device_DT,Device_DA,Device_DG,Device_DS,AddressBook,Computer_PC,Computer_PM,", "," & m_EntityType & ",", vbTextCompare) > 0 Then
      If InStr(sProperty, "Tenant\Name") = 0 Then
        ' The tenant column is created only once, so repeated Initialize calls do not add it
        ' again.
        If Me.Columns("colTenant") Is Nothing Then
          sProperty &= ",TenantId,Tenant\Name"
          bHasTenant = True

          nColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
          nColumn.Name = "colTenant"
          nColumn.DataPropertyName = "Tenant\Name"
          nColumn.HeaderText = QT("Tenant", False, "", "")
          Me.Columns.Add(nColumn)
        End If
      End If
    End If

    '-- Get Entities
    If m_Entities Is Nothing Or m_Filter <> sFilter Then
      ' The list is fetched again only when none exists or the filter string changed; the old list
      ' is disposed first.
      If m_Entities IsNot Nothing Then m_Entities.Dispose()
      ' A suffix becomes a ClassType filter, e.g. COMPUTER_PC is fetched as type COMPUTER with
      ' ClassType PC.
      If InStr(m_EntityType, "_") > 0 Then
        sField = Mid(m_EntityType, InStr(m_EntityType, "_") + 1)
        m_EntityType = Mid(m_EntityType, 1, InStr(m_EntityType, "_") - 1)
        oFilter.Add("ClassType", sField)
      End If
      m_Entities = gSession.dbGetEntities(m_EntityType, oFilter, New dbFields(sProperty), True)
    End If

    '-- Initialize with preloaded entities list
    Me.Rows.Clear()
    m_Filter = sFilter

    If m_Entities Is Nothing Then Exit Sub

    Me.Redraw()
    Me.Sort(Me.Columns(1), System.ComponentModel.ListSortDirection.Ascending)

    Exit Sub

ErrorHandler:
    DealError(Err.Description & "  @  ctlMonitorGrid.Initialize")
    Resume Next

  End Sub

  Public Sub Redraw()

    On Error GoTo ErrorHandler

    Dim e As dbPacket

    '-- Redraw grid
    For Each e In m_Entities
      RedrawRow(e)
    Next

    Exit Sub

ErrorHandler:
    DealError(Err.Description & "  @  ctlMonitorGrid.Redraw")
    Resume Next

  End Sub

  Public Sub RedrawRow(e As dbPacket)
    On Error GoTo ErrorHandler

    ' From a non-UI thread the same call is posted with BeginInvoke and this call returns at once,
    ' so the row changes later, on the UI thread.
    If Me.InvokeRequired Then Me.BeginInvoke(New Delegate_RedrawRow(AddressOf RedrawRow), e) : Exit Sub

    '-- Verify if row already exists
    Dim bInsert As Boolean = True
    Dim nRow As DataGridViewRow = Nothing
    Dim sValue As String
    Dim nColumn As DataGridViewColumn

    ' Linear search by Tag; if no row matches, bInsert stays True and a new row is built below.
    For Each nRow In Me.Rows
      If nRow.Tag = e.Id Then
        bInsert = False
        Exit For
      End If
    Next

    ' With no columns left there are no cells to fill, so nothing is drawn.
    If Me.Columns.Count = 0 Then Exit Sub    '-- deleted
    If bInsert Then
      nRow = New DataGridViewRow
      nRow.CreateCells(Me)
    End If
    nRow.Tag = e.Id

    For Each nColumn In Me.Columns
      sValue = ""
      ' One column may list several comma-separated fields. Most cases append to the cell text,
      ' but LATLONG, DEVICES, the availability cases, FORWARDDND and LOCATION overwrite what
      ' earlier fields produced.
      For Each sField As String In Split(nColumn.DataPropertyName, ",")
        Select Case UCase(sField)
        Case "START"
          ' Today's start times show the time only; older ones show the short date.
          Dim d As DateTime = CType(e.Value(sField), Date).ToLocalTime
          If d.Date = Now.Date Then
            sValue &= d.ToLongTimeString & " "
          Else
            sValue &= d.ToShortDateString & " "
          End If
        Case "STATE", "USERSTATE", "AGENTSTATE"
          sValue &= QT(e.Value(sField), False, "", "") & "  "
        Case "EXACT", "DISABLED"
          sValue &= QT(IIf(IsTrue(e.Value(sField)), "Yes", "No"), False, "", "")
        Case "LATLONG"
          sValue = e.Value("Latitude") & ", " & e.Value("Longitude")
        Case "DEVICES"
          sValue = ""
        Case "AVAILABILITY"
          sValue = QT(UCClient.UCDatabase.GetText("Availability", e.Value(sField)), False, "", "")
        Case "CURRENTAVAILABILITY", "NEXTAVAILABILITY"
          ' The prefix picks the field set, e.g. NEXTAVAILABILITY reads NextAvailability,
          ' NextAvailabilityStart and NextAvailabilityUntil; sPrefix is then reused for the range
          ' text, shown in parentheses only when not empty.
          Dim sPrefix As String = IIf(UCase(sField) = "CURRENTAVAILABILITY", "", "Next")
          sValue = QT(UCClient.UCDatabase.GetText("Availability", e.Value(sPrefix & "Availability")), False, "", "")
          If Len(Trim(e.Value(sPrefix & "AbsenceText"))) > 0 Then
          End If
          Dim sStart As String = e.Value(sPrefix & "AvailabilityStart", DateTime.MinValue)
          Dim sUntil As String = e.Value(sPrefix & "AvailabilityUntil", DateTime.MinValue)
          If Len(sStart) = 0 Then sStart = "12:00:00 AM"
          If Len(sUntil) = 0 Then sUntil = "12:00:00 AM"
          sPrefix = NiceDateTimeRange(sStart, sUntil, True)
          sValue &= " " & IIf(Len(sPrefix) > 0, "(" & sPrefix & ")", "")
        Case "FORWARDDND"
          ' Off by default, Dnd when DndState is true, and the ForwardState value wins over both
          ' when it is true.
          sValue = QT("Off", False, "", "")
          If IsTrue(e.Value("DndState")) Then sValue = QT("Dnd", False, "", "")
          If IsTrue(e.Value("ForwardState")) Then sValue = e.Value("ForwardState")
        Case "LOCATION"
          If e.HasSubPacket("Location") Then
            Dim d As Date = e.Value("Location\LastUpdate", DateTime.MinValue)
            If d = DateTime.MinValue Then
              sValue = ""
            Else
              ' Elapsed seconds are raised to at least 60, so an update 10 seconds old is passed
              ' to NiceDuration as 60.
              sValue = e.Value("Location\DisplayName") & " (" & QT("<1> ago", False, NiceDuration(Math.Max(60, DateDiff(DateInterval.Second, d, Now)), 1, False), "") & ")"
            End If
          End If
        Case Else
          sValue &= e.Value(sField) & "  "
        End Select
      Next
      nRow.Cells(nColumn.Index).Value = sValue
    Next

    ' New rows are added only after all their cells are filled; existing rows are changed in
    ' place.
    If bInsert Then Me.Rows.Add(nRow)

    Exit Sub

ErrorHandler:
    DealError(Err.Description & "  @  ctlMonitorGrid.RedrawRow")
    Resume Next

  End Sub

  Public Delegate Sub Delegate_RedrawRow(e As dbPacket)

  Public Sub RemoveRow(sEntityId As String)
    On Error GoTo ErrorHandler

    If Me.InvokeRequired Then Me.BeginInvoke(New Delegate_RemoveRow(AddressOf RemoveRow), sEntityId) : Exit Sub

    '-- Remove row
    Dim nRow As DataGridViewRow

    ' Leaving the loop right after Remove stops the enumeration of the collection that was just
    ' changed.
    For Each nRow In Me.Rows
      If nRow.Tag = sEntityId Then
        Me.Rows.Remove(nRow)
        Exit For
      End If
    Next

    Exit Sub

ErrorHandler:
    DealError(Err.Description & "  @  ctlMonitorGrid.RemoveRow")
    Resume Next

  End Sub

  Public Delegate Sub Delegate_RemoveRow(sEntityId As String)

  ''' <summary>
  ''' Added and Updated both go to RedrawRow, which inserts or updates by Id; its InvokeRequired
  ''' check covers events raised off the UI thread.
  ''' </summary>
  Private Sub m_Entities_Added(sEntityId As String, _Entity As Entity) Handles m_Entities.Added

    On Error GoTo ErrorHandler
    RedrawRow(_Entity)

    Exit Sub

ErrorHandler:
    DealError(Err.Description & "  @  ctlMonitorGrid.m_Entities_Added")
    Resume Next

  End Sub

  Private Sub m_Entities_Removed(sEntityId As String) Handles m_Entities.Removed

    On Error GoTo ErrorHandler
    RemoveRow(sEntityId)

    Exit Sub

ErrorHandler:
    DealError(Err.Description & "  @  ctlMonitorGrid.m_Entities_Removed")
    Resume Next

  End Sub

  Private Sub m_Entities_Updated(sEntityId As String, _Entity As Entity, sChanges As String) Handles m_Entities.Updated

    On Error GoTo ErrorHandler
    RedrawRow(_Entity)

    Exit Sub

ErrorHandler:
    DealError(Err.Description & "  @  ctlMonitorGrid.m_Entities_Updated")
    Resume Next

  End Sub

End Class
