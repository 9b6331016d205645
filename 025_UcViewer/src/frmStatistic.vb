Imports UCClient
Public Class frmStatistic
    'What its all about
    Public Table As String = ""
    '  Data
    Public StatType As String = ""  'sum,avg,count,max,min
    Public States As String = ""    'comma delimeted list of events to monitor, otherwise All
    Public PeriodType As String = ""      'minutes,hours,days,weeks,months
    Public PeriodValue As Integer = 1      'number of periods
    Public DivisionsType As String = ""      'minutes,hours,days,weeks,months
    Public DivisionsValue As Integer = 1      'number of periods
    '  Monitoring
    Public Monitor As Boolean = True 'default is monitor
    Public Filter As String = "All"
    Public MonitorId As String = ""
    Public SnapshotSecs As Integer = 3      'Seconds to refresh data period for snapshots
    '  We need to keep track of the changes
    Private Const DelayColor = 4

    ''' <summary>
    ''' Creates Monitors, therefore only required for monitors
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Init()
        On Error GoTo PROC_ERR
        Dim Filters As New dbFilter
        Dim Options As New dbOptions
        Dim Result As dbResult
        Dim RSchema As dbPacket
        Dim Rschemas As dbPacket

        ' A new id is made on each Init. The same id is passed to dbMonitor and to dbGet.
        MonitorId = GetGuid(True)

        Result = scSession.GetSchema("", Table)
        If Result.Success Then
            Rschemas = Result.Packet.SubPacket("Schema", False)
            If Rschemas IsNot Nothing Then
                For Each RSchema In Rschemas.SubPackets
                    ' The SETTINGS entry of the schema is not shown as a column.
                    If UCase(RSchema.InnerText) = "SETTINGS" Then Continue For

                    '	add column
                    Grid.Columns.Add(RSchema.InnerText.ToString, RSchema.InnerText.ToString())
                Next
            End If

        Else
            MsgBox("Could not get schema: " & Result.ErrorText)
            Exit Sub
        End If
        'might as well pull up form so the user knows to expect a table
        Show()

        If Monitor Then
            Text = Proper(Table, False) & ": Statistic"

            Filters.Add("All", "Yes")

            Options.Add("InitialValues", "Yes")
            Options.Add("MultipleRows", "Yes")

            Result = scSession.dbMonitor(Table, MonitorId, Filters, Nothing, Nothing, Options)

            If Not Result.Success Then MsgBox("Could not monitor: " & Result.ErrorText)
        Else
            Text = Proper(Table, False) & ": Snapshot"

            ' The interval converts seconds to milliseconds, so the default of 3 gives 3000.
            Timer.Interval = SnapshotSecs * 1000
            Timer.Enabled = True
            ' This fills the grid at once instead of waiting for the first interval.
            Timer_Tick(Nothing, Nothing)
            GoTo PROC_EXIT
        End If

        Exit Sub  'Skip error handler

PROC_ERR:
        DealError(Err.Description & "  @  " & "frmStatistic.Init")
        ' Errors are reported and execution carries on with the statement after the one that
        ' failed.
        Resume Next

PROC_EXIT:
    End Sub
    '---------------------------------------------------------------------------------------
    ' Procedure : MonitorEvent
    ' DateTime  : 28/10/2015 12:53
    '---------------------------------------------------------------------------------------
    '
    Public Sub MonitorEvent(ByVal sMonitorId As String, ByVal sEvent As String, ByVal xPacket As dbPacket)
        On Error GoTo PROC_ERR
        Dim Rowid As String
        Dim iRow As Integer
        Dim iColumn As Integer
        Dim ValuesPacket As dbPacket

        Rowid = xPacket.Value("Id", Nothing)
        ValuesPacket = xPacket.SubPacket("Values", False)
        ' Monitor events can arrive off the UI thread. The same call is re-posted to the UI thread
        ' and this one exits, so the grid is only touched on the UI thread. Rowid and ValuesPacket
        ' are read again by the re-posted call.
        If InvokeRequired Then BeginInvoke(New Delegate_Monitor(AddressOf MonitorEvent), sMonitorId, sEvent, xPacket) : Exit Sub

        Select Case sEvent
            Case "INITIAL", "ADD"
                iRow = Grid.Rows.Add()
                Grid.Rows(iRow).Tag = Rowid
                GridUpdateRow(iRow, ValuesPacket, IIf(sEvent = "ADD", Color.FromArgb(0, 255, 0), Color.White))
                ' This starts the highlight countdown for the new row.
                Grid.Rows(iRow).HeaderCell.Tag = DelayColor
            Case "UPDATE", "REMOVE"
                For iRow = 0 To Grid.Rows.Count - 1
                    If Grid.Rows(iRow).Tag = Rowid Then
                        If sEvent = "REMOVE" Then
                            '	Show Red until old enough that user notices
                            For iColumn = 0 To Grid.ColumnCount - 1
                                Grid.Rows(iRow).Cells(iColumn).Style.BackColor = Color.Red
                                Grid.Rows(iRow).Cells(iColumn).Style.ForeColor = Color.White
                            Next
                            Grid.Rows(iRow).HeaderCell.Value = "Deleted"
                            Grid.Rows(iRow).HeaderCell.Tag = DelayColor
                            ' The matched row is the only one handled, so the rest of the grid is
                            ' not scanned.
                            GoTo PROC_EXIT
                        Else
                            GridUpdateRow(iRow, ValuesPacket, Color.Yellow)
                        End If
                    End If
                Next

            Case "SUCCESS"
                DrawGet(xPacket)
        End Select

        Exit Sub  'Skip error handler

PROC_ERR:
        DealError(Err.Description & "  @  " & "frmStatistic.MonitorEvent")
        Resume Next

PROC_EXIT:
    End Sub


    Private Sub frmStatistic_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo PROC_ERR
        Dim StatisticConfig As New StatisticConfig


        If Len(Table) = 0 Then
            'Must be designer
            Table = "Device"

            ' Init runs only when StatisticConfig.Init returns True.
            If StatisticConfig.Init(Me) Then Init()

        Else
            Init()
        End If

        Exit Sub  'Skip error handler

PROC_ERR:
        DealError(Err.Description & "  @  " & "frmStatistic.Load")
        Resume Next

    End Sub


    '  Timer to get table info
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        On Error GoTo PROC_ERR
        Dim Result As dbResult

        ' When the session is not connected, this tick is skipped, but the timer keeps running.
        If Not scSession.Connected Then frmMain.Connected(False) : Exit Sub

        'do the get
        Result = scSession.dbGet(Table, Nothing, Nothing, Nothing, Nothing, MonitorId)
        Exit Sub  'Skip error handler

PROC_ERR:
        DealError(Err.Description & "  @  " & "frmStatistic.Timer")
        Resume Next

    End Sub
    '---------------------------------------------------------------------------------------
    ' Procedure : DrawGet
    ' Date      : 27/02/2008
    ' Purpose   : The difference between here and monitoring is that no column widths are set, the grid is reset
    '           : so as to remove any data that is no longer in the table
    '---------------------------------------------------------------------------------------
    '
    Public Sub DrawGet(ByVal packet As dbPacket)
        On Error GoTo PROC_ERR
        Dim iRow As Integer
        Dim objColor As Color
        Dim Row As dbRow
        Dim Rows As dbRows
        ' This is Static, so the value persists across calls and is True only on the first call.
        Static bFirst As Boolean = True
        Dim strInRows As String = ","
        Dim ExtractId As String
        Dim iColumn As Integer

        Rows = New dbRows(packet.SubPacket("Entities", False))

        For Each Row In Rows
            ExtractId = UCase(Row.Value("Id", Nothing))


            '	find preexisting or new row
            For iRow = 0 To Grid.Rows.Count - 1
                If Grid.Rows(iRow).Tag = ExtractId Then
                    Exit For
                End If
            Next
            'iRow is either the found row index or number of Rows

            objColor = Color.Yellow
            If iRow >= Grid.Rows.Count Then
                iRow = Grid.Rows.Add()
                Grid.Rows(iRow).Tag = ExtractId
                ' Rows on the first snapshot show white as the initial load. Rows that appear on
                ' later snapshots show green as additions.
                If bFirst Then objColor = Color.White Else objColor = Color.FromArgb(0, 255, 0)
            End If

            ' This holds the comma-wrapped indices of the rows seen in this snapshot, for example
            ' ",0,2,5,". The lookup wraps the index in commas too, so ",2," never matches inside
            ' ",12,".
            strInRows &= CStr(iRow) & ","
            '	Update the cells
            GridUpdateRow(iRow, Row, objColor)
        Next Row

        bFirst = False

        '	find unfound Rows
        For iRow = 0 To Grid.Rows.Count - 1
            ' A grid row missing from this snapshot is shown red and kept until ColorTimer removes
            ' it.
            If InStr(strInRows, "," & iRow & ",") = 0 Then
                ' Rows already marked Deleted are skipped, so their countdown is not restarted and
                ' ColorTimer can still remove them.
                If (Grid.Rows(iRow).HeaderCell.Value <> "Deleted") Then
                    ' retain the row as it has only just been deleted
                    For iColumn = 0 To Grid.ColumnCount - 1
                        Grid.Rows(iRow).Cells(iColumn).Style.BackColor = Color.Red
                        Grid.Rows(iRow).Cells(iColumn).Style.ForeColor = Color.White
                    Next
                    Grid.Rows(iRow).HeaderCell.Value = "Deleted"
                    Grid.Rows(iRow).HeaderCell.Tag = DelayColor
                End If
            End If
        Next

        Exit Sub  'Skip error handler

PROC_ERR:
        DealError(Err.Description & "  @  " & "frmStatistic.DrawGet")
        Resume Next

    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : ColorTimer_Tick
    ' DateTime  : 18/11/2015 16:32
    ' Purpose   : The purpose of this timer is to return the normal color to changed cells
    '           : and remove Deleted items.
    '---------------------------------------------------------------------------------------
    '
    Private Sub ColorTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColorTimer.Tick
        On Error GoTo PROC_ERR
        Dim iRow As Integer
        Dim iColumn As Integer

        For iRow = 0 To Grid.Rows.Count - 1
            ' HeaderCell.Tag is a countdown in ColorTimer ticks, and empty means nothing is
            ' pending. ColorTimer runs every 1000 ms, so DelayColor = 4 keeps a highlight for
            ' about 4 seconds.
            If Len(Grid.Rows(iRow).HeaderCell.Tag) Then
                Grid.Rows(iRow).HeaderCell.Tag = Val(Grid.Rows(iRow).HeaderCell.Tag) - 1
                If Val(Grid.Rows(iRow).HeaderCell.Tag) <= 0 Then
                    '	Remove the Delay Color
                    Grid.Rows(iRow).HeaderCell.Tag = ""
                    If Grid.Rows(iRow).HeaderCell.Value = "Deleted" Then
                        ' Only one deleted row is removed per tick. RemoveAt shifts the later rows
                        ' down and makes the loop bound stale, so the sub stops here. Further
                        ' expired rows go on later ticks.
                        Grid.Rows.RemoveAt(iRow)
                        GoTo PROC_EXIT
                    End If

                    For iColumn = 0 To Grid.ColumnCount - 1
                        Grid.Rows(iRow).Cells(iColumn).Style.BackColor = Color.White
                        Grid.Rows(iRow).Cells(iColumn).Style.ForeColor = Color.Black

                    Next

                End If
            End If
        Next

        Exit Sub  'Skip error handler

PROC_ERR:
        DealError(Err.Description & "  @  " & "frmStatistic.ColorTimer")
        Resume Next

PROC_EXIT:

    End Sub
    '---------------------------------------------------------------------------------------
    ' Procedure : GridUpdateRow
    ' DateTime  : 19/11/2015 16:17
    ' Purpose   : Changes take place here, insert or update. Also detect new column and add it
    '           : May not need to increment iColumn as column was just added
    '---------------------------------------------------------------------------------------
    '
    Public Sub GridUpdateRow(ByVal iRow As Integer, ByVal xPacket As dbPacket, ByVal ChgClr As Color)
        On Error GoTo PROC_ERR
        Dim iColumn As Integer
        Dim strLookup As String
        Dim SubPacket As dbPacket

        strLookup = ","
        For iColumn = 0 To Grid.ColumnCount - 1
            strLookup &= Grid.Columns(iColumn).HeaderText & ","
            '  If the value has changed then update with the change color
            If Grid.Rows(iRow).Cells(iColumn).Value <> xPacket.Value(Grid.Columns(iColumn).HeaderText, Nothing) Or ChgClr <> Color.Yellow Then
                Grid.Rows(iRow).Cells(iColumn).Value = xPacket.Value(Grid.Columns(iColumn).HeaderText, Nothing)
                Grid.Rows(iRow).Cells(iColumn).Style.BackColor = ChgClr
                Grid.Rows(iRow).HeaderCell.Tag = DelayColor
            End If
        Next

        For Each SubPacket In xPacket.SubPackets
            ' Packet names are matched against the column headers ignoring case. Only names not
            ' already shown become new columns.
            If InStr(strLookup, "," & SubPacket.Name & ",", CompareMethod.Text) = 0 Then
                ' new column
                Grid.Columns.Add(SubPacket.Name, SubPacket.Name)
                ' Only this row gets a value for the new column. The cells of other rows in it
                ' stay empty until those rows are next updated.
                Grid.Rows(iRow).Cells(SubPacket.Name).Value = SubPacket.InnerText
                Grid.Rows(iRow).Cells(SubPacket.Name).Style.BackColor = ChgClr
                Grid.Rows(iRow).HeaderCell.Tag = DelayColor
            End If
        Next

        Exit Sub  'Skip error handler

PROC_ERR:
        DealError(Err.Description & "  @  " & "frmStatistic.GridUpdateRow")
        Resume Next

    End Sub

    Private Sub Grid_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellContentClick

    End Sub
End Class
