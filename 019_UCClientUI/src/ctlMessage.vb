' Shows one message of a conversation in a user control, either as a compose pane with editable
' recipient and body boxes or as a read-only bubble. Render stores the packet in m_Config, fills
' the labels and boxes, then calls Redraw. Redraw picks a layout from the Edit flag and m_Config,
' after which Quote_Paint draws the bubble border. In compose mode txtDest_Update adds formatted
' recipients and GetValues collects the typed values. Apart from the Edit property, each routine
' reports errors through DealError and resumes at the next statement, so one failing step does not
' stop the rest.
Imports UCClient

Partial Class ctlMessage
    Inherits System.Windows.Forms.UserControl

    Public Id As String = ""
    Private m_Edit As Boolean = False
    ''' <summary>
    ''' Packet from the last Render call, which Redraw and GetValues read.
    ''' </summary>
    Private m_Config As dbPacket
    ''' <summary>
    ''' Padding in pixels between the Quote border and the Body label on every side.
    ''' </summary>
    Private m_QuotePad As Integer = 2
    ''' <summary>
    ''' Vertical space left below the bubble, so stacked messages do not touch.
    ''' </summary>
    Private m_Gap As Integer = 2

    Public Shadows Event DoAction(ByVal sAction As String, ByVal xValues As dbPacket)
    ''' <summary>
    ''' Same signature as txtDest_Update, so that method can be wrapped in this delegate.
    ''' </summary>
    Public Delegate Sub delegate_txtDest_Update(ByVal sText As String, ByVal bValid As Boolean)

    Public Property Edit() As Boolean
        Get
            Edit = m_Edit
        End Get
        Set(ByVal value As Boolean)
            m_Edit = value
        End Set
    End Property

    Public Sub Render(ByVal Packet As dbPacket)
        On Error GoTo ErrorHandler

        ' A missing packet is replaced by an empty one, so later Value lookups have an object to
        ' call.
        m_Config = Packet
        If m_Config Is Nothing Then
            m_Config = New dbPacket
        End If

        Id = m_Config.Id

        If Edit Or m_Config Is Nothing Then
            ' In compose mode, any text already in the Body label moves into the editable box, and
            ' the label is cleared.
            txtBody.Text = Body.Text
            Body.Text = ""
        Else
            ' The read-only body starts with a "To:" line naming the destination.
            Body.Text = "To: " & m_Config.Value("Destination", Nothing) & vbCrLf & m_Config.Value("Body", Nothing)
        End If
        From.Text = m_Config.Value("CreateUser\Name", Nothing)
        DateTime.Text = NiceDateTime(m_Config.Value("Sent", Nothing), False)

        txtDest.Text = m_Config.Value("Destination", Nothing)

        Redraw()
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ ctlMessage.Render")
        Resume Next
    End Sub

    Private Sub Quote_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Quote.Paint
        On Error GoTo ErrorHandler

        Dim P As New System.Drawing.Pen(Drawing.Color.FromArgb(&HFF7B9EBD))

        e.Graphics.DrawLine(P, 1, 0, Quote.Width - 1, 0)
        e.Graphics.DrawLine(P, 1, Quote.Height - 1, Quote.Width - 1, Quote.Height - 1)
        e.Graphics.DrawLine(P, Quote.Width - 1, 1, Quote.Width - 1, Quote.Height - 1)
        e.Graphics.DrawLine(P, 0, 1, 0, Quote.Height - 1)

        If txtDest.Visible = True Then
            P.Dispose()
            P = New System.Drawing.Pen(Drawing.Color.FromArgb(&HFF7B9EBD))
            P.DashStyle = Drawing2D.DashStyle.Dot
            e.Graphics.DrawLine(P, txtBody.Left, txtBody.Top - 3, txtBody.Right, txtBody.Top - 3)
        End If
        P.Dispose()

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ ctlMessage.Quote_Paint")
        Resume Next
    End Sub

    Private Sub ctlMessage_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        On Error GoTo ErrorHandler

        ' If a recipient is already filled in but no text has been typed, focus jumps to the body
        ' box.
        If Len(txtDest.Text) > 0 And Len(txtBody.Text) = 0 Then
            txtBody.Focus()
        End If

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ ctlMessage.GotFocus")
        Resume Next
    End Sub

    Public Sub Redraw()
        On Error GoTo ErrorHandler

        Dim iMaxWidth As Integer

        If Edit Or (m_Config Is Nothing) Then
            ' Compose layout: a fixed 70 pixel tall frame with a 3 pixel margin each side. The
            ' text boxes are sized from the frame, and the corner images are set at its corners.
            Quote.Height = 70
            From.Visible = False
            DateTime.Visible = False
            Quote.Left = 3
            Quote.Width = Me.Width - 6
            txtDest.Left = ToLabel.Left + ToLabel.Width + 2
            txtBody.Width = Quote.Width - txtBody.Left * 2
            txtDest.Width = txtBody.Width - txtDest.Left - 15
            txtBody.Height = Quote.Height - txtBody.Top - 4
            txtDest.Visible = True
            txtBody.Visible = True
            ToLabel.Visible = True

            picTl.Location = New Point(0, 0)
            picTR.Location = New Point(Quote.Width - picTR.Width, 0)
            picBL.Location = New Point(0, Quote.Height - picBL.Height)
            picBR.Location = New Point(Quote.Width - picBR.Width, Quote.Height - picBL.Height)
        ElseIf Not (gSession Is Nothing OrElse gSession.User Is Nothing) AndAlso UCase(m_Config.Value("CreateUserId", Nothing)) = UCase(gSession.User.Id) Then
ShowAsFrom:
            From.Visible = True
            DateTime.Visible = True
            txtDest.Visible = False
            txtBody.Visible = False
            ToLabel.Visible = False

            ' The sender column is at least 30 pixels wide. With From 50 and DateTime 40 wide,
            ' From.Left is 0 and DateTime.Left is 10, so both end at the same right edge.
            iMaxWidth = Math.Max(30, Math.Max(From.Width, DateTime.Width))
            From.Left = iMaxWidth - From.Width
            DateTime.Left = iMaxWidth - DateTime.Width
            ' A height of 0 leaves the label's height unlimited. With Me.Width 300 and iMaxWidth
            ' 50, text wraps at 300 - 50 - 4 - 8 = 238 pixels, and the bubble starts at x = 60.
            Body.MaximumSize = New Size(Me.Width - iMaxWidth - m_QuotePad * 2 - 8, 0)
            Quote.Width = Body.Width + m_QuotePad * 2
            Body.Left = m_QuotePad
            Body.Top = m_QuotePad

            Quote.Left = iMaxWidth + 10
            ' With m_QuotePad 2 the limit is Parent.Height + 1. A taller body stops auto sizing
            ' and is cut with an ellipsis.
            If Body.Height > Me.Parent.Height - (m_QuotePad * 2) + 5 Then
                Body.AutoSize = False
                Body.AutoEllipsis = True
                Body.Height = Me.Parent.Height - (m_QuotePad * 2) + 5
            End If
            Quote.Height = Body.Height + m_QuotePad * 2

            picL.Left = Quote.Left - picL.Width + 1
            picR.Visible = False
            picL.Visible = True
        Else
            ' The defaults "x" and "y" differ, so a message missing both values does not match. A
            ' message whose reply address equals its destination is also shown in the left-side
            ' layout.
            If m_Config.Value("ReplyAddress", "x") = m_Config.Value("Destination", "y") Then GoTo ShowAsFrom
            From.Visible = True
            DateTime.Visible = True
            txtDest.Visible = False
            txtBody.Visible = False
            ToLabel.Visible = False

            iMaxWidth = Math.Max(30, Math.Max(From.Width, DateTime.Width))
            ' Sender column on the right edge. With Me.Width 300 and iMaxWidth 50, From.Left is
            ' 250, text wraps at 241, and the bubble ends 8 pixels left of the column.
            From.Left = Me.Width - iMaxWidth
            DateTime.Left = From.Left
            Body.MaximumSize = New Size(Me.Width - iMaxWidth - m_QuotePad * 2 - 5, 0)
            Quote.Width = Body.Width + m_QuotePad * 2
            Body.Left = m_QuotePad
            Body.Top = m_QuotePad

            Quote.Left = From.Left - Quote.Width - 8
            If Body.Height > Me.Parent.Height - (m_QuotePad * 2) + 5 Then
                Body.AutoSize = False
                Body.AutoEllipsis = True
                Body.Height = Me.Parent.Height - (m_QuotePad * 2) + 5
            End If
            Quote.Height = Body.Height + m_QuotePad * 2

            ' The right-hand tail image is placed so it overlaps the bubble's right edge by one
            ' pixel.
            picR.Left = Quote.Left + Quote.Width - 1
            picR.Visible = True
            picL.Visible = False

        End If
        ' The control's height follows the bubble, so the owner can stack messages by height.
        Me.Height = Quote.Height + m_Gap
        Quote.Invalidate()

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ ctlMessage.Redraw")
        Resume Next
    End Sub

    Public Function GetValues() As dbValues
        On Error GoTo ErrorHandler
        Dim xValues As New dbValues
        Dim sThreadMessageId As String

        xValues.Value("Text", Nothing) = txtBody.Text
        xValues.Value("Destination", Nothing) = txtDest.Text
        ' A reply keeps the thread id of the message shown. Otherwise a new GUID starts a new
        ' thread.
        sThreadMessageId = m_Config.Value("ThreadMessageId", Nothing)
        If Len(sThreadMessageId) = 0 Then sThreadMessageId = GetGuid(False)
        xValues.Value("ThreadMessageId", Nothing) = sThreadMessageId

        Return xValues

ErrorHandler:
        DealError(Err.Description & " @ ctlMessage.GetValues")
        Resume Next
    End Function

    Public Sub txtDest_Update(ByVal sText As String, ByVal bValid As Boolean)
        On Error GoTo ErrorHandler

        Dim iPos As Integer

        ' iPos becomes the start of the new entry. With "ann" (3 characters) already present, "; "
        ' is added and "bob" is selected from 5 for 3 characters.
        iPos = Len(txtDest.Text)
        If iPos > 0 Then
            txtDest.AppendText("; ")
            iPos = iPos + 2
        End If
        txtDest.AppendText(sText)

        txtDest.SelectionStart = iPos
        txtDest.SelectionLength = Len(sText)
        ' Valid recipients are underlined and invalid ones struck out.
        If bValid Then
            txtDest.SelectionFont = New Font(txtDest.Font.Name, txtDest.Font.Size, FontStyle.Underline)
        Else
            txtDest.SelectionFont = New Font(txtDest.Font.Name, txtDest.Font.Size, FontStyle.Strikeout)
        End If
        ' The caret moves to the end with a regular font, so further typing is not styled.
        txtDest.SelectionStart = Len(txtDest.Text)
        txtDest.SelectionLength = 0
        txtDest.SelectionFont = New Font(txtDest.Font.Name, txtDest.Font.Size, FontStyle.Regular)

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ ctlMessage.txtDest_Update")
        Resume Next
    End Sub

    Private Sub txtDest_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDest.Enter
        On Error GoTo ErrorHandler

        ' On entering the box, all underline and strikeout marks are cleared and the selection is
        ' collapsed.
        txtDest.SelectionStart = 0
        txtDest.SelectionLength = Len(txtDest.Text)
        txtDest.SelectionFont = New Font(txtDest.Font.Name, txtDest.Font.Size, FontStyle.Regular)
        txtDest.SelectionLength = 0

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ ctlMessage.txtDest_Enter")
        Resume Next
    End Sub

    Private Sub ctlMessage_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' No layout happens here. Layout depends on Me.Width and is done only in Redraw, so the
        ' owner must call Redraw after a width change.
        On Error GoTo ErrorHandler

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ ctlMessage.ctlMessage_Resize")
        Resume Next
    End Sub

  End Class
