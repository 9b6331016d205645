Imports UCClient

''' <summary>
''' The live list of the server's current calls that the admin program places on its Calls page:
''' Initialize("CallConnection", Filter) monitors the CONNECTION entities, one row each (Tag holds
''' the connection), and Updated is raised after each change.
''' </summary>
Public Class CallList
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised on the UI thread after a rebuild has set the rows and the selection. It is not raised
    ''' when there are no monitored connections.
    ''' </summary>
    Public Event Updated(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Owned by this control, which disposes it on each Initialize and on Disposed. Because it is
    ''' declared WithEvents, assigning it moves the Handles clauses to the new object.
    ''' </summary>
    Private WithEvents m_Connections As Entities
    Private WithEvents m_Grid As New DataGridView
    Private Delegate Sub Delegate_Refresh()

    ''' <summary>
    ''' Column name and the connection value it shows.
    ''' </summary>
    Private Shared ReadOnly m_Columns As String() = {"Start=Start", "Device=DeviceId", "State=State", "Direction=Direction", "Caller=Call\CallerContact\Tel", "Called=Call\CalledContact\Tel"}

    Public Sub New()
        m_Grid.Dock = DockStyle.Fill
        m_Grid.AllowUserToAddRows = False
        m_Grid.AllowUserToDeleteRows = False
        m_Grid.ReadOnly = True
        m_Grid.RowHeadersVisible = False
        m_Grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        m_Grid.BackgroundColor = Color.White
        For Each sColumn As String In m_Columns
            ' The column name is the text before "=": "Caller=Call\CallerContact\Tel" gives a
            ' column named colCaller with the header QT("Caller").
            Dim sName As String = Strings.Left(sColumn, InStr(sColumn, "=") - 1)
            m_Grid.Columns.Add("col" & sName, QT(sName))
        Next
        m_Grid.Columns(m_Grid.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Controls.Add(m_Grid)
    End Sub

    Public ReadOnly Property Grid As DataGridView
        Get
            Return m_Grid
        End Get
    End Property

    Public Sub Initialize(ByVal sType As String, ByVal Filter As dbFilter)
        On Error GoTo ErrorHandler

        ' The previous monitor is disposed before it is replaced, so the control owns at most one.
        If Not m_Connections Is Nothing Then m_Connections.Dispose()
        m_Connections = Nothing
        m_Grid.Rows.Clear()
        ' With no connected session the grid stays empty and m_Connections stays Nothing.
        If gSession Is Nothing OrElse Not gSession.Connected Then Exit Sub

        ' The fields "Call\All" load the call subpacket, so column paths such as
        ' Call\CalledContact\Tel resolve.
        m_Connections = gSession.dbGetEntities("CONNECTION", Filter, New dbFields("All,Call\All"), True)
        RefreshRows()
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  CallList.Initialize")
        ' If dbGetEntities fails, m_Connections stays Nothing, and RefreshRows then clears the
        ' grid and exits.
        Resume Next
    End Sub

    ''' <summary>
    ''' A single handler serves all three change events, and each change rebuilds every row rather
    ''' than editing one.
    ''' </summary>
    Private Sub Connections_Changed() Handles m_Connections.Added, m_Connections.Updated, m_Connections.Removed
        If InvokeRequired Then
            ' Change events can arrive on another thread, so BeginInvoke queues the rebuild onto
            ' the UI thread without blocking the raiser.
            BeginInvoke(New Delegate_Refresh(AddressOf RefreshRows))
        Else
            RefreshRows()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the rows from the monitored connections, keeping the selected one selected.
    ''' </summary>
    Private Sub RefreshRows()
        On Error GoTo ErrorHandler

        Dim sSelected As String = ""
        ' Rows are recreated on each rebuild, so the selection is remembered by the connection's
        ' Id.
        If m_Grid.SelectedRows.Count > 0 AndAlso Not m_Grid.SelectedRows(0).Tag Is Nothing Then sSelected = CType(m_Grid.SelectedRows(0).Tag, dbPacket).Id
        m_Grid.Rows.Clear()
        If m_Connections Is Nothing Then Exit Sub

        For Each xConn As dbPacket In m_Connections
            Dim iRow As Integer = m_Grid.Rows.Add()
            Dim Row As DataGridViewRow = m_Grid.Rows(iRow)
            Row.Tag = xConn
            For i As Integer = 0 To m_Columns.Length - 1
                ' The value path is the text after "=": in "Device=DeviceId", InStr returns 7 and
                ' Mid from position 8 gives "DeviceId". A missing value shows as "".
                Row.Cells(i).Value = xConn.Value(Mid(m_Columns(i), InStr(m_Columns(i), "=") + 1), "")
            Next
            If Len(sSelected) > 0 AndAlso xConn.Id = sSelected Then Row.Selected = True
        Next
        RaiseEvent Updated(Me, EventArgs.Empty)
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  CallList.RefreshRows")
        ' Resume Next continues after the failing statement, so one bad row does not stop the
        ' others or the Updated event.
        Resume Next
    End Sub

    ''' <summary>
    ''' Releases the monitor together with the control.
    ''' </summary>
    Private Sub CallList_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        If Not m_Connections Is Nothing Then m_Connections.Dispose()
        m_Connections = Nothing
    End Sub
End Class
