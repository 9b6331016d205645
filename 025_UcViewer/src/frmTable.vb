' Shows the rows of one table in a grid and keeps them current, either through a live monitor
' subscription or by polling a snapshot on a timer. Init builds the columns from a comma-separated
' field list or from the table schema, then starts one of the two modes. Monitor events reach
' MonitorEvent, which adds, updates or marks rows one at a time; a SUCCESS event hands a whole
' entity set to DrawGet, which reconciles it against the grid. Each row's Tag holds its key, and
' its header cell Tag holds a countdown that ColorTimer_Tick uses to fade highlights and drop rows
' marked Deleted.
#Region " Option Statements "

Option Explicit On
#End Region

Public Class frmTable
	''' <summary>
	''' Number of ColorTimer ticks a highlight lasts, stored in a row's header cell Tag. For
	''' example, from 4 the Tag goes 3, 2, 1, 0; at 0 it is cleared and the row either turns back to
	''' white on black or is removed if marked Deleted.
	''' </summary>
	Private Const DelayColor As Integer = 4

	''' <summary>
	''' Set by the caller before the form loads; when left empty, Load switches it to Device.
	''' </summary>
	Public Table As String = ""
	''' <summary>
	''' True selects the monitor subscription in Init, and False selects timer-driven snapshots.
	''' </summary>
	Public Monitor As Boolean = True
	Public Filter As String = "All"
	''' <summary>
	''' Compared case-insensitively with "All" to choose schema-driven columns; any other value is
	''' read as a comma-separated list of column names.
	''' </summary>
	Public Fields As String = "Default"
	''' <summary>
	''' Regenerated on every Init and passed to both dbMonitor and dbGet.
	''' </summary>
	Public MonitorId As String = ""
	''' <summary>
	''' Seconds between snapshot polls, so the value 3 becomes a timer Interval of 3000 ms.
	''' </summary>
	Public SnapshotSecs As Integer = 3

	''' <summary>
	''' Base window title, to which ColorTimer_Tick appends the current row count.
	''' </summary>
	Private Caption As String = ""

	Public Sub Init()
		'------------------------------------------------------------------------------------------------------------------------
		On Error GoTo ProcError

		Dim xFilter As UCClient.dbFilter
		Dim xOptions As New UCClient.dbOptions
		Dim xResult As UCClient.dbResult
		Dim sField As String
		Dim xPacket As UCClient.dbPacket
		Dim xSubPacket As UCClient.dbPacket
		Dim asField() As String

		' A fresh id per Init, so a second Init does not reuse the previous monitor id.
		MonitorId = GetGuid(True)

		If UCase(Trim(Me.Fields)) <> "ALL" Then
			xResult = New UCClient.dbResult("SUCCESS")

			' For example, "Id, Name,,Tel" gives the columns Id, Name and Tel; the empty piece is
			' skipped by the Len test, and each name serves as both column name and header text.
			asField = Me.Fields.Split(",")
			For Each sField In asField
				sField = Trim(sField)
				If Len(sField) Then
					Me.Grid.Columns.Add(sField, sField)
				End If
			Next
		Else
			' Asks the session for the schema of this table; its field entries arrive as child
			' packets under "Schema".
			xResult = scSession.GetSchema("", Me.Table)
			If xResult.Success Then
				xSubPacket = xResult.Packet.SubPacket("Schema", False)
				If xSubPacket IsNot Nothing Then
					For Each xPacket In xSubPacket.SubPackets
						'------------------------------------------------------------------------------------------------------------------------
						Select Case UCase(xPacket.InnerText)
							' A SETTINGS field gets no column.
							Case "SETTINGS"
							'--- do nothing
							Case "CALLERCONTACTID", "CALLEDCONTACTID", "CONTACTID"
								' Contact-id fields are split into five columns. For example,
								' "CallerContactId" loses its last two characters to give
								' "CallerContact", which yields CallerContact\Id, \Tel,
								' \DisplayTel, \Name and \DisplayName. GridUpdateRow later looks
								' these names up as sub-packet paths.
								sField = Mid(xPacket.InnerText, 1, Len(xPacket.InnerText) - 2)
								Me.Grid.Columns.Add(sField & "\Id", sField & "\Id")
								Me.Grid.Columns.Add(sField & "\Tel", sField & "\Tel")
								Me.Grid.Columns.Add(sField & "\DisplayTel", sField & "\DisplayTel")
								Me.Grid.Columns.Add(sField & "\Name", sField & "\Name")
								Me.Grid.Columns.Add(sField & "\DisplayName", sField & "\DisplayName")
							Case Else
								Me.Grid.Columns.Add(xPacket.InnerText.ToString, xPacket.InnerText.ToString)
						End Select
						'------------------------------------------------------------------------------------------------------------------------
					Next
				End If

			Else
				' If the schema cannot be read, the form is never shown and no monitor or timer is
				' started.
				MsgBox("Could not get schema: " & xResult.ErrorText)

				'------------------------------------------------------------------------------------------------------------------------
				Exit Sub
				'------------------------------------------------------------------------------------------------------------------------
			End If
		End If

		' A DataGridView cannot add rows while it has no columns, so at least an Id column is
		' guaranteed before any data arrives.
		If Me.Grid.ColumnCount = 0 Then
			Me.Grid.Columns.Add("Id", "Id")
		End If

		' The form is shown before either data source is started.
		Me.Show()

		If Me.Monitor = True Then
			Me.Caption = Proper(Me.Table, False) & ": Monitor: " & Me.Filter
			' The filter text, the field list as events and the options all go to dbMonitor under
			' MonitorId. InitialValues asks for the current rows as well as changes, and
			' MonitorEvent handles the INITIAL event type alongside ADD.
			xFilter = New UCClient.dbFilter(Me.Filter)
			xOptions.Add("InitialValues", "Yes")
			xOptions.Add("MultipleRows", "Yes")
			xResult = scSession.dbMonitor(Me.Table, Me.MonitorId, xFilter, New UCClient.dbEvents(Fields), Nothing, xOptions)
			If xResult.Success = False Then
				MsgBox("Could not monitor: " & xResult.ErrorText)
			End If
		Else
			Me.Caption = Proper(Me.Table, False) & ": Snapshot: " & Me.Filter
			Me.Timer.Interval = (Me.SnapshotSecs * 1000)
			Me.Timer.Enabled = True
			' Polls once at once rather than leaving the grid empty for the first interval.
			Me.Timer_Tick(Nothing, Nothing)
		End If

		'------------------------------------------------------------------------------------------------------------------------
ProcExit:
		Exit Sub

		'------------------------------------------------------------------------------------------------------------------------
ProcError:
		' Resume Next continues at the statement after the failing one, so an error is reported
		' and Init carries on instead of stopping.
		Call DealError(Err.Description & "  @  frmTable.Init")
		Resume Next
		'------------------------------------------------------------------------------------------------------------------------
	End Sub

	''' <summary>
	''' Can be called from a thread other than the UI thread. In that case it queues itself on the
	''' UI thread with BeginInvoke and returns, and the re-entered call reads Id and Values again
	''' there. Rows are matched on the raw Id, unlike DrawGet, which upper-cases it.
	''' </summary>
	Public Sub MonitorEvent(ByVal sEvent As String, ByVal xPacket As UCClient.dbPacket)
		'------------------------------------------------------------------------------------------------------------------------
		On Error GoTo ProcError

		Dim iRow As Integer
		Dim iColumn As Integer
		Dim sId As String = CStr(xPacket.Value("Id", Nothing))
		Dim xValues As UCClient.dbPacket = xPacket.SubPacket("Values", False)

		'------------------------------------------------------------------------------------------------------------------------
		If Me.InvokeRequired = True Then
			' BeginInvoke does not wait, so the caller's thread is released before the grid is
			' touched.
			Me.BeginInvoke(New MonitorEvent_Delegate(AddressOf MonitorEvent), New Object() {sEvent, xPacket})
			'------------------------------------------------------------------------------------------------------------------------
			Exit Sub
			'------------------------------------------------------------------------------------------------------------------------
		End If

		'------------------------------------------------------------------------------------------------------------------------
		Select Case sEvent
			Case "INITIAL", "ADD"
				' INITIAL rows start white and ADD rows start green (ARGB 255,0,255,0). Both get
				' the full DelayColor countdown, so an added row fades after DelayColor ticks.
				iRow = Me.Grid.Rows.Add
				Me.Grid.Rows(iRow).Tag = sId
				Me.GridUpdateRow(iRow, xValues, CType(IIf(sEvent = "ADD", Color.FromArgb(255, 0, 255, 0), Color.White), Color))
				Me.Grid.Rows(iRow).HeaderCell.Tag = DelayColor

			' Linear scan comparing each row's Tag with the Id. REMOVE paints only the first
			' matching row red and exits, while UPDATE keeps scanning and refreshes every row
			' carrying that Id.
			Case "UPDATE", "REMOVE"
				'------------------------------------------------------------------------------------------------------------------------
				For iRow = 0 To Me.Grid.Rows.Count - 1
					'------------------------------------------------------------------------------------------------------------------------
					If Me.Grid.Rows(iRow).Tag = sId Then
						'------------------------------------------------------------------------------------------------------------------------
						If sEvent = "REMOVE" Then
							'------------------------------------------------------------------------------------------------------------------------
							For iColumn = 0 To Me.Grid.ColumnCount - 1
								Me.Grid.Rows(iRow).Cells(iColumn).Style.BackColor = Color.Red
								Me.Grid.Rows(iRow).Cells(iColumn).Style.ForeColor = Color.White
							Next
							Me.Grid.Rows(iRow).HeaderCell.Value = "Deleted"
							' The row is only marked here; ColorTimer_Tick removes it once the
							' countdown runs out.
							Me.Grid.Rows(iRow).HeaderCell.Tag = DelayColor
							'------------------------------------------------------------------------------------------------------------------------
							Exit Sub
							'------------------------------------------------------------------------------------------------------------------------
						Else
							' Yellow tells GridUpdateRow to rewrite and highlight only the cells
							' whose text changed.
							Call Me.GridUpdateRow(iRow, xValues, Color.Yellow)
						End If
						'------------------------------------------------------------------------------------------------------------------------
					End If
					'------------------------------------------------------------------------------------------------------------------------
				Next iRow
				'------------------------------------------------------------------------------------------------------------------------

			Case "SUCCESS"
				' A SUCCESS packet carries a full entity set, which DrawGet reconciles against the
				' grid.
				Me.DrawGet(xPacket)
		End Select

		'------------------------------------------------------------------------------------------------------------------------
ProcExit:
		Exit Sub

		'------------------------------------------------------------------------------------------------------------------------
ProcError:
		Call DealError(Err.Description & "  @  frmTable.MonitorEvent")
		Resume Next
		'------------------------------------------------------------------------------------------------------------------------
	End Sub

	''' <summary>
	''' Init runs directly when Table was preset. With no table set, Table falls back to Device and
	''' Init runs only when WindowConfig.Init reports success.
	''' </summary>
	Private Sub frmTable_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'------------------------------------------------------------------------------------------------------------------------
		On Error GoTo ProcError

		Dim xConfig As New WindowConfig

		If Len(Me.Table) = 0 Then
			Me.Table = "Device"
			If xConfig.Init(Me) Then
				Call Me.Init()
			End If
		Else
			Call Me.Init()
		End If

		'------------------------------------------------------------------------------------------------------------------------
ProcExit:
		Exit Sub

		'------------------------------------------------------------------------------------------------------------------------
ProcError:
		Call DealError(Err.Description & "  @  frmTable.Load")
		Resume Next
		'------------------------------------------------------------------------------------------------------------------------
	End Sub

	''' <summary>
	''' Does nothing while the session is disconnected, apart from telling the main form. Otherwise
	''' it requests a snapshot with the same table, filter, fields and MonitorId that the grid was
	''' built for.
	''' </summary>
	Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
		'------------------------------------------------------------------------------------------------------------------------
		On Error GoTo ProcError

		Dim result As UCClient.dbResult

		If scSession.Connected = False Then
			frmMain.Connected(False)

			'------------------------------------------------------------------------------------------------------------------------
			Exit Sub
			'------------------------------------------------------------------------------------------------------------------------
		End If

		result = scSession.dbGet(Me.Table, New UCClient.dbFilter(Me.Filter), New UCClient.dbFields(Me.Fields), Nothing, Nothing, Me.MonitorId)

		'------------------------------------------------------------------------------------------------------------------------
ProcExit:
		Exit Sub

		'------------------------------------------------------------------------------------------------------------------------
ProcError:
		Call DealError(Err.Description & "  @  frmTable.Timer")
		Resume Next
		'------------------------------------------------------------------------------------------------------------------------
	End Sub

	''' <summary>
	''' Reconciles a full entity set with the grid. Rows are matched by upper-cased Id, new rows are
	''' appended, and grid rows absent from the set are marked Deleted.
	''' </summary>
	Public Sub DrawGet(ByVal packet As UCClient.dbPacket)
		'------------------------------------------------------------------------------------------------------------------------
		On Error GoTo ProcError

		Dim ChgClr As Color
		Dim iRow As Integer
		Dim iColumn As Integer
		' Comma-delimited list of row indices matched in this pass, for example ",0,2,".
		' Delimiters on both sides keep ",1," from matching inside ",11,".
		Dim sMatch As String = ","
		Dim sId As String
		' A Static local persists across calls, so only the first entity set after the form is
		' created paints new rows white; later new rows are painted green.
		Static bFirst As Boolean = True
		Dim row As UCClient.dbRow
		Dim rows As New UCClient.dbRows(packet.SubPacket("Entities", False))

		'------------------------------------------------------------------------------------------------------------------------
		For Each row In rows
			'------------------------------------------------------------------------------------------------------------------------
			sId = UCase(row.Value("Id", Nothing))
			' In the MONITOR table an Id alone does not identify a row, so HostSessionId is
			' appended to the key.
			If UCase(Me.Table) = "MONITOR" Then
				sId &= row.Value("HostSessionId", Nothing)
			End If

			'------------------------------------------------------------------------------------------------------------------------
			For iRow = 0 To Me.Grid.Rows.Count - 1
				'------------------------------------------------------------------------------------------------------------------------
				If Me.Grid.Rows(iRow).Tag = sId Then
					'------------------------------------------------------------------------------------------------------------------------
					Exit For
					'------------------------------------------------------------------------------------------------------------------------
				End If
				'------------------------------------------------------------------------------------------------------------------------
			Next iRow
			' An existing row is updated in yellow, which highlights only cells whose text
			' changed.
			ChgClr = Color.Yellow

			'------------------------------------------------------------------------------------------------------------------------
			If iRow >= Me.Grid.Rows.Count Then
				'------------------------------------------------------------------------------------------------------------------------
				iRow = Me.Grid.Rows.Add
				' When the scan ends without a match, iRow equals Rows.Count, and that is how the
				' not-found case is recognised.
				Me.Grid.Rows(iRow).Tag = sId

				If bFirst Then
					ChgClr = Color.White
				Else
					ChgClr = Color.FromArgb(255, 0, 255, 0)
				End If
				'------------------------------------------------------------------------------------------------------------------------
			End If
			'------------------------------------------------------------------------------------------------------------------------

			sMatch &= CStr(iRow) & ","

			' An entity row is passed where a packet is expected; GridUpdateRow reads each column
			' from it by header text.
			Call Me.GridUpdateRow(iRow, row, ChgClr)
		Next
		bFirst = False

		For iRow = 0 To Me.Grid.Rows.Count - 1
			' Any row whose index is not in sMatch was not in this entity set. For example, with
			' three rows and sMatch ",0,2,", row 1 is marked Deleted.
			If InStr(sMatch, "," & CStr(iRow) & ",") = 0 Then
				' Rows already marked are skipped so their countdown is not restarted on every
				' poll.
				If Me.Grid.Rows(iRow).HeaderCell.Value <> "Deleted" Then
					For iColumn = 0 To Me.Grid.ColumnCount - 1
						Me.Grid.Rows(iRow).Cells(iColumn).Style.BackColor = Color.Red
						Me.Grid.Rows(iRow).Cells(iColumn).Style.ForeColor = Color.White
					Next
					Me.Grid.Rows(iRow).HeaderCell.Value = "Deleted"
					Me.Grid.Rows(iRow).HeaderCell.Tag = DelayColor
				End If
			End If
		Next

		'------------------------------------------------------------------------------------------------------------------------
ProcExit:
		Exit Sub

		'------------------------------------------------------------------------------------------------------------------------
ProcError:
		Call DealError(Err.Description & "  @  frmTable.DrawGet")
		Resume Next
		'------------------------------------------------------------------------------------------------------------------------
	End Sub

	''' <summary>
	''' Counts down each row's header Tag. When the count expires, the row's highlight is reset or,
	''' for a row marked Deleted, the row is removed; the title is then updated with the row count.
	''' </summary>
	Private Sub ColorTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ColorTimer.Tick
		'------------------------------------------------------------------------------------------------------------------------
		On Error GoTo ProcError

		Dim iRow As Integer
		Dim iColumn As Integer

		'------------------------------------------------------------------------------------------------------------------------
		iRow = 0
		Do While iRow <= Me.Grid.Rows.Count - 1
			'------------------------------------------------------------------------------------------------------------------------
			If Len(Me.Grid.Rows(iRow).HeaderCell.Tag) Then
				' Val turns the stored count back into a number, so 4 becomes 3 on this tick. A
				' cleared Tag fails the Len test and is left alone.
				Me.Grid.Rows(iRow).HeaderCell.Tag = Val(Me.Grid.Rows(iRow).HeaderCell.Tag) - 1
				'------------------------------------------------------------------------------------------------------------------------
				If Val(Me.Grid.Rows(iRow).HeaderCell.Tag) <= 0 Then
					'------------------------------------------------------------------------------------------------------------------------
					Me.Grid.Rows(iRow).HeaderCell.Tag = ""
					'------------------------------------------------------------------------------------------------------------------------
					If Me.Grid.Rows(iRow).HeaderCell.Value = "Deleted" Then
						'------------------------------------------------------------------------------------------------------------------------
						Me.Grid.Rows.RemoveAt(iRow)
						' RemoveAt shifts the later rows up by one. Stepping back keeps the row
						' that moved into this index from being skipped when iRow is incremented
						' below.
						iRow -= 1
						'------------------------------------------------------------------------------------------------------------------------
					Else
						For iColumn = 0 To Me.Grid.ColumnCount - 1
							Me.Grid.Rows(iRow).Cells(iColumn).Style.BackColor = Color.White
							Me.Grid.Rows(iRow).Cells(iColumn).Style.ForeColor = Color.Black
						Next
					End If
				End If
			End If

			'------------------------------------------------------------------------------------------------------------------------
			iRow += 1
			'------------------------------------------------------------------------------------------------------------------------
		Loop
		'------------------------------------------------------------------------------------------------------------------------

		Me.Text = Me.Caption & ": " & IIf(Me.Grid.Rows.Count = 1, "1 row", CStr(Me.Grid.Rows.Count) & " rows")

		'------------------------------------------------------------------------------------------------------------------------
ProcExit:
		Exit Sub

		'------------------------------------------------------------------------------------------------------------------------
ProcError:
		Call DealError(Err.Description & "  @  frmTable.ColorTimer")
		Resume Next
		'------------------------------------------------------------------------------------------------------------------------
	End Sub

	''' <summary>
	''' Fills one row from a packet. Each column's value is looked up as a sub-packet named by its
	''' header text, and a missing one becomes an empty packet, which gives an empty cell. A packet
	''' with children is shown through DebugOutput, and any other value through its ToString.
	''' </summary>
	Public Sub GridUpdateRow(ByVal iRow As Integer, ByVal xPacket As UCClient.dbPacket, ByVal ChgClr As Color)
		'------------------------------------------------------------------------------------------------------------------------
		On Error GoTo ProcError

		Dim iColumn As Integer
		Dim sValue As String
		Dim sMatch As String = ","
		Dim xValue As UCClient.dbPacket
		Dim xSubPacket As UCClient.dbPacket

		'------------------------------------------------------------------------------------------------------------------------
		For iColumn = 0 To Me.Grid.ColumnCount - 1
			'------------------------------------------------------------------------------------------------------------------------
			sMatch &= Me.Grid.Columns(iColumn).HeaderText & ","
			' If() returns the first operand when it is not Nothing, so a missing field falls back
			' to a new empty dbPacket instead of failing.
			xValue = If(xPacket.SubPacket(Me.Grid.Columns(iColumn).HeaderText, False), New UCClient.dbPacket)
			sValue = CStr(IIf(xValue.Count > 0, xValue.DebugOutput(""), xValue.ToString))

			'------------------------------------------------------------------------------------------------------------------------
			If Me.Grid.Rows(iRow).Cells(iColumn).Value <> sValue Or ChgClr <> Color.Yellow Then
				Me.Grid.Rows(iRow).Cells(iColumn).Value = sValue
				Me.Grid.Rows(iRow).Cells(iColumn).Style.BackColor = ChgClr
				Me.Grid.Rows(iRow).HeaderCell.Tag = DelayColor
			End If
			'------------------------------------------------------------------------------------------------------------------------
		Next

		' In All mode, fields not yet in the grid get a new column on the fly. sMatch holds the
		' existing header texts, for example ",Id,Name,", and a case-insensitive search against it
		' finds the new fields. Only the current row gets a value in such a column.
		If UCase(Me.Fields) = "ALL" Then
			'------------------------------------------------------------------------------------------------------------------------
			For Each xSubPacket In xPacket.SubPackets
				'------------------------------------------------------------------------------------------------------------------------
				If InStr(sMatch, "," & xSubPacket.Name & ",", CompareMethod.Text) = 0 Then
					Me.Grid.Columns.Add(xSubPacket.Name, xSubPacket.Name)
					Me.Grid.Rows(iRow).Cells(xSubPacket.Name).Value = IIf(xSubPacket.Count > 0, xSubPacket.DebugOutput(""), xSubPacket.ToString)
					Me.Grid.Rows(iRow).Cells(xSubPacket.Name).Style.BackColor = ChgClr
					Me.Grid.Rows(iRow).HeaderCell.Tag = DelayColor
				End If
			Next
		End If

		'------------------------------------------------------------------------------------------------------------------------
ProcExit:
		Exit Sub

		'------------------------------------------------------------------------------------------------------------------------
ProcError:
		Call DealError(Err.Description & "  @  frmTable.GridUpdateRow")
		Resume Next
		'------------------------------------------------------------------------------------------------------------------------
	End Sub

	Private Sub Grid_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Grid.CellContentClick

	End Sub

End Class
