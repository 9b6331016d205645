' Shows a small always-on-top preview popup for either a call or a message, filled by Render from
' a dbPacket, with up to nine action buttons whose Tag strings are handed to the owning TrayMenu
' through RaiseAction when clicked. Initialize must run first to set the opacity levels and
' position, and Load fills btnActions slots 1 to 9 before Render uses them. After each Render,
' FadeTimer waits the user's fade delay and then lowers opacity in 0.05 steps until the form
' closes, while mouse movement restores full opacity. Permanent previews stop fading near the 80%
' level instead of closing. Dragging the caption records which screen quadrant the popup ended in.
Imports UCClient
Imports UCClient.Interfaces

Friend Class frmPreview
  Inherits System.Windows.Forms.Form

#Region "Member declarations"
  Friend oTrayMenu As TrayMenu
  Friend Hash As String
  Public Permanent As Boolean
  Public SupportDtmf As Boolean

  ''' <summary>
  ''' Slots 1 to 9 are filled in Load and used by Render; slot 0 is never assigned, so loops run
  ''' from 1 to UBound (9).
  ''' </summary>
  Public btnActions(9) As ctlButton
  ''' <summary>
  ''' Translated fallback shown when the contact has neither DisplayName nor Name.
  ''' </summary>
  Private trUnknown As String = QT("Unknown")
  Private m_xContact As dbPacket = Nothing
  Private m_xLocal As dbPacket = Nothing
  ''' <summary>
  ''' Current fade level, lowered by FadeTimer_Tick and raised by SetTimer(0) and mouse movement; it
  ''' starts at 0 until the first SetTimer(0) lifts it.
  ''' </summary>
  Private m_Opacity As Double = 0
  ''' <summary>
  ''' Starting opacity, forced to 1.0 by Initialize when gNoTransparency is set, and also checked by
  ''' FadeTimer_Tick to skip applying fade steps.
  ''' </summary>
  Private m_Opacity60 As Double = 0.6
  ''' <summary>
  ''' Floor that SetTimer(0) raises opacity back to, and the level at which permanent previews stop
  ''' fading.
  ''' </summary>
  Private m_Opacity80 As Double = 0.8
  ''' <summary>
  ''' Upper-cased entity type from the last Render; btnActions_Click checks it for "MESSAGE".
  ''' </summary>
  Private m_Type As String = ""
  ''' <summary>
  ''' Set only by a caption drag, so frmPreview_Move saves the quadrant for user drags and not for
  ''' Location changes made in code.
  ''' </summary>
  Private m_Moving As Boolean = False
  Private m_DialOnly As Boolean
#End Region

  Private Delegate Sub Delegate_Initialize(ByVal pPosition As Point)
  Public Sub Initialize(ByVal pPosition As Point)
    ' Every routine here uses the same pattern: GoTo skiperror jumps over the handler, and any
    ' runtime error is reported through DealError and then execution resumes at the statement
    ' after the failing one.
    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & " @ frmPreview.Initialize")
    Resume Next
skiperror:

    ' Called from a non-UI thread, the call is re-posted asynchronously to the form's thread and
    ' returns at once, so callers cannot rely on the form being set up when this returns.
    If Me.InvokeRequired Then
      Me.BeginInvoke(New Delegate_Initialize(AddressOf Initialize), New Object() {pPosition})
      Exit Sub
    End If

    ' Parked far off-screen so the Show and Hide below, which force the window handle to exist,
    ' never flash on screen.
    Me.Location = New Point(-10000, -10000)


    If gNoTransparency Then
      m_Opacity60 = 1.0
      m_Opacity80 = 1.0
    Else
      m_Opacity60 = 0.6
      m_Opacity80 = 0.8
    End If
    Me.Opacity = m_Opacity60

    Me.Show()
    Me.Hide()
    ' Redisplays the window and adjusts its z-order through native calls without changing size or
    ' position, then moves it to the requested point.
    ShowWindow(Me.Handle, 4)
    SetWindowPos(Me.Handle, -1, 0, 0, 0, 0, &H13)

    Me.Location = pPosition
    ' When the DialOnly branding flag is set, Render keeps only HANGUP actions.
    m_DialOnly = IsTrue(libBranding.GetBrandingInteger("DialOnly"))
  End Sub

  Private Delegate Sub Delegate_Render(ByVal sEntityType As String, ByVal xValues As dbPacket)
  Public Sub Render(ByVal sEntityType As String, ByVal xValues As dbPacket)
    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & " @ PreviewPanel.Render")
    Resume Next
skiperror:

    ' Same thread marshalling as Initialize; the packet is passed by reference to the queued call.
    If Me.InvokeRequired Then
      Me.BeginInvoke(New Delegate_Render(AddressOf Render), New Object() {sEntityType, xValues})
      Exit Sub
    End If

    Dim iActions As Integer = 1
    Dim xActions As dbPacket = xValues.SubPacket("Actions", True).Clone
    Dim bNoAction As Boolean = True
    If xValues Is Nothing Then Exit Sub
    ' Zero means use the user's fade delay and lift opacity to at least the 80% floor, so each new
    ' render restarts the countdown.
    Me.SetTimer(0)

    ShowWindow(Me.Handle, 4)
    SetWindowPos(Me.Handle, -1, 0, 0, 0, 0, &H13)

    m_Type = UCase(sEntityType)

    Select Case UCase(sEntityType)
      Case "CONNECTION"
        Dim sContactText As String = ""
        Dim sLocalText As String = ""

        Dim sConnectionID = CStr(xValues.Value("HeldConnectionId"))
        Me.pnlCall.Tag = "ShowCall(" & xValues.Id & ")"
        Me.calContactName.Tag = pnlCall.Tag
        Me.calContactTel.Tag = pnlCall.Tag

        ' With the -PopDDI command-line switch the called party is always treated as the contact,
        ' and the Control-policy check that clears the actions is skipped.
        If InStr(Command, "-PopDDI", CompareMethod.Text) > 0 Then
          m_xContact = xValues.SubPacket("Call\CalledContact")
          m_xLocal = xValues.SubPacket("Call\CallerContact")
        Else
          ' Without the Control policy the packet's own actions are replaced by an empty list, so
          ' only contact actions, the New contact button and custom buttons can appear.
          If gSession.HasPolicy("Control") = False Then
            xActions = New dbPacket("Actions")
          End If

          ' For an incoming call ("I") the remote party is the caller; any other direction treats
          ' the called party as the remote one.
          Select Case UCase(xValues.Value("Direction"))
            Case "I"
              m_xContact = xValues.SubPacket("Call\CallerContact")
              m_xLocal = xValues.SubPacket("Call\CalledContact")
            Case Else
              m_xContact = xValues.SubPacket("Call\CalledContact")
              m_xLocal = xValues.SubPacket("Call\CallerContact")
          End Select
        End If

        Me.Caption.Text = QT("Call") & ": " & QT(Proper(CStr(xValues.Value("State", "Unknown"))))
        ' Multi-line names are flattened: CR becomes ", " and LF is dropped, so "A\r\nB" shows as
        ' "A, B".
        Me.calContactName.Text = Replace(Replace(CStr(m_xContact.Value("DisplayName", m_xContact.Value("Name", trUnknown))), vbCr, ", "), vbLf, "")
        Dim sDisplayTel As String = CStr(m_xContact.Value("DisplayTel", ""))

        ' With ShowTrunk branding, a non-empty trunk is appended, e.g. "0123 [T1]".
        If IsTrue(libBranding.GetBrandingInteger("ShowTrunk")) Then
          If Len(xValues.Value("Call\Trunk")) Then
            sDisplayTel &= " [" & xValues.Value("Call\Trunk") & "]"
          End If
        End If

        Me.calContactTel.Text = sDisplayTel

        ' Uses the contact's own Notes if set, otherwise the first non-empty Notes among its Data
        ' entities; the tooltip shows at most 200 characters.
        Dim sNotes = CStr(m_xContact.Value("Notes"))
        For Each xEntity As dbPacket In m_xContact.SubPacket("Data").SubPackets
          If Len(sNotes) = 0 Then sNotes = xEntity.Value("Notes")
        Next
        calNotes.Visible = (Len(sNotes) > 0)
        ToolTip.SetToolTip(calNotes, Microsoft.VisualBasic.Left(sNotes, 200))

        ' A dial-tone call with no number yet shows a "Please dial" prompt and clears any picture.
        If xValues.Value("State") = "DIALTONE" AndAlso Len(sDisplayTel) = 0 Then
          calContactName.Text = QT("Please dial") & " ..."
          calContactTel.Text = ""
          calPicture.Image = Nothing
          calPicture.Tag = ""
        ElseIf m_xContact.HasValue("Photo") = True Then
          ' calPicture.Tag caches the last photo key, so the photo is fetched from the device only
          ' when it changes; a failed fetch leaves the Tag unchanged so the fetch is retried next
          ' time.
          If calPicture.Tag <> m_xContact.Value("Photo") Then
            calPicture.Left = Me.Width - 52
            calPicture.Size = New Size(48, 48)
            calPicture.Image = CType(gDevice, IComponent).GetPicture("Photo", m_xContact.Value("Photo"))
            If calPicture.Image IsNot Nothing Then
              calPicture.Visible = True
              calPicture.Tag = m_xContact.Value("Photo")
            End If
          End If

        Else
          calPicture.BorderStyle = BorderStyle.None
          calPicture.Left = Me.Width - 20
          calPicture.Size = New Size(16, 16)
          ' Without a photo, a 16x16 picture chosen by the contact's Picture name is placed 20
          ' pixels from the right edge, and the Tag is cleared so a later photo reloads.
          calPicture.Image = GetPicture(CStr(m_xContact.Value("Picture")))
          calPicture.Tag = ""
        End If

        calPicture.Visible = (calPicture.Image IsNot Nothing)

        Dim sName As String = CStr(m_xLocal.Value("DisplayName", ""))
        calLocal.Text = Trim(m_xLocal.Value("DisplayTel") & "  " & IIf(sName <> m_xLocal.Value("DisplayTel"), sName, ""))
        ' Right-aligns the local label to x = 260, leaving room for the picture, e.g. a 100-wide
        ' label with a 48-wide photo gets Left = 112.
        calLocal.Left = 260 - calLocal.Width - IIf(calPicture.Image Is Nothing, 0, calPicture.Width)
        If m_xLocal Is Nothing Then
        ElseIf UCase(m_xLocal.Name) = "CALLEDCONTACT" AndAlso m_xLocal.Value("Tel") <> xCombinedSettings.Value(gDeviceMode & "\Devices\MainDevice\Device", "") Then
          calLocal.Visible = True
          calDDI.Visible = True
        Else
          calLocal.Visible = False
          calDDI.Visible = False
        End If
        calDDI.Left = calLocal.Left - 16
        ' A call preview stays (fades only to the floor) unless it is CONNECTED or CONFERENCED.
        Me.Permanent = (xValues.Value("State") <> "CONNECTED" And xValues.Value("State") <> "CONFERENCED")

        For Each xEntity As dbPacket In m_xContact.SubPacket("Data").SubPackets
          For Each xAction As dbPacket In xEntity.SubPacket("Actions").SubPackets
            ' Actions from each data entity default to the CRM16 picture and are appended as
            ' "Action" entries after the packet's own actions.
            If Len(xAction.Value("Picture")) = 0 Then xAction.Value("Picture") = "CRM16"
            xActions.Append(xAction.Clone("Action"))
            bNoAction = False
          Next ' Action
        Next ' Entity

        ' When no data entity offered an action, and the address book is neither hidden nor
        ' read-only, a New contact action is offered except for contacts of class CI or CU.
        If bNoAction Then
          If libBranding.GetBrandingInteger("HideInternalAb") = 0 And libBranding.GetBrandingInteger("ReadOnlyAb") = 0 Then
            Select Case UCase(m_xContact.Value("ClassType"))
              Case "CI", "CU"
              Case Else
                Dim xNewAction As New dbPacket("Action", "Text=New contact,Picture=ContactNew16")
                xNewAction.Value("Action") = "DeviceAction(Action=CreateContact)"
                xActions.Append(xNewAction)
            End Select

          End If
        End If

        For Each xAction As dbPacket In xActions.SubPackets
          If InStr(xAction.Name, "Action", CompareMethod.Text) Then
            ' Filters: SENDDIGITS actions need DTMF support, dial-only mode keeps only HANGUP, and
            ' MAKECALL(DEFLECT needs the Pickup policy.
            If Me.SupportDtmf = False AndAlso UCase(Microsoft.VisualBasic.Left(xAction.Value("Action"), 10)) = "SENDDIGITS" Then
              Continue For
            End If

            If Me.m_DialOnly AndAlso UCase(Microsoft.VisualBasic.Left(xAction.Value("Action"), 6)) <> "HANGUP" Then
              Continue For
            End If

            If UCase(Microsoft.VisualBasic.Left(xAction.Value("Action"), 16)) = "MAKECALL(DEFLECT" Then
              If gSession.HasPolicy("Pickup") = False Then Continue For
            End If

            With btnActions(iActions)
              .Tag = xAction.Value("Action")
              Me.ToolTip.SetToolTip(btnActions(iActions), QT(CStr(xAction.Value("Text"))))
              .Image = GetPicture(CStr(xAction.Value("Picture")))
              ' The first button always shows text at width 72; the rest are icon-only at width 20
              ' unless there are at most two actions, in which case every button shows text.
              If iActions = 1 Or xActions.SubPackets("Action").Count <= 2 Then
                .Text = QT(CStr(xAction.Value("Text")))
                .Width = 72
              Else
                .Text = ""
                .Width = 20
              End If
              .Visible = True
              .BringToFront()
            End With
            iActions += 1
            ' Stops once slot 9 is used; extra actions are dropped.
            If iActions > UBound(btnActions) Then Exit For
          End If ' If InStr(xAction.Name, "Action")
        Next ' xAction

        If xActions.Valid Then
          ' Each user event with Id BUTTON adds an icon-only button tagged "Custom(name)" after
          ' the regular actions, while slots remain.
          For Each xCustomEvent As dbPacket In xCombinedSettings.SubPacket("User\Events\Applications").SubPackets
            Select Case UCase(xCustomEvent.Value("Id"))
              Case "BUTTON"
                If iActions <= UBound(btnActions) Then
                  With btnActions(iActions)
                    Me.ToolTip.SetToolTip(btnActions(iActions), CStr(xCustomEvent.Value("Text")))
                    .Text = ""
                    .Width = 20
                    .Image = GetPicture("CustomEvent16")
                    .Tag = "Custom(" & xCustomEvent.Name & ")"
                    .Visible = True
                    .BringToFront()
                  End With
                End If

                iActions += 1
                If iActions > UBound(btnActions) Then Exit For
            End Select
          Next
        End If 'If xActions.Valid Then

        Me.pnlCall.Visible = True
        Me.pnlMessage.Visible = False

      Case "MESSAGE"
        Me.Caption.Text = QT(xValues.Value("Banner\Label"))
        m_xContact = xValues
        Me.pnlMessage.BackColor = Color.White
        Me.Message.Visible = False
        Me.Message2.Readonly = True 'View
        Me.Message2.Text = xValues.Value("Body")
        Me.Message2.Visible = True

        Me.Caption.Text = QT("Message") & IIf(Len(xValues.Value("CreateUser\Name")) > 0, ": ", "") & xValues.Value("CreateUser\Name")

        Me.Message.Render(xValues)
        ' Two commands separated by ";" that Message_Click splits and raises in order: mark read,
        ' then open the thread.
        Me.Message.Tag = "setread(message,Id=" & xValues.Value("ThreadMessageId") & ");message(ThreadMessageId=" & xValues.Value("ThreadMessageId") & ")"
        ' Closing the preview through btnClose raises this, marking the message read.
        Me.btnClose.Tag = "setread(message,Id=" & xValues.Value("ThreadMessageId") & ")"
        Me.pnlMessage.Visible = True
        Me.pnlCall.Visible = False
        Me.Permanent = True

        With Me.btnActions(1)

          .Tag = "setread(Message,Id=" & xValues.Value("Id") & ")"
          Me.ToolTip.SetToolTip(Me.btnActions(iActions), QT("Dismiss"))
          .Image = GetPicture("MessageRead16")
          Me.ToolTip.SetToolTip(Me.btnActions(2), QT("Mark message as read"))
          .Text = QT("Dismiss")
          .Visible = True
          .BringToFront()
        End With

        With Me.btnActions(2)

          If xValues.HasValue("ThreadMessageId") Then
            .Tag = "message(ThreadMessageId=" & xValues.Value("ThreadMessageId") & ")"
          Else
            .Tag = "setread(Thread,Id=" & xValues.Value("ThreadMessageId") & ");message(Destination=" & xValues.Value("CreateUser\ShortName") & ")"
          End If

          Me.ToolTip.SetToolTip(Me.btnActions(2), QT("Reply to message"))
          .Image = GetPicture("Reply16")
          .Text = QT("Reply")
          .Visible = True
          .BringToFront()

        End With
        ' Slots 1 and 2 are used, so hiding starts at slot 3.
        iActions = 3

    End Select

    ' Hides every slot not filled by this render; for an unknown entity type iActions is still 1,
    ' so all buttons are hidden.
    For iLoop As Integer = iActions To UBound(btnActions)
      btnActions(iLoop).Visible = False
    Next

  End Sub

  Public Sub Caption_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Caption.MouseDown, Panel.MouseDown
    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & " @ PreviewPanel.Caption_MouseDown")
    Resume Next
skiperror:

    ' Releasing mouse capture and sending a non-client button-down with the caption hit-test lets
    ' the system drag the captionless form.
    m_Moving = True
    ReleaseCapture()
    SendMessage(Me.Handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)

  End Sub


  Private Sub frmPreview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & "  @  frmPreview.Load")
    Resume Next
skiperror:

    Me.Panel.BackgroundImage = libBranding.GetBrandingImage("BannerM")
    Me.Caption.ForeColor = libBranding.GetBrandingColor("BannerForecolor", Color.White)

    btnActions(1) = btnAction1
    btnActions(2) = btnAction2
    btnActions(3) = btnAction3
    btnActions(4) = btnAction4
    btnActions(5) = btnAction5
    btnActions(6) = btnAction6
    btnActions(7) = btnAction7
    btnActions(8) = btnAction8
    btnActions(9) = btnAction9
  End Sub

  Private Sub FadeTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FadeTimer.Tick
    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & " @ PreviewPanel.FadeTimer_Tick")
    Resume Next
skiperror:

    ' After the first long delay, ticks repeat every 200 ms; from the 0.8 floor, 0.05 per tick
    ' reaches 0 in about 16 ticks, roughly 3.2 seconds.
    Me.SetTimer(200)

    m_Opacity -= 0.05

    ' Opacity changes are applied only when branding is not "NONE" and transparency is enabled,
    ' but the countdown to Close still runs.
    If UCase(xCombinedSettings.Value("User\Interface\Branding")) <> "NONE" And m_Opacity60 <> 1 Then Me.Opacity = m_Opacity
    ' A permanent preview drops to 0.75 on the first tick, and SetTimer(0) then lifts it back to
    ' 0.8 and restarts the long delay, so it never closes by fading.
    If Me.Permanent And m_Opacity < m_Opacity80 Then SetTimer(0)
    If m_Opacity <= 0 Then Me.Close()

  End Sub

  ''' <summary>
  ''' Always restarts the timer, even when the interval is unchanged.
  ''' </summary>
  Public Sub SetTimer(ByVal iDuration As Integer)
    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & " @ PreviewPanel.SetTimer")
    Resume Next
skiperror:

    Me.SetTimer(iDuration, True)
  End Sub

  Public Sub SetTimer(ByVal iDuration As Integer, ByVal bReset As Boolean)
    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & " @ PreviewPanel.SetTimer")
    Resume Next
skiperror:

    If iDuration = 0 Then
      ' A zero duration means the user's FadeTimer setting, 5000 ms if unset.
      iDuration = Val(xCombinedSettings.Value("User\FadeTimer", "5000"))

      If m_Opacity < m_Opacity80 Then
        m_Opacity = m_Opacity80
        Me.Opacity = m_Opacity
      End If
    End If

    ' The close button stays visible only while the popup is fully opaque, as it is after mouse
    ' movement.
    If m_Opacity <> 1 Then Me.btnClose.Visible = False

    ' Without bReset the timer restarts only when the interval changes, so repeated calls with the
    ' same delay do not postpone the fade.
    If (Me.FadeTimer.Interval <> iDuration) Or bReset Then
      Me.FadeTimer.Enabled = False
      Me.FadeTimer.Interval = iDuration
      Me.FadeTimer.Enabled = True
    End If

  End Sub
  Private Delegate Sub Delegate_ForceClose()
  Public Sub ForceClose()
    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & " @ PreviewPanel.ForceClose")
    Resume Next
skiperror:

    If Me.InvokeRequired Then
      ' Queued to the UI thread like Initialize and Render.
      Me.BeginInvoke(New Delegate_ForceClose(AddressOf ForceClose))
      Exit Sub
    End If

    Me.Close()
  End Sub

  Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & " @ PreviewPanel.picClose_Click")
    Resume Next
skiperror:

    ' Raises the close button's Tag (for messages, mark as read), then asks the tray menu to drop
    ' this preview, keyed by the form's Tag.
    Me.oTrayMenu.RaiseAction(sender.tag)
    Me.oTrayMenu.RemovePreview(CStr(Me.Tag))
    Me.Close()

  End Sub


  Private Sub btnActions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAction1.Click, btnAction2.Click, btnAction3.Click, btnAction4.Click, btnAction5.Click, btnAction6.Click, btnAction7.Click, btnAction8.Click, btnAction9.Click
    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & " @ PreviewPanel.btnActions_Click")
    Resume Next
skiperror:


    ' Passes the current contact (or the message packet) with the action; message previews are
    ' also removed from the tray menu, while call previews stay open.
    Me.oTrayMenu.RaiseAction(sender.tag, m_xContact)

    If m_Type = "MESSAGE" Then Me.oTrayMenu.RemovePreview(CStr(Me.Tag))

  End Sub

  Private Sub calContactName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles calContactName.Click, calContactTel.Click, pnlCall.Click
    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & " @ PreviewPanel.calContactName_Click")
    Resume Next
skiperror:

    ' Does nothing until a call render has set the ShowCall tag.
    If Len(calContactName.Tag) = 0 Then Exit Sub
    Me.oTrayMenu.RaiseAction(CStr(calContactName.Tag), m_xContact)

  End Sub


  Private Sub frmPreview_MouseMove(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAction1.MouseMove, btnAction2.MouseMove, btnAction3.MouseMove, btnAction4.MouseMove, btnAction5.MouseMove, btnAction6.MouseMove, calContactName.MouseMove, calContactTel.MouseMove, btnClose.MouseMove, MainPanel.MouseMove, ActionPanel.MouseMove, Caption.MouseMove, Panel.MouseMove
    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & " @ PreviewPanel.frmPreview_MouseMove")
    Resume Next
skiperror:

    ' Hovering makes the popup fully opaque and shows the close button; SetTimer(0, False)
    ' restarts the timer only if it was in the 200 ms fade phase.
    If m_Opacity <> 1 Then
      m_Opacity = 1
      Me.Opacity = m_Opacity
    End If

    Me.SetTimer(0, False)
    Me.btnClose.Visible = True
  End Sub

  Private Sub pnlCall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlCall.Click, calNotes.Click
    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & " @ PreviewPanel.pnlCall_Click")
    Resume Next
skiperror:

    Me.oTrayMenu.RaiseAction(CStr(pnlCall.Tag), m_xContact)

  End Sub

  Private Sub Message_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Message.Click, Message2.Click
    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & " @ PreviewPanel.pnlMessage_Click")
    Resume Next
skiperror:
    ' Runs each non-empty ";"-separated command from Message.Tag, then removes the preview from
    ' the tray menu without closing the form here.
    For Each sButton As String In CStr(Message.Tag).Split(";"c)
      If Len(sButton) > 0 Then Me.oTrayMenu.RaiseAction(sButton)
    Next
    Me.oTrayMenu.RemovePreview(CStr(Me.Tag))
  End Sub


  Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
    Get
      On Error GoTo dealerror
      GoTo skiperror
dealerror:
      DealError(Err.Description & " @ frmPhone.CreateParams")
      Resume Next
skiperror:
      Dim cp As CreateParams = MyBase.CreateParams
      ' Adds an extra extended window style bit to the creation parameters before the handle is
      ' created.
      cp.ExStyle = cp.ExStyle Or &H8000000
      Return cp
    End Get
  End Property

  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()


    ' Add any initialization after the InitializeComponent() call.

    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & " @ frmPhone.New")
    Resume Next
skiperror:
    ' A non-zero global preview width overrides the designer width.
    If gPreviewWidth Then Me.Width = gPreviewWidth

  End Sub

  Private Sub frmPreview_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
    On Error GoTo dealerror
    GoTo skiperror
dealerror:
    DealError(Err.Description & " @ frmPhone.Move")
    Resume Next
skiperror:
    ' Only user drags started from the caption are recorded.
    If m_Moving = False Then Exit Sub

    Dim iLocation As Integer = 0

    ' Quadrant of the form's centre: +2 for the right half, +1 for the bottom half, e.g. on a
    ' 1920x1080 area a 260x100 form at (1500, 900) has its centre at (1630, 950), giving 2 + 1 =
    ' 3.
    If Me.Left + Me.Width / 2 > (Screen.PrimaryScreen.WorkingArea.Width / 2) Then
      iLocation = 2
    End If
    If Me.Top + Me.Height / 2 > (Screen.PrimaryScreen.WorkingArea.Height / 2) Then
      iLocation += 1
    End If

    ' Saved at once on every move event during the drag.
    My.Settings.PreviewLoc = iLocation
    My.Settings.Save()


  End Sub

End Class
