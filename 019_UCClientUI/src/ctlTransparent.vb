' Message overlay that shows a line of text, fades it into the control's background colour, then
' hides itself. Init sets the text and restarts the timer. Each tick recolours the line and the
' message from a counter that drops by 10, and the control hides once the counter falls below -10.
Imports System.Runtime.InteropServices

Public Class ctlTransparent

    Private m_Percent As Integer

    Public Overrides Property Text() As String
        Get
            Return Me.lblMessage.Text
        End Get
        Set(ByVal value As String)
            Me.lblMessage.Text = value
        End Set
    End Property

    <ComponentModel.Browsable(True)> _
    Public Property ShowLine() As Boolean
        Get
            Return Me.lblLine.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.lblLine.Visible = value
        End Set
    End Property

    Public Delegate Sub Init_Delegate(ByVal sText As String)
    Public Sub Init(ByVal sText As String)
        On Error GoTo PROC_ERR


        If Len(sText) = 0 Then Exit Sub
        ' A call from another thread is queued onto the UI thread and returns at once.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Init_Delegate(AddressOf Init), sText)
            Exit Sub
        End If

        Me.lblLine.Width = Me.Width

        Me.BringToFront()
        Me.Text = sText

        ' Values above 100 hold the text black for several ticks. The direct tick paints that
        ' colour before the control is shown.
        Me.m_Percent = 130
        Me.Timer1_Tick(Nothing, Nothing)


        Me.Visible = True

        Me.Timer1.Enabled = False
        ' Toggling off then on restarts the interval, so a new message gets a full first tick.
        Me.Timer1.Enabled = True

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  ctlTransparent.Init")
        Resume Next

    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error GoTo PROC_ERR

        If Me.m_Percent < -10 Then
            Me.Timer1.Enabled = False
            Me.Visible = False
        Else
            If Me.m_Percent >= 0 Then
                ' Each channel is BackColor scaled by (100 - percent)%. At 50, a channel of 200
                ' gives 100, and at 0 it matches the background.
                Me.lblLine.BackColor = Color.FromArgb(CInt((100 - Math.Min(100, m_Percent)) * Me.BackColor.R / 100), _
                                                      CInt((100 - Math.Min(100, m_Percent)) * Me.BackColor.G / 100), _
                                                      CInt((100 - Math.Min(100, m_Percent)) * Me.BackColor.B / 100))
                Me.lblMessage.ForeColor = Me.lblLine.BackColor
            End If
        End If

        Me.m_Percent -= 10

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  ctlTransparent.Timer1_Tick")
        Resume Next

    End Sub

    Private Sub ctlTransparent_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub

End Class
