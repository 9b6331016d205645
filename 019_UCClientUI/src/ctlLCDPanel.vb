''' <summary>
''' An LCD-style panel that shows a state text and a running elapsed time, each on a pair of
''' overlaid labels. Every update writes the same text to both labels of a pair. The integer
''' SetState back-dates a start time by the given seconds and starts Timer1. Each tick then shows
''' the time since that start.
''' </summary>
Public Class ctlLCDPanel
    Private Sub LCDPane_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo L0 : GoTo L1
L0:     Common.DealError(Err.Description & "  @  LCDPane.Load") : Resume Next
' Each A label is nested inside its B label at a one-pixel offset, so the same text drawn in both
' appears doubled.
L1:     Label1A.Parent = Label1B
        Label1A.Top = 0
        Label1A.Left = -1
        Label2A.Parent = Label2B
        Label2A.Top = 0
        Label2A.Left = -1
    End Sub
    ''' <summary>
    ''' Writes both texts as given without touching Timer1. If the timer is still on, its next tick
    ''' replaces the duration text.
    ''' </summary>
    Sub SetState(ByVal sState As String, ByVal sDuration As String)
        On Error GoTo L0 : GoTo L1
L0:     Common.DealError(Err.Description & "  @  LCDPane.SetState") : Resume Next
L1:     Label1A.Text = sState
        Label1B.Text = sState
        Label2A.Text = sDuration
        Label2B.Text = sDuration
    End Sub
    Private m_State As String
    Private m_Time As New Date
    Sub SetState(ByVal sState As String, ByVal iDuration As Integer)
        On Error GoTo L0 : GoTo L1
L0:     Common.DealError(Err.Description & "  @  LCDPane.SetState") : Resume Next
' A call from another thread is queued onto the parent form's thread, and this call returns at
' once.
L1:     If Me.ParentForm.InvokeRequired Then Me.ParentForm.BeginInvoke(New SetState_Delegate(AddressOf SetState), sState, iDuration) : Exit Sub
        m_State = Common.Proper(sState, False)
        ' The timer runs only for a non-empty state without "...", so a state such as
        ' "Connecting..." shows no elapsed time.
        Timer1.Enabled = (Len(m_State) > 0) And (InStr(m_State, "...") = 0)
        ' This is checked after the timer decision, so the "Not connected" text never starts the
        ' timer.
        If Len(m_State) = 0 And Not gSession.Connected Then
            m_State = "Not connected"
        End If
        Label1A.Text = m_State
        Label1B.Text = m_State

        ' With iDuration 90, the start becomes 90 seconds ago, and the immediate tick shows
        ' 00:01:30.
        m_Time = DateAdd(DateInterval.Second, -iDuration, Now)
        Timer1_Tick(Nothing, Nothing)
    End Sub
    Public Delegate Sub SetState_Delegate(ByVal sState As String, ByVal iDuration As Integer)
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error GoTo L0 : GoTo L1
L0:     Common.DealError(Err.Description & "  @  LCDPane.Timer1_Tick") : Resume Next
L1:     Dim t As TimeSpan = Now - m_Time
        If Timer1.Enabled Then
            ' The first eight characters of the TimeSpan text give hh:mm:ss and drop the
            ' fractional seconds.
            Label2A.Text = Mid(t.ToString, 1, 8)
        Else
            Label2A.Text = ""
        End If
        Label2B.Text = Label2A.Text
    End Sub
End Class
