' Shows a tiny always-on-top window holding one status icon, whose picture and tooltip follow the
' state string passed to ShowState. Initialize must run first: it stores the caption and tray
' menu, sets a grey icon, places and shows the form, and hooks RingTimer_Tick so that RINGING and
' HELD states blink. m_State links the two: ShowState writes it and the timer reads it to pick
' blink frames. Mouse handlers pass double-clicks and moves to the tray menu, open its menu on
' click, and let a left-button drag move the borderless window, which LocationChanged keeps inside
' the screen's working area.
Imports UCClient.dbPacket
Imports tools.common
Imports Libbranding


Public Class frmTray

    ''' <summary>
    ''' Signature used to re-invoke ShowState on the form's thread when it is called from another
    ''' thread.
    ''' </summary>
    Delegate Sub Delegate_ShowState(ByVal sState As String)

    Private m_Traymenu As TrayMenu = Nothing
    Private m_Caption As String = ""
    ''' <summary>
    ''' Upper-cased last state; RingTimer_Tick reads it to decide whether to blink.
    ''' </summary>
    Private m_State As String = ""


    Public Sub Initialize(ByVal _Caption As String, ByVal _TrayMenu As TrayMenu)
        On Error GoTo EH
        m_Caption = _Caption
        m_Traymenu = _TrayMenu

        ' An empty state falls through to Case Else, so the icon starts grey.
        ShowState("")

        ' Uses the form's size from before the shrink below, so a 100x40 form on a 1920x1040
        ' working area gets its top-left at 1812,992, which is 8 pixels in from the bottom-right
        ' corner.
        Me.Location = New System.Drawing.Point(Screen.PrimaryScreen.WorkingArea.Width - Me.Width - 8, Screen.PrimaryScreen.WorkingArea.Height - Me.Height - 8)
        Me.Size = New System.Drawing.Size(16, 16)

        Me.Show()
        ' Applied again after Show so the visible window ends up 16x16.
        Me.Size = New System.Drawing.Size(16, 16)
        ' An insert-after handle of -1 puts the window in the topmost band, so the icon stays
        ' above normal windows.
        Win32.SetWindowPos(Me.Handle, -1, 0, 0, 0, 0, 19)
        ' From here on, every ring-timer tick calls RingTimer_Tick.
        RingTimer.AttachEvent(New RingTimerClass.TickEventHandler(AddressOf RingTimer_Tick))

restart:    Return
' On any error the description is reported and execution carries on with the statement after the
' one that failed.
EH:     DealError(Err.Description & " @ frmTray.Initialize") : Resume Next

    End Sub


    Private Sub lblPic_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPic.DoubleClick
        On Error GoTo EH
        m_Traymenu.RaiseAction("DoubleClick", New UCClient.dbPacket())
restart:    Return
EH:     DealError(Err.Description & " @ frmTray.lblPic_DoubleClick") : Resume Next
    End Sub


    Private Sub lblPic_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblPic.MouseClick
        On Error GoTo EH
        ' Opens the tray menu anchored just right of the clicked label and growing up and to the
        ' left, which suits an icon near the bottom-right corner of the screen.
        m_Traymenu.mnuTray.Show(sender, New System.Drawing.Point(16, 0), ToolStripDropDownDirection.AboveLeft)
restart:    Return
EH:     DealError(Err.Description & " @ frmTray.lblPic_MouseClick") : Resume Next
    End Sub


    Public Sub ShowState(ByVal sState As String)
        On Error GoTo EH

        'Thread Marshalling code for VB.Net
        If Me.InvokeRequired Then	' if True, means we are NOT on the form's thread
            ' BeginInvoke queues the call and returns at once, so the icon changes later on the
            ' form's thread, not before this call returns.
            Me.BeginInvoke(New Delegate_ShowState(AddressOf ShowState), sState)
            Exit Sub
        End If


        ' The match ignores case, and m_State keeps sState upper-cased, so RingTimer_Tick
        ' blinks for "RINGING" or "HELD" given in any case.
        Select Case UCase(sState)
            Case "HELD"
                lblPic.Image = GetBrandingImage("CircleYellow16")
            Case "MISSING"
                lblPic.Image = GetBrandingImage("CircleTrans16")
            Case "OFFHOOK"
                lblPic.Image = GetBrandingImage("CircleRed16")
            Case "ONHOOK"
                lblPic.Image = GetBrandingImage("CircleGreen16")
            Case "RINGING" ' Shouldn't really come here but if it does, oh well
                lblPic.Image = GetBrandingImage("CircleRed16")
            Case Else
                lblPic.Image = GetBrandingImage("CircleGrey16")
        End Select

        m_State = UCase(sState)

        If Len(m_Caption) > 0 Then
            ' A caption ending in "+" gets a space before the colon, so caption "Line+" with state
            ' "onhook" gives "Line+ : " followed by QT applied to the Proper-cased state.
            ToolTip1.SetToolTip(lblPic, m_Caption & IIf(Strings.Right(m_Caption, 1) = "+", " ", "") & ": " & QT(Proper(sState)))
        End If

restart:    Return
EH:     DealError(Err.Description & " @ frmTray.ShowState") : Resume Next
    End Sub

    Private Sub lblPic_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblPic.MouseDown
        On Error GoTo EH

        If e.Button = Windows.Forms.MouseButtons.Left Then
            Win32.ReleaseCapture()
            ' Releasing capture and sending a left press on the caption area makes Windows treat
            ' the press as a title-bar drag, so the user can move this borderless window.
            Win32.SendMessage(Me.Handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)
        End If

restart:    Return
EH:     DealError(Err.Description & " @ frmTray.lblPic_MouseDown") : Resume Next
    End Sub


    ''' <summary>
    ''' Quarter picks the blink frame. For RINGING, quarter 0 sets red, quarter 2 sets transparent,
    ''' and 1 and 3 keep the previous image, so red shows for half the cycle. HELD switches image on
    ''' every quarter. Other states keep the image ShowState set.
    ''' </summary>
    Private Sub RingTimer_Tick(ByVal Quarter As Integer)
        On Error GoTo EH

        If m_State = "RINGING" Then
            Select Case Quarter
                Case 0
                    lblPic.Image = GetBrandingImage("CircleRed16")
                Case 2
                    lblPic.Image = GetBrandingImage("CircleTrans16")
            End Select
            m_State = "RINGING"
        ElseIf m_State = "HELD" Then
            Select Case Quarter
                Case 0, 2
                    lblPic.Image = GetBrandingImage("CircleYellow16")
                Case 1, 3
                    lblPic.Image = GetBrandingImage("CircleTrans16")
            End Select
        End If

restart:    Return
EH:     DealError(Err.Description & "  @  TrayMenu.RingTimer_Tick") : Resume Next
    End Sub

    Private Sub lblPic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPic.Click
    End Sub


    Private Sub lblPic_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblPic.MouseMove
        On Error GoTo EH
        gTrayMenu.RaiseAction("MOUSEMOVE", Nothing)

restart:    Return
EH:     DealError(Err.Description & "  @  TrayMenu.lblPic_MouseMove") : Resume Next
    End Sub

    Private Sub frmTray_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        On Error GoTo EH

        ' Clamps the window into the primary working area; each assignment raises LocationChanged
        ' again, and that pass finds nothing left to fix.
        If Me.Left < Screen.PrimaryScreen.WorkingArea.Left Then Me.Left = Screen.PrimaryScreen.WorkingArea.Left
        If Me.Top < Screen.PrimaryScreen.WorkingArea.Top Then Me.Top = Screen.PrimaryScreen.WorkingArea.Top
        If Me.Right > Screen.PrimaryScreen.WorkingArea.Right Then Me.Left = Screen.PrimaryScreen.WorkingArea.Right - Me.Width
        If Me.Bottom > Screen.PrimaryScreen.WorkingArea.Bottom Then Me.Top = Screen.PrimaryScreen.WorkingArea.Bottom - Me.Height

restart:    Return
EH:     DealError(Err.Description & "  @  TrayMenu.LocationChanged") : Resume Next

    End Sub

End Class
