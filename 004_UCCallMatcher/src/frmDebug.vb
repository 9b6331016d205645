Imports UCClient

''' <summary>
''' The -debug window: the calls held for matching, refreshed every second, the two calls of a matched pair
''' in the same colour. Closing it quits.
''' </summary>
Public Class frmDebug
    Inherits Form

    ''' <summary>
    ''' One row per held call; the whole list is cleared and rebuilt on every tick rather than
    ''' updated in place.
    ''' </summary>
    Friend WithEvents lstCalls As New ListView
    ''' <summary>
    ''' A Windows Forms timer, so Tick runs on the UI thread and may touch lstCalls directly.
    ''' </summary>
    Friend WithEvents tmrRefresh As New Timer

    Public Sub New()
        Text = "UC Call Matcher"
        ClientSize = New Size(760, 360)
        lstCalls.Dock = DockStyle.Fill
        lstCalls.View = View.Details
        lstCalls.FullRowSelect = True
        lstCalls.Columns.Add("Id", 220)
        lstCalls.Columns.Add("Call", 420)
        lstCalls.Columns.Add("Match %", 80)
        Controls.Add(lstCalls)
        tmrRefresh.Interval = 1000
        tmrRefresh.Enabled = True
    End Sub

    Private Sub tmrRefresh_Tick(sender As Object, e As EventArgs) Handles tmrRefresh.Tick
        ' Any error is passed to DealError, and Resume Next carries on with the statement after
        ' the failing one, so one bad call does not end the refresh.
        On Error GoTo derr
        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  frmDebug.tmrRefresh_Tick")
        Resume Next
lSkipErr:
        ' BeginUpdate and EndUpdate keep the list from redrawing after each Clear and Add.
        lstCalls.BeginUpdate()
        lstCalls.Items.Clear()
        ' Calls is enumerated under CallsLock, so code that takes the same lock cannot change it
        ' mid-loop.
        SyncLock CallsLock
            For Each c As clsCall In Calls
                If c Is Nothing Then Continue For
                Dim li As ListViewItem = lstCalls.Items.Add(c.Id)
                li.SubItems.Add(c.DebugOutput())
                ' A call without MatchPerc shows an empty column.
                li.SubItems.Add(CStr(c.Comparisons.Value("MatchPerc", "")))
                ' Each row takes its call's own BackColor.
                li.BackColor = c.BackColor
            Next
        End SyncLock
        lstCalls.EndUpdate()
    End Sub

    Private Sub frmDebug_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Closing the window queues Quit on qMaster instead of ending the process here.
        qMaster.EnqueueCommand("Quit", "")
    End Sub
End Class
