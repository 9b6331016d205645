' Shows the state of one telephony device and lets the user change it. The status icon, the
' forward or DND indicator, the voicemail icon, the name, the absence text and the availability
' menu items all update from the device's "Data" packet. Initialize stores the device and draws
' once. After that, device events call Redraw, and menu clicks, the absence-text editor and the
' forward-destination box send changes back through SetProperty or Feature. Redraw caches the
' packet in m_Settings, which the cancel item and the ring timer read later. Every handler sends
' its errors to DealError and resumes at the next statement.
Imports Microsoft.VisualBasic
Imports System
Imports UCClient
Imports UCClient.Interfaces
Imports System.Drawing
Imports System.ComponentModel
Imports UCClientUI.libBranding
Imports System.Windows.Forms

Public Partial Class SessionStatus

#Region "Declarations"

    ''' <summary>
    ''' Stays Nothing until Initialize runs. Its DeviceEvent is what triggers a repaint after that.
    ''' </summary>
    Private WithEvents m_Device As IDeviceTelephony = Nothing
    ''' <summary>
    ''' Holds the last "Data" packet read by Redraw. tsForwardCancel_Click, RingTimer_Tick and
    ''' txtMessage_LostFocus read from it, so its values are only as fresh as the latest Redraw.
    ''' </summary>
    Private m_Settings As New dbPacket()
    ''' <summary>
    ''' Icon shape passed to PeerPicture: "Device" or "User", chosen from branding in Initialize.
    ''' </summary>
    Private m_IconShape As String = "Device"
    ''' <summary>
    ''' Upper-case device state from the last Redraw. RingTimer_Tick compares it exactly against
    ''' "RINGING" and "HELD".
    ''' </summary>
    Private m_State As String = ""
    ''' <summary>
    ''' Set when the device capabilities report FirstParty. The absence-text controls are then
    ''' hidden, and saving the text skips the immediate Redraw.
    ''' </summary>
    Private m_FirstParty As Boolean = False
    ''' <summary>
    ''' True for the two listed equipment brandings. It shows the Unavailable and None items and
    ''' changes how Redraw and ts_Click treat availabilities that match no item.
    ''' </summary>
    Private m_ProfileEx As Boolean = False
    ''' <summary>
    ''' The item name is passed without its first two characters, so tsProfileBusy arrives as
    ''' "ProfileBusy". A handler that sets bHandled to True stops ts_Click's own handling.
    ''' </summary>
    Public Event MenuClick(ByVal sMenuItem As String, ByRef bHandled As Boolean)

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Reads the capabilities from the passed device before storing it, so the first-party setup
    ''' does not depend on m_Device. Call this before the control is shown or used, because every
    ''' other handler reads m_Device.
    ''' </summary>
    Public Sub Initialize(ByVal Device As IDeviceTelephony)

        On Error GoTo ErrorHandler

        Dim Caps As dbPacket

        Caps = Device.GetProperty("Capabilities")
        If (Caps IsNot Nothing AndAlso IsTrue(Caps.Value("FirstParty"))) Then
            m_FirstParty = True
            txtMessage.Visible = False
            lblMessage.Visible = False
        End If

        ' The branding value is upper-cased first, so the match ignores case.
        Select Case UCase(GetBrandingText("Equipment"))
            Case "EQUBROADSOFT", "EQUBROADSOFT2"
                tsProfileUnavailable.Visible = True
                tsProfileNone.Visible = True
                m_ProfileEx = True
            Case Else
        End Select

        ' Uses "0" when OldPresence is not branded. A true value keeps the older "Device" icon
        ' set, otherwise "User" icons are drawn.
        m_IconShape = IIf(IsTrue(GetBrandingText("OldPresence", "0")), "Device", "User")
        tsProfile.Visible = IsTrue(GetBrandingInteger("HasAvailability"))

        m_Device = Device

        tsForwardDest.Text = QT("(Enter destination)")
        Me.BackgroundImage = GetBrandingImage("PresenceBG")
        picVM.Image = GetBrandingImage("MailOn")
        ToolTip1.SetToolTip(picVM, QT("Message waiting"))

        ' The ring timer calls RingTimer_Tick with a quarter index, which makes the ringing and
        ' held icons flash.
        RingTimer.AttachEvent(AddressOf RingTimer_Tick)

        cmbDevice.Initialize(m_Device)
        ' The device combo stays hidden and only appears over the name when the mouse enters it
        ' and there is more than one device.
        cmbDevice.Visible = False

        Redraw()

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.Initialize")
        Resume Next

    End Sub

    ''' <summary>
    ''' Rebuilds every indicator from a fresh "Data" packet. Device events may arrive on another
    ''' thread, so the call is re-queued with BeginInvoke and returns at once. A control that is
    ''' disposing is left alone.
    ''' </summary>
    Public Sub Redraw()

        On Error GoTo ErrorHandler

        Dim strForward As String
        Dim strMessage As String
        Dim strAvailability As String

        If (Me.Disposing) Then Exit Sub
        If (Me.InvokeRequired) Then
            Me.BeginInvoke(New Delegate_Redraw(AddressOf Redraw))
        Else

            m_Settings = m_Device.GetProperty("Data")
            ' A missing packet is replaced by an empty one, so every lookup below falls back to
            ' its default.
            If (m_Settings Is Nothing) Then m_Settings = New dbPacket

            m_State = m_Settings.Value("State")

            strForward = m_Settings.Value("ForwardState", "OFF")
            strMessage = m_Settings.Value("MessageState", "OFF")

            ' Takes availability from the device property here, while RingTimer_Tick uses the
            ' cached packet value.
            picStatus.Image = PeerPicture(m_IconShape, m_State, _
                                          m_Device.GetProperty("Availability"), _
                                          "", "", "", "")
            ToolTip1.SetToolTip(picStatus, QT("Status") & ": " & QT(Proper(m_State)))

            picVM.Visible = IsTrue(strMessage)

            ' Forwarding wins over DND. Any non-empty value other than OFF, in any case, counts as
            ' forwarding: "2001" gives the forward-on icon and the tooltip "Forward: 2001". The
            ' Tag records which indicator is shown, and pic_Click uses it to build the menu.
            If (Len(strForward) > 0 And UCase(strForward) <> "OFF") Then
                picForward.Image = EntityPicture("Forward", "ON")
                picForward.Tag = "FORWARD"
                ToolTip1.SetToolTip(picForward, QT("Forward") & ": " & QT(strForward))
            ElseIf (IsTrue(m_Settings.Value("DNDState", "OFF"))) Then
                picForward.Image = EntityPicture("Dnd", "ON")
                picForward.Tag = "DND"
                ToolTip1.SetToolTip(picForward, QT("DND") & ": " & QT("On"))
            Else
                picForward.Image = EntityPicture("Forward", "OFF")
                picForward.Tag = ""
                ToolTip1.SetToolTip(picForward, QT("Forward") & ": " & QT("Off"))
            End If

            ' With several devices the combo's selection names the control. Otherwise the short
            ' name and name come from the packet.
            If (cmbDevice.Items.Count > 1) Then
                lblName.Text = cmbDevice.Text
            Else
                lblName.Text = m_Settings.Value("ShortName") & " " & m_Settings.Value("Name")
            End If

            txtMessage.Text = m_Settings.Value("AbsenceText")
            ' Empty absence text shows a gray placeholder in the label instead.
            If (Len(txtMessage.Text) = 0) Then
                lblMessage.Text = QT("(Absence text)")
                lblMessage.ForeColor = Color.Gray
            Else
                lblMessage.Text = txtMessage.Text
                lblMessage.ForeColor = Me.ForeColor
            End If

            ' The comparisons are case-sensitive upper case. A missing value counts as AVAILABLE.
            strAvailability = m_Settings.Value("Availability", "AVAILABLE")
            tsProfileBusy.CheckState = IIf(strAvailability = "BUSY", System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            tsProfileAway.CheckState = IIf(strAvailability = "AWAY", System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            ' With the extended items, None is checked only when none of the other four matches.
            ' For example, "NONE" or "LUNCH" checks None.
            If (m_ProfileEx) Then
                tsProfileAvailable.CheckState = IIf(strAvailability = "AVAILABLE", System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                tsProfileUnavailable.CheckState = IIf(strAvailability = "UNAVAILABLE", System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                tsProfileNone.CheckState = IIf(tsProfileBusy.CheckState = System.Windows.Forms.CheckState.Checked Or _
                                            tsProfileAway.CheckState = System.Windows.Forms.CheckState.Checked Or _
                                            tsProfileUnavailable.CheckState = System.Windows.Forms.CheckState.Checked Or _
                                            tsProfileAvailable.CheckState = System.Windows.Forms.CheckState.Checked, _
                                            System.Windows.Forms.CheckState.Unchecked, _
                                            System.Windows.Forms.CheckState.Checked)
            Else

                ' Without the extended items, Available is checked whenever neither Busy nor Away
                ' is. So "UNAVAILABLE" shows as Available.
                tsProfileAvailable.CheckState = IIf(tsProfileBusy.CheckState = System.Windows.Forms.CheckState.Checked Or _
                            tsProfileAway.CheckState = System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked, System.Windows.Forms.CheckState.Checked)
            End If

        End If

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.Redraw")
        Resume Next

    End Sub

#End Region

#Region "Properties"

#End Region

#Region "Events"

    Private Sub m_Device_DeviceEvent(ByVal Packet As dbPacket) Handles m_Device.DeviceEvent

        On Error GoTo ErrorHandler

        ' Only these four event names cause a repaint, compared in upper case. Other events are
        ' ignored.
        Select Case UCase(Packet.Value("Event"))
            Case "STATEUPDATE", "ACCOUNTUPDATE", "DIALDEVICE", "UPDATE"
                Redraw()
        End Select

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.m_Device_DeviceEvent")
        Resume Next

    End Sub

    Private Sub txtMessage_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMessage.KeyPress

        On Error GoTo ErrorHandler

        ' Escape commits the text just as Enter does. Neither key discards the edit.
        If (e.KeyChar = Convert.ToChar(Keys.Enter) Or e.KeyChar = Convert.ToChar(Keys.Escape)) Then
            txtMessage_LostFocus(Nothing, Nothing)
        End If

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ " & "CallList.txtMessage_KeyPress")
        Resume Next

    End Sub

    ''' <summary>
    ''' Hides the editor and sends the cached availability again together with the new absence text.
    ''' In the first-party branch the label changes only when a later Redraw runs.
    ''' </summary>
    Private Sub txtMessage_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMessage.LostFocus

        On Error GoTo ErrorHandler

        txtMessage.Visible = False

        If (m_Device Is Nothing) Then Exit Sub

        If (m_FirstParty) Then

            m_Device.SetProperty("Availability", m_Settings.Value("Availability"))
            m_Device.SetProperty("AbsenceText", txtMessage.Text)

        Else

            m_Device.SetProperty("Availability", m_Settings.Value("Availability"))
            m_Device.SetProperty("AbsenceText", txtMessage.Text)
            Redraw()

        End If

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.txtMessage_LostFocus")
        Resume Next

    End Sub

    ''' <summary>
    ''' Builds the forward menu from the indicator's Tag. Both options start from the session's
    ''' "Forward" policy, so DND is also gated by that policy. The device capabilities can switch
    ''' either off, and a missing capability defaults to "1".
    ''' </summary>
    Private Sub pic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picStatus.Click, _
                                                                                       picForward.Click

        On Error GoTo ErrorHandler

        Dim Forward As Boolean = (gSession.HasPolicy("Forward"))
        Dim Dnd As Boolean = Forward
        Dim Caps As dbPacket

        Caps = m_Device.GetProperty("Capabilities")

        If (IsFalse(Caps.Value("Forward", "1"))) Then Forward = False
        If (IsFalse(Caps.Value("Dnd", "1"))) Then Dnd = False

        ' The agent item, and the menu itself below, appear only when the command line contains
        ' "-beta".
        tsAgent.Visible = (InStr(Command(), "-beta") > 0)
        ToolStripSeparator1.Visible = False
        ToolStripSeparator2.Visible = (Forward And IsTrue(GetBrandingInteger("HasAvailability")))

        ' Appending "" turns a Nothing Tag into an empty string, so an unset Tag falls to Case
        ' Else. An active forward or DND shows only the matching cancel item.
        Select Case (picForward.Tag & "")
            Case "FORWARD"
                tsForward.Visible = False
                tsDND.Visible = False
                tsForwardCancel.Visible = Forward
                tsForwardCancel.Text = QT("&Cancel Forward", True)
            Case "DND"
                tsForward.Visible = False
                tsDND.Visible = False
                tsForwardCancel.Visible = Dnd
                tsForwardCancel.Text = QT("&Cancel Do Not Disturb", True)
            Case Else
                tsForward.Visible = Forward
                tsDND.Visible = Dnd
                tsForwardCancel.Visible = False
        End Select

        ' Without "-beta", a click only adjusts item visibility and no menu opens.
        If (InStr(Command(), "-beta") > 0) Then
            mnuForward.Show(picForward, New System.Drawing.Point(0, picForward.Height), ToolStripDropDownDirection.Right)
        End If


        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.pic_Click")
        Resume Next

    End Sub

    Private Sub tsDnd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsDND.Click

        On Error GoTo ErrorHandler

        ' Only sends the request. The indicator changes when the device reports its new state and
        ' Redraw runs.
        m_Device.Feature("DND", "ON")

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.tsDnd_Click")
        Resume Next

    End Sub

    ''' <summary>
    ''' Handles both GotFocus and Enter. It clears the italic gray placeholder so the user types
    ''' into an empty box in normal black text.
    ''' </summary>
    Private Sub tsForwardDest_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsForwardDest.GotFocus, _
                                                                                                 tsForwardDest.Enter

        On Error GoTo ErrorHandler

        tsForwardDest.Text = ""
        tsForwardDest.Font = New System.Drawing.Font(tsForwardDest.Font, FontStyle.Regular)
        tsForwardDest.ForeColor = Color.Black

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.tsForwardDest_Enter")
        Resume Next

    End Sub

    Private Sub tsForwardDest_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tsForwardDest.KeyPress

        On Error GoTo ErrorHandler

        ' Enter or Escape commits the destination, the same as leaving the box.
        If (e.KeyChar = Convert.ToChar(Keys.Enter) Or e.KeyChar = Convert.ToChar(Keys.Escape)) Then
            tsForwardDest_LostFocus(Nothing, Nothing)
        End If

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.tsForwardDest_KeyPress")
        Resume Next

    End Sub

    ''' <summary>
    ''' The unchanged placeholder means nothing was typed, so nothing is sent. Typed text is trimmed
    ''' and sent only if something is left: "  2001 " forwards to "2001". Afterwards the placeholder
    ''' styling is restored and the menu closes.
    ''' </summary>
    Private Sub tsForwardDest_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsForwardDest.LostFocus

        On Error GoTo ErrorHandler

        If (tsForwardDest.Text = QT("(Enter destination)")) Then Exit Sub

        tsForwardDest.Text = Trim(tsForwardDest.Text)
        If (Len(tsForwardDest.Text) > 0) Then m_Device.Feature("Forward", tsForwardDest.Text)

        tsForwardDest.Text = QT("(Enter destination)")
        tsForwardDest.Font = New System.Drawing.Font(tsForwardDest.Font, FontStyle.Italic)
        tsForwardDest.ForeColor = Color.Gray

        mnuForward.Hide()

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.tsForward_LostFocus")
        Resume Next

    End Sub

    Private Sub tsForwardCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsForwardCancel.Click

        On Error GoTo ErrorHandler

        Dim strFwd As String

        ' Uses the same forward test as Redraw, applied to the cached packet. When forwarding is
        ' not active, the cancel item must have been the DND one, so DND is turned off.
        strFwd = m_Settings.Value("ForwardState", "OFF")
        If (Len(strFwd) > 0 And UCase(strFwd) <> "OFF") Then
            m_Device.Feature("Forward", "OFF")
        Else
            m_Device.Feature("DND", "OFF")
        End If

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.tsForward_Click")
        Resume Next

    End Sub

    ''' <summary>
    ''' Flashes the status icon while ringing or held. RINGING changes image only at quarters 0 and
    ''' 2, holding each image for two quarters. HELD alternates every quarter, so it blinks twice as
    ''' fast. Other states keep the image Redraw set.
    ''' </summary>
    Public Sub RingTimer_Tick(ByVal Quarter As Integer)

        On Error GoTo ErrorHandler

        If (m_State = "RINGING") Then
            Select Case Quarter
                Case 0
                    picStatus.Image = PeerPicture(m_IconShape, m_State, _
                                          m_Settings.Value("Availability"), _
                                          "", "", "", "")
                Case 2
                    picStatus.Image = PeerPicture(m_IconShape, "UNKNOWN", _
                                          m_Settings.Value("Availability"), _
                                          "", "", "", "")
            End Select
        ElseIf (m_State = "HELD") Then
            Select Case Quarter
                Case 0, 2
                    picStatus.Image = PeerPicture(m_IconShape, m_State, _
                                          m_Settings.Value("Availability"), _
                                          "", "", "", "")
                Case 1, 3
                    picStatus.Image = PeerPicture(m_IconShape, "UNKNOWN", _
                                          m_Settings.Value("Availability"), _
                                          "", "", "", "")
            End Select
        End If

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.RingTimer_Tick")
        Resume Next

    End Sub

    Private Sub SessionStatus_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error GoTo ErrorHandler

        ' Clears the name and absence text when the control loads.
        lblName.Text = ""
        txtMessage.Text = ""

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.Load")
        Resume Next

    End Sub

    Private Sub ts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
              tsAgentLogin.Click, _
              tsAgentLogout.Click, _
              tsProfileAvailable.Click, tsProfileBusy.Click, tsProfileAway.Click, _
            tsProfileUnavailable.Click, tsProfileNone.Click

        On Error GoTo ErrorHandler

        Dim bHandled As Boolean = False

        ' Listeners get the first chance to handle the click. The sender's name is read
        ' late-bound.
        RaiseEvent MenuClick(Mid(sender.name, 3), bHandled)
        If (bHandled) Then Exit Sub

        Select Case UCase(sender.name)
            Case "TSAGENTLOGIN"
                Dim oAgentLogin As New frmAgent
                Dim AgentDestProperty As UCClient.dbResult
                AgentDestProperty = oAgentLogin.AttemptLoginOut(ParentForm, m_Device, "LOGIN")
            Case "TSAGENTLOGOUT"
                Dim oAgentLogout As New frmAgent
                Dim AgentDestProperty As UCClient.dbResult
                AgentDestProperty = oAgentLogout.AttemptLoginOut(ParentForm, m_Device, "LOGOUT")

            Case "TSPROFILEAVAILABLE", "TSPROFILEBUSY", "TSPROFILEAWAY", _
                "TSPROFILEUNAVAILABLE", "TSPROFILENONE"

                ' The common device receives the name after "tsProfile", for example "Busy". Other
                ' devices map its first four characters: "tsProfileUnavailable" gives "Unav",
                ' which is sent as UNAVAILABLE.
                If (UCase(m_Device.GetProperty("ShortName")) = "UCCLIENT.COMMONDEVICE") Then
                    SetAvailability(Mid(sender.name, 10))
                Else
                    Select Case UCase(Mid(sender.name, 10, 4))
                        Case "BUSY", "MEET"
                            m_Device.SetProperty("Availability", "BUSY")
                        Case "AWAY", "OUT "
                            m_Device.SetProperty("Availability", "AWAY")
                        Case "AVAI"
                            m_Device.SetProperty("Availability", "AVAILABLE")
                        Case "UNAV", "NOT "
                            m_Device.SetProperty("Availability", "UNAVAILABLE")
                        Case "NONE", ""
                            m_Device.SetProperty("Availability", "NONE")
                        ' An unmatched prefix becomes NONE with the extended items and AVAILABLE
                        ' without them, matching how Redraw displays such values.
                        Case Else
                            If (m_ProfileEx) Then
                                m_Device.SetProperty("Availability", "NONE")
                            Else
                                m_Device.SetProperty("Availability", "AVAILABLE")
                            End If
                    End Select

                End If
        End Select

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.ts_Click")
        Resume Next

    End Sub

    Public Sub Translate()

        On Error GoTo ErrorHandler

        ' The forward menu is translated separately because it is a drop-down, not one of the
        ' control's child controls.
        UCClientUI.Translate(Me)
        UCClientUI.Translate(mnuForward)

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.Translate")
        Resume Next

    End Sub

#End Region

#Region "Delegates"

    ''' <summary>
    ''' Lets Redraw be queued onto the UI thread with BeginInvoke.
    ''' </summary>
    Public Delegate Sub Delegate_Redraw()

#End Region

#Region "General"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Shows the editor above the label. Committing it in txtMessage_LostFocus hides it again.
    ''' </summary>
    Private Sub lblMessage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblMessage.Click

        On Error GoTo ErrorHandler

        txtMessage.Visible = True
        txtMessage.Focus()
        txtMessage.BringToFront()

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.lblMessage_Click")
        Resume Next

    End Sub

    Private Sub lblName_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblName.MouseEnter

        On Error GoTo ErrorHandler

        ' The combo appears only when there is a choice of devices.
        If (cmbDevice.Items.Count <= 1) Then Exit Sub

        cmbDevice.Visible = True

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.lblName_MouseEnter")
        Resume Next

    End Sub

    ''' <summary>
    ''' Leaving the combo or changing its selection copies the choice into the name label and hides
    ''' the combo again.
    ''' </summary>
    Private Sub cmbDevice_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDevice.MouseLeave, cmbDevice.SelectedIndexChanged

        On Error GoTo ErrorHandler

        lblName.Text = cmbDevice.Text
        cmbDevice.Visible = False

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.cmbDevice_MouseLeave")
        Resume Next

    End Sub

    Private Sub SessionStatus_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        On Error GoTo ErrorHandler

        ' With right-to-left text the voicemail icon sits at x = 32. Otherwise it sits 5 pixels
        ' from the right edge: a width of 300 and an icon width of 16 give 279.
        picVM.Left = IIf(UCClientUI.gTranslate.RightToLeft, 32, Me.Width - picVM.Width - 5)

        cmbDevice.Width = Me.Width - cmbDevice.Left - 10 - 20
        lblName.Width = Me.Width - lblName.Left - 10

        lblMessage.Width = Me.Width - lblMessage.Left - 10

        ' Centres the message row at three-quarters of the height: a height of 80 and a label
        ' height of 20 give 60 - 10 = 50. The editor sits 2 pixels higher and 4 pixels wider so it
        ' covers the label.
        lblMessage.Top = Me.Height / 4 * 3 - lblMessage.Height / 2
        picForward.Top = lblMessage.Top
        txtMessage.Top = lblMessage.Top - 2

        txtMessage.Width = lblMessage.Width + 4

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  " & "SessionStatus.Resize")
        Resume Next

    End Sub

#End Region

End Class
