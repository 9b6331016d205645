' Shows one telephone connection as a card. Redraw takes a connection packet and keeps a clone of
' it. It works out which side is the remote contact and which is local, fills labels, colors and
' picture from them, and fills the action buttons from the contact's data actions and the user's
' custom button settings. The clone and the remote and local contact packets are the state that
' the properties, the click and drag handlers and the action buttons read afterwards.
' RingTimer_Tick shows the call duration from the clone, and Redraw calls it once so the duration
' appears at once. Clicks on child controls raise ConnectionClick, dragging starts a move drag of
' the clone, and action buttons hand their stored action string and the remote contact to
' gTrayMenu.
Imports UCClient

Class CallItem
    Inherits UserControl

    Public DurationTotal As Integer
    Public AllowDrag As Boolean
    Public ShowActions As Boolean
    ''' <summary>
    ''' Button slots that Redraw fills from index 1 upward until it passes UBound; the unfilled
    ''' slots after the last filled one, through index 7, are hidden.
    ''' </summary>
    Public btnActions() As ctlButton

    ''' <summary>
    ''' Clone of the packet last passed to Redraw; Nothing until the first Redraw, which the
    ''' properties and handlers check for.
    ''' </summary>
    Private m_Connection As dbPacket
    ''' <summary>
    ''' Remote party of the call (the caller when inbound, the called side when outbound); passed
    ''' along with each action button click.
    ''' </summary>
    Private m_CurrContact As dbPacket
    Private m_CurrLocal As dbPacket

    Private m_RingEvent As RingTimerClass.TickEventHandler

    Private m_Pen1 As Pen

    Private m_Gap As Integer
    Private m_DragStart As Point

    Event ConnectionClick(ByVal sConnectionId As String, ByVal xConnection As dbPacket)

    Delegate Sub Delegate_Redraw(ByVal xConnection As dbPacket)

    ReadOnly Property Contact As dbPacket
        Get
            Return m_CurrContact
        End Get
    End Property

    ''' <summary>
    ''' Returns the same clone as Connection: the packet Redraw stored, not the caller's original.
    ''' </summary>
    ReadOnly Property Packet As dbPacket
        Get
            Return m_Connection
        End Get
    End Property

    ReadOnly Property Local As dbPacket
        Get
            Return m_CurrLocal
        End Get
    End Property

    ReadOnly Property Connection As dbPacket
        Get
            Return m_Connection
        End Get
    End Property

    ReadOnly Property Id As String
        Get
            ' Empty string before the first Redraw, so callers can compare ids without a null
            ' check.
            If m_Connection Is Nothing Then Return ""
            Return m_Connection.Id
        End Get
    End Property

    ReadOnly Property CallId As String
        Get
            If m_Connection Is Nothing Then Return ""
            Return m_Connection.Value("CallId")
        End Get
    End Property

    ReadOnly Property State As String
        Get
            If m_Connection Is Nothing Then Return ""
            ' Upper-cased, so comparisons against capitalised state names work whatever case the
            ' packet holds.
            Return UCase(m_Connection.Value("State"))
        End Get
    End Property

    Sub Translate()
        On Error GoTo EH

        UCClientUi.Translate(Me)

        Exit Sub
EH:
        DealError(Err.Description & "  @  StateButton.Translate")
        Resume Next
    End Sub


    Sub Redraw(ByVal xConnection As dbPacket)
        ' Every step below logs errors through DealError and then resumes at the next statement,
        ' so a failing field leaves that part of the card unchanged while the rest still draws.
        On Error GoTo EH
        Dim xEntry As dbPacket
        Dim xSubPacket As dbPacket
        Dim iAction As Integer
        Dim xActionPacket As dbPacket
        Dim bEmpty As Boolean
        Dim sName As String
        Dim sTel01 As String
        Dim xThePacket As dbPacket
        Dim xLocal As dbPacket
        Dim sSource As String
        Dim xAction As dbPacket
        Dim xApplication As dbPacket
        Dim sEntity As String
        Dim lTel1 As Integer
        Dim lTel2 As Integer
        Dim idx As Integer

        ' Packets may arrive from a non-UI thread; the call re-enters itself on the control's
        ' thread through Invoke and the outer call returns.
        If InvokeRequired Then
            Invoke(New Delegate_Redraw(AddressOf Redraw), xConnection)
            Exit Sub
        End If

        iAction = 1
        bEmpty = True
        ' Actions are read from the incoming packet and cloned, so appending CRM and default
        ' actions below never changes the caller's packet.
        xActionPacket = xConnection.SubPacket("Actions", True).Clone("")

        ' The taller height leaves room for the action button row.
        If ShowActions Then
            Me.Height = 138
            ActionPanel.Visible = True
            Line1.Visible = True
        Else
            Me.Height = 111
            ActionPanel.Visible = False
            Line1.Visible = False
        End If

        ' Stored as a clone and also placed in Tag, so code holding only the control can reach the
        ' packet.
        m_Connection = xConnection.Clone("")
        Me.Tag = m_Connection

        ' For inbound calls the remote party is the caller; for outbound it is the called side,
        ' and the label names the local side to match.
        If m_Connection.Value("Direction") = "I" Then
InboundCall:
            xThePacket = m_Connection.SubPacket("Call\CallerContact")
            xLocal = m_Connection.SubPacket("Call\CalledContact")
            calLocalLabel1.Text = QT("Called:")
            sEntity = "CallerContact"
        ElseIf m_Connection.Value("Direction") = "O" Then
OutboundCall:
            xThePacket = m_Connection.SubPacket("Call\CalledContact")
            xLocal = m_Connection.SubPacket("Call\CallerContact")
            sEntity = "CalledContact"
            calLocalLabel1.Text = QT("Caller:")
        Else
            ' With no known direction, the tel lengths decide: an empty caller tel, or one longer
            ' than the called tel, counts as inbound. For example, caller 0301234567 (10
            ' characters) against called 201 (3) gives I, and caller 12 against called 5551234
            ' gives O. The guessed direction is written into the clone only, then control jumps to
            ' the matching branch so the same assignments run.
            lTel1 = Len(m_Connection.Value("Call\CallerContact\Tel"))
            lTel2 = Len(m_Connection.Value("Call\CalledContact\Tel"))
            If lTel1 = 0 Or lTel1 > lTel2 Then
                m_Connection.Value("Direction") = "I"
                GoTo InboundCall
            Else
                m_Connection.Value("Direction") = "O"
                GoTo OutboundCall
            End If
        End If

        calDirection1.Text = ""
        calTrunk1.Text = m_Connection.Value("Call\Trunk")
        calTrunk1.Visible = Len(calTrunk1.Text) > 0
        ' Right-aligns the trunk label inside the local panel.
        calTrunk1.Left = pnlLocal1.Width - calTrunk1.Width

        ' Reason and its device are read from the connection first and fall back to the values
        ' under Call.
        sSource = m_Connection.Value("ReasonDevice", m_Connection.Value("Call\ReasonDevice"))
        Select Case UCase(m_Connection.Value("Reason", m_Connection.Value("Call\Reason")))
            Case "RECALL"
                calContact1.BackColor = Color.FromArgb(255, 170, 255)
                CallDirLabel1.Text = QT("Recalling from <1>", False, sSource)

            Case "REDIRECT"
                calContact1.BackColor = Color.FromArgb(170, 255, 148)
                CallDirLabel1.Text = QT("Redirected from <1>", False, sSource)

            Case "PICKUP"
                calContact1.BackColor = Color.FromArgb(161, 170, 255)
                CallDirLabel1.Text = QT("Pickup from <1>", False, sSource)

            Case "TRANSFER"
                calContact1.BackColor = Color.FromArgb(200, 191, 231)
                CallDirLabel1.Text = QT("Transfered from <1>", False, sSource)

            Case Else
                ' Plain calls get the default tint, or the alternative one when the connection is
                ' marked Additional. The direction label then says Internal for any non-external
                ' call, otherwise Outbound or Inbound from the Direction settled above.
                calContact1.BackColor = Color.FromArgb(&HFFF8F8FF)
                If IsTrue(m_Connection.Value("Additional")) Then calContact1.BackColor = Color.FromArgb(&HFFFFBD8C)
                CallDirLabel1.Text = QT("Direction:")
                If Not IsTrue(m_Connection.Value("Call\External")) Then
                    calDirection1.Text = QT("Internal")
                ElseIf m_Connection.Value("Direction") = "O" Then
                    calDirection1.Text = QT("Outbound")
                Else
                    calDirection1.Text = QT("Inbound")
                End If
        End Select

        calContactName1.Tag = Nothing
        ' The recording icon needs both a recording file name on the call and the user's recording
        ' UI setting.
        If Len(m_Connection.Value("Call\Filename")) > 0 AndAlso IsTrue(xCombinedSettings.Value("User\Recording\UI")) Then
            calRecordPic1.Visible = True
        Else
            calRecordPic1.Visible = False
        End If

        conState1.Text = QT(Proper(m_Connection.Value("State")))
        ' Display tel wins over tel, with an empty string when neither is set.
        sTel01 = xThePacket.Value("DisplayTel", xThePacket.Value("DisplayTel", xThePacket.Value("Tel", "")))
        ' While dialing with no number yet, a prompt replaces the contact; calContactName1.Tag
        ' stays Nothing and the contact picture is left as it was.
        If m_Connection.Value("State") = "DIALTONE" And Len(sTel01) = 0 Then
            calContactName1.Text = QT("Please dial") & " ..."
            calContactTel1.Text = ""
        Else
            sName = xThePacket.Value("DisplayName", xThePacket.Value("Name", QT("Unknown")))
            calContactTel1.Text = sTel01
            calContactName1.Text = sName
            calContactPic1.Image = UCClientUi.EntityPicture("Contact", xThePacket.Value("ClassType", "CK"))
            calContactName1.Tag = xThePacket
        End If
        ' Tel and name are joined by two spaces; Trim drops the leading gap when the local side
        ' has no tel.
        calLocal1.Text = Trim(xLocal.Value("DisplayTel", xLocal.Value("Tel")) & "  " & xLocal.Value("DisplayName", xLocal.Value("Name", QT("Unknown"))))

        If xThePacket.HasValue("Photo") Then
            'set display picture
            pnlPicture.BackColor = Color.White
            ' A photo fills the white panel less 3 pixels on each side. Otherwise a 32x32 branding
            ' image named after the state followed by 32 is shown on the card's own background.
            calPicture1.Size = New Size(pnlPicture.Width - 6, pnlPicture.Height - 6)
            calPicture1.Image = gDevice.GetPicture("Photo", xThePacket.Value("Photo"))
        Else
            pnlPicture.BackColor = Call1.BackColor
            calPicture1.Size = New Size(32, 32)
            If m_Connection Is Nothing = False Then calPicture1.Image = GetBrandingImage(Proper(m_Connection.Value("State")) & "32")
        End If

        If ShowActions Then

            ' Actions from every entry under the contact's Data are appended, each given the CRM16
            ' picture when it has none; any such action clears bEmpty.
            For Each xSubPacket In xThePacket.SubPacket("Data").SubPackets
                For Each xEntry In xSubPacket.SubPacket("Actions").SubPackets
                    If Len(xEntry.Value("Picture")) = 0 Then xEntry.Value("Picture") = "CRM16"
                    xActionPacket.Append(xEntry.Clone("Action"))
                    bEmpty = False
                Next
            Next

            'Add a new contact action if the screen popped no contact actions
            If bEmpty Then
                ' Contacts of class CI or CU get no New contact action; every other class,
                ' including an empty one, does.
                Select Case UCase(xThePacket.Value("ClassType"))
                    Case "CI", "CU"
                        'No action here
                    Case Else
                        xEntry = New dbPacket("Action", "Text=New contact,Picture=ContactNew16")
                        xEntry.Value("Action") = "DeviceAction(Action=CreateContact)"
                        xActionPacket.Append(xEntry)
                End Select
            End If

            For Each xAction In xActionPacket.SubPackets
                ' Only subpackets whose name contains Action, in any case, become buttons.
                If InStr(xAction.Name, "Action", CompareMethod.Text) Then
                    ' Entries whose action starts with SENDDIGITS are skipped on phones without
                    ' DTMF support, and they use no button slot.
                    If gTrayMenu.SupportDtmf = False AndAlso UCase(Strings.Left(xAction.Value("Action"), 10)) = "SENDDIGITS" Then
                        'do not add send digits buttons for this phone
                    Else
                        With btnActions(iAction)
                            .Tag = xAction.Value("Action")
                            ToolTip.SetToolTip(btnActions(iAction), QT(xAction.Value("Text")))
                            .Image = GetPicture(xAction.Value("Picture"))
                            ' The first button, and every button when there are at most two Action
                            ' entries, shows text at width 72. The rest are 20-pixel icons with
                            ' their text only in the tooltip. For example, with five actions
                            ' button 1 is wide and buttons 2 to 5 are icons.
                            If iAction = 1 Or (xActionPacket.SubPackets("Action").Count <= 2) Then
                                .Text = QT(xAction.Value("Text"))
                                .Width = 72
                            Else
                                .Text = ""
                                .Width = 20
                            End If
                            .Visible = True
                            .BringToFront()
                        End With
                        iAction += 1
                        ' Stops once past the last slot, so further actions get no button.
                        If iAction > UBound(btnActions) Then Exit For
                    End If
                End If
            Next


            'Add the actions from the extras screen
            If xActionPacket.Valid Then
                ' Custom buttons come from user application settings whose Id is BUTTON; the Tag
                ' holds Custom(name), and that string is what a click hands to gTrayMenu.
                For Each xApplication In xCombinedSettings.SubPacket("User\Events\Applications").SubPackets
                    If UCase(xApplication.Value("Id")) <> "BUTTON" Then Continue For

                    If iAction < UBound(btnActions) Then
                        With btnActions(iAction)
                            ToolTip.SetToolTip(btnActions(iAction), xApplication.Value("Text"))
                            .Text = ""
                            .Width = 20
                            .Image = GetPicture("CustomEvent16")
                            .Tag = "Custom(" & xApplication.Name & ")"
                            .Visible = True
                            .BringToFront()
                        End With
                    End If
                    iAction += 1
                    If iAction > UBound(btnActions) Then Exit For
                Next
            End If
        End If

        ' Hides the slots not filled in this pass, which may still show buttons from an earlier
        ' Redraw.
        For idx = iAction To 7
            btnActions(idx).Visible = False
        Next
        pnlPicture.Visible = True

        ' Set only at the end, so Contact, Local and the action buttons pick up this pair once
        ' Redraw has run.
        m_CurrContact = xThePacket
        m_CurrLocal = xLocal

        ' Quarter 0 forces an immediate duration update instead of waiting for the next timer
        ' tick.
        RingTimer_Tick(0)

        Call1.Visible = True
        Call1.BringToFront()

        Exit Sub
EH:
        DealError(Err.Description & "  @  CallItem.Redraw")
        Resume Next
    End Sub

    Public Sub RingTimer_Tick(ByVal Quarter As Integer)
        On Error GoTo EH
        Dim lTime As Integer

        ' Calls from another thread are dropped, not marshalled.
        If InvokeRequired Then Exit Sub

        ' Only quarter 0 updates the text, so the label changes once per full cycle of quarters.
        If Quarter <> 0 Then Exit Sub

        If m_Connection Is Nothing Then
            calDuration1.Text = ""
            Exit Sub
        End If

        ' Seconds since _Time plus the earlier total from Call\DurationTotal; _Time defaults to
        ' Now, which makes its part zero when unset. For example, _Time 90 seconds ago and
        ' DurationTotal 30 give 120 seconds.
        lTime = DateDiff(DateInterval.Second, CDate(m_Connection.Value("_Time", Now)), Now)
        lTime += m_Connection.Value("Call\DurationTotal", 0)
        calDuration1.Text = gTranslate.TranslateDuration(lTime, 2, True)

        Exit Sub
EH:
        DealError(Err.Description & "  @  CallItem.RingTimer_Tick")
        Resume Next
    End Sub

    Private Sub CallItem_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        On Error GoTo EH

        ' Removes m_RingEvent from RingTimer as the control is disposed.
        RingTimer.DetachEvent(m_RingEvent)

        Exit Sub
EH:
        DealError(Err.Description & "  @  CallItem.Disposed")
        Resume Next
    End Sub


    Private Sub CallItem_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        On Error GoTo EH
        Dim g As Graphics = e.Graphics

        ' Draws a frame whose bottom edge sits m_Gap pixels above the control's bottom, leaving
        ' that strip outside the frame.
        g.DrawLine(m_Pen1, 0, 0, 0, (Me.Height - m_Gap))
        g.DrawLine(m_Pen1, 0, 0, (Me.Width - 1), 0)
        g.DrawLine(m_Pen1, (Me.Width - 1), 0, (Me.Width - 1), (Me.Height - m_Gap))
        g.DrawLine(m_Pen1, 0, (Me.Height - m_Gap), (Me.Width - 1), (Me.Height - m_Gap))

        Exit Sub
EH:
        DealError(Err.Description & " @ CallItem.Paint")
        Resume Next
    End Sub

    Private Sub cal_Click(sender As Object, e As System.EventArgs) Handles Call1.Click, calContact1.Click, calPicture1.Click, _
        calDuration1.Click, calDirection1.Click, calContactName1.Click, calContactTel1.Click, HLine1.Click, conState1.Click, CallDirLabel1.Click, _
        calLocalLabel1.Click, calLocal1.Click, calContactPic1.Click, calRecordPic1.Click, pnlPicture.Click, Line1.Click, pnlLocal1.Click, labHighlight.Click, _
        calTrunk1.Click
        On Error GoTo EH

        ' Nothing to report before the first Redraw.
        If m_Connection Is Nothing Then Exit Sub

        ' The id and the clone go out together, so handlers need not look the connection up.
        RaiseEvent ConnectionClick(m_Connection.Id, m_Connection)

        Exit Sub
EH:
        DealError(Err.Description & " @ CallItem.Click")
        Resume Next
    End Sub

    Private Sub calContact1_MouseClick(sender As Object, e As MouseEventArgs) Handles Call1.MouseClick, calContact1.MouseClick, calPicture1.MouseClick, _
        calDuration1.MouseClick, calDirection1.MouseClick, calContactName1.MouseClick, calContactTel1.MouseClick, HLine1.MouseClick, conState1.MouseClick, CallDirLabel1.MouseClick, _
        calLocalLabel1.MouseClick, calLocal1.MouseClick, calContactPic1.MouseClick, calRecordPic1.MouseClick, pnlPicture.MouseClick, Line1.MouseClick, pnlLocal1.MouseClick, labHighlight.MouseClick, _
        calTrunk1.MouseClick

    End Sub

    Private Sub calContact1_MouseUp(sender As Object, e As MouseEventArgs) Handles Call1.MouseUp, calContact1.MouseUp, calPicture1.MouseUp, _
        calDuration1.MouseUp, calDirection1.MouseUp, calContactName1.MouseUp, calContactTel1.MouseUp, HLine1.MouseUp, conState1.MouseUp, CallDirLabel1.MouseUp, _
        calLocalLabel1.MouseUp, calLocal1.MouseUp, calContactPic1.MouseUp, calRecordPic1.MouseUp, pnlPicture.MouseUp, Line1.MouseUp, pnlLocal1.MouseUp, labHighlight.MouseUp, _
        calTrunk1.MouseUp

    End Sub

    Private Sub calContact1_MouseDown(sender As Object, e As MouseEventArgs) Handles Call1.MouseDown, calContact1.MouseDown, calPicture1.MouseDown, _
        calDuration1.MouseDown, calDirection1.MouseDown, calContactName1.MouseDown, calContactTel1.MouseDown, HLine1.MouseDown, conState1.MouseDown, CallDirLabel1.MouseDown, _
        calLocalLabel1.MouseDown, calLocal1.MouseDown, calContactPic1.MouseDown, calRecordPic1.MouseDown, pnlPicture.MouseDown, Line1.MouseDown, pnlLocal1.MouseDown, labHighlight.MouseDown, _
        calTrunk1.MouseDown
        On Error GoTo EH

        ' MouseMove measures the drag distance from this point.
        m_DragStart = e.Location

        Exit Sub
EH:
        DealError(Err.Description & " @ CallItem.calContact1_MouseDown")
        Resume Next
    End Sub

    ''' <summary>
    ''' Dragging the call (the left button held past the system drag size from where it was
    ''' pressed) hands its connection to the drop targets, the presence and contact lists, which
    ''' deflect or transfer it.
    ''' </summary>
    Private Sub calContact1_MouseMove(sender As Object, e As MouseEventArgs) Handles Call1.MouseMove, calContact1.MouseMove, calPicture1.MouseMove, _
        calDuration1.MouseMove, calDirection1.MouseMove, calContactName1.MouseMove, calContactTel1.MouseMove, HLine1.MouseMove, conState1.MouseMove, CallDirLabel1.MouseMove, _
        calLocalLabel1.MouseMove, calLocal1.MouseMove, calContactPic1.MouseMove, calRecordPic1.MouseMove, pnlPicture.MouseMove, Line1.MouseMove, pnlLocal1.MouseMove, labHighlight.MouseMove, _
        calTrunk1.MouseMove
        On Error GoTo EH

        If e.Button <> MouseButtons.Left Or m_Connection Is Nothing Then Exit Sub
        ' The drag starts once either axis moves by at least the system drag size. For example,
        ' with a 4x4 drag size a move of 3,3 waits and a move of 4,0 drags.
        If Math.Abs(e.X - m_DragStart.X) < SystemInformation.DragSize.Width And Math.Abs(e.Y - m_DragStart.Y) < SystemInformation.DragSize.Height Then Exit Sub
        ' The clone itself is the drag data, offered only as a move.
        DoDragDrop(m_Connection, DragDropEffects.Move)

        Exit Sub
EH:
        DealError(Err.Description & " @ CallItem.calContact1_MouseMove")
        Resume Next
    End Sub

    Private Sub calContact1_DragLeave(sender As Object, e As System.EventArgs) Handles Call1.DragLeave, calContact1.DragLeave, calPicture1.DragLeave, _
        calDuration1.DragLeave, calDirection1.DragLeave, calContactName1.DragLeave, calContactTel1.DragLeave, HLine1.DragLeave, conState1.DragLeave, CallDirLabel1.DragLeave, _
        calLocalLabel1.DragLeave, calLocal1.DragLeave, calContactPic1.DragLeave, calRecordPic1.DragLeave, pnlPicture.DragLeave, Line1.DragLeave, pnlLocal1.DragLeave, labHighlight.DragLeave, _
        calTrunk1.DragLeave

    End Sub

    Private Sub calContact1_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Call1.DragDrop, calContact1.DragDrop, calPicture1.DragDrop, _
    calDuration1.DragDrop, calDirection1.DragDrop, calContactName1.DragDrop, calContactTel1.DragDrop, HLine1.DragDrop, conState1.DragDrop, CallDirLabel1.DragDrop, _
    calLocalLabel1.DragDrop, calLocal1.DragDrop, calContactPic1.DragDrop, calRecordPic1.DragDrop, pnlPicture.DragDrop, Line1.DragDrop, pnlLocal1.DragDrop, labHighlight.DragDrop, _
    calTrunk1.DragDrop

    End Sub

    Private Sub btnActions_Click(sender As Object, e As System.EventArgs) Handles btnAction8.Click, btnAction7.Click, btnAction6.Click, _
    btnAction5.Click, btnAction4.Click, btnAction3.Click, btnAction2.Click, btnAction1.Click
        On Error GoTo EH

        ' The tag is the action string Redraw stored, or Custom(name) for custom buttons; it goes
        ' out with the remote contact of the last Redraw.
        gTrayMenu.RaiseAction(sender.tag, m_CurrContact)

        Exit Sub
EH:
        DealError(Err.Description & " @ CallItem.btnActions_Click")
        Resume Next
    End Sub

    Sub ShowLabel(sText As String, bHighlight As Boolean)
        On Error GoTo EH

        ' An empty text hides the label; a highlight shows white on black, otherwise black on
        ' white.
        labHighlight.Visible = Len(sText) > 0
        labHighlight.Text = sText
        If bHighlight Then
            labHighlight.BackColor = Color.Black
            labHighlight.ForeColor = Color.White
        Else
            labHighlight.BackColor = Color.White
            labHighlight.ForeColor = Color.Black
        End If

        Exit Sub
EH:
        DealError(Err.Description & " @ CallItem.ShowLabel")
        Resume Next
    End Sub
End Class
