''' <summary>
''' Refreshes a debug view on each timer tick with the count and command of three queues and one
''' grid row per cached session. Closing the form destroys the queues, waits, and then ends the
''' whole process.
''' </summary>
Public Class frmDebug
    Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles Timer.Tick
        On Error GoTo L0
        GoTo L1
L0:
        DealErrorSvr(Err.Description & "  @  frmDebug.Timer_Tick")
        Resume Next
L1:
        ' The grid is rebuilt from scratch on every tick, so rows for sessions that have ended
        ' disappear.
        grdSessions.Rows.Clear()
        cntEvent.Text = Queue.qiEvent.qQueue.Count
        cmdEvent.Text = Queue.qiEvent.Command
        cntMaster.Text = Queue.qiMaster.qQueue.Count
        cmdMaster.Text = Queue.qiMaster.Command
        cntPriority.Text = Queue.qiPriority.qQueue.Count
        cmdPriority.Text = Queue.qiPriority.Command

        ' With no session cache, only the queue counters are updated.
        If gDefSession.Cache Is Nothing Then Exit Sub
        ' The dictionary's lock is held during enumeration, so threads that also lock it cannot
        ' change it mid-loop.
        SyncLock gDefSession.Cache.m_Dictionary
            For Each oS In gDefSession.Cache.m_Dictionary.Values
                ' The user's short name and tenant are looked up once per session and stored under
                ' underscore keys for later ticks.
                If Not oS.HasValue("_User") Then
                    oS("_User") = QuickValue("USER", oS("UserId"), "ShortName")
                    oS("_TenantId") = QuickValue("USER", oS("UserId"), "TenantId")
                End If
                With oS
                    grdSessions.Rows.Add(.Id, .Value("Start"), .Value("Host"), .Value("_User"), .Value("Application"), .Value("Resources"), .Value("_TenantId"), .Value("_Queue"), .Value("_Speed"), .Value("_Delay"), .Value("_Command"), .DebugOutput(""))

                End With
            Next
        End SyncLock

    End Sub
    Private Sub frmDebug_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        On Error GoTo L0
        GoTo L1
L0:
        DealErrorSvr(Err.Description & "  @  frmDebug.frmDebug_FormClosed")
        Resume Next
L1:
        ' End stops the process after a three-second pause that follows queue teardown.
        Queue.DestroyQueues()
        Threading.Thread.Sleep(3000)
        End
    End Sub

End Class
