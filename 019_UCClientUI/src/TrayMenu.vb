Imports System.IO
Imports UCClient
Imports UCClient.Interfaces

''' <summary>
''' Tray icon, its right-click menu and call or message pop-ups for one device. Device events update
''' the icon, check marks, recent calls and sound muting.
''' </summary>
Public Class TrayMenu
	Inherits UserControl

	Private m_TrayForm As frmTray = Nothing
	Private m_Caption As String = ""
	Private m_IconShape As String = "Device"
	Private WithEvents m_Device As IDevice = Nothing
	''' <summary>
	''' Upper-cased state last drawn on the tray icon; RingTimer_Tick blinks the icon while it is
	''' RINGING or HELD.
	''' </summary>
	Private m_State As String = "UNKNOWN"
	Private m_Availability As String = "UNKNOWN"
	Private m_Availabilities As String = ""
	Private m_TrayActive As Boolean = False
	''' <summary>
	''' Caps both the saved recent list and the recent submenu.
	''' </summary>
	Private m_MaxRecents As Integer = 10
	Private m_RecentFile As String = ""
	Private m_xRecent As dbPacket = Nothing
	Private m_SearchText As String = "(Enter search text or number to dial)"
	''' <summary>
	''' Preview forms live in slots 1 to UBound; slot 0 is never used.
	''' </summary>
	Private Previews(0) As frmPreview
	Public AvailabilityMenu As ToolStripMenuItem = Nothing
	Private tsmAvail As ToolStripMenuItem = Nothing
	Private tsmBusy As ToolStripMenuItem = Nothing
	Private tsmAway As ToolStripMenuItem = Nothing
	Private tsmBreak As ToolStripMenuItem = Nothing
	Private tsmHoliday As ToolStripMenuItem = Nothing
	Private tsmUnavail As ToolStripMenuItem = Nothing
	Private tsmWebinar As ToolStripMenuItem = Nothing
	Private tsmTraveling As ToolStripMenuItem = Nothing
	Private tsmIdle As ToolStripMenuItem = Nothing
	Private tsmNotWork As ToolStripMenuItem = Nothing
	Private tsmNone As ToolStripMenuItem = Nothing
	Private WithEvents tsForwardDest As ToolStripTextBox = Nothing
	Private tsmCommpilot As ToolStripMenuItem = Nothing
	Private tsmForward As ToolStripMenuItem = Nothing
	Private tsmDnd As ToolStripMenuItem = Nothing
	Private tsmForwardOff As ToolStripMenuItem = Nothing
	Private tsmHelp As ToolStripMenuItem = Nothing
	Private m_ProfileEx As Boolean = False
	Public SupportPackages As Boolean = False
	Public SupportDtmf As Boolean = False
	Public PreviewCalls As Boolean = False
	Public PreviewMessages As Boolean = False
	Public MasterIcon As Icon = Nothing
	Public WithEvents TrayIcon As New NotifyIcon
	Public WithEvents MessageIcon As New NotifyIcon

	Public Delegate Sub Delegate_Async_Configure(ByVal xConfig As dbPacket)
	Private Delegate Sub Delegate_RemovePreview(ByVal sId As String)
	Public Delegate Sub Delegate_SetAvailability(ByVal sAvailability As String)
	Public Delegate Function Delegate_ShowHint(ByVal sHint As String, ByVal sText As String) As Boolean
	Private Delegate Sub Delegate_UpdatePreview(ByVal sId As String, ByVal sEntityType As String, ByVal Packet As dbPacket)

#Region "private m_TrayMenu class instance definition to handle the notifyicon context menu"

	Public Delegate Sub DoActionEventHandler(ByVal sAction As String, ByVal xValues As dbPacket)
	Public Event DoAction As DoActionEventHandler

	Public Delegate Sub Delegate_RaiseAction(ByVal sCommand As String, ByVal xValues As dbPacket)
	Public Sub RaiseAction(ByVal sCommand As String, Optional ByVal xValues As dbPacket = Nothing)

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value

L0:
		Common.DealError(Err.Description & "  @  TrayMenu.RaiseAction")
		Resume Next ' In case of error, don't want to lose the call
L1:

		Dim Result As dbResult
		Dim sAction As String, sConnectionId As String
		Dim sHeldConnectionId As String
		Dim sTargetEntityContactId As String
		Dim xConn As dbPacket
		Dim xApp As dbPacket
		Dim oDevice As Object

		' Off the UI thread the call is queued with BeginInvoke and this call returns at once,
		' before the action has run.
		If Me.ParentForm IsNot Nothing AndAlso Me.ParentForm.InvokeRequired Then
			Dim d As New Delegate_RaiseAction(AddressOf RaiseAction)
			Me.ParentForm.BeginInvoke(d, New Object() {sCommand, xValues})
		Else
			If Len(sCommand) = 0 Then Exit Sub
			If m_Device Is Nothing Then
				' Only when no device is attached does every command go to DoAction, with ";"
				' rewritten as "~~".
				RaiseEvent DoAction(Replace(sCommand, ";", "~~"), xValues)
				Return
			End If
			sAction = sCommand

			sConnectionId = GetParam(sCommand, "ConnectionId")
			' Text up to the first comma. The appended comma makes InStr always find one, so a
			' value without commas is kept whole. Example: "12,34" gives "12", "12" gives "12",
			' and empty stays empty.
			sConnectionId = Strings.Left(sConnectionId, InStr(sConnectionId & ",", ",") - 1)

			' Text after the first "(". With no "(", the appended one makes InStr return Len+1, so
			' Mid yields an empty string. Example: "SetProfile(Busy)" gives "Busy)". The ")"
			' stays, which is why the cases below strip it with Replace.
			sTargetEntityContactId = Mid(sAction, InStr(sAction & "(", "(") + 1)
			sTargetEntityContactId = Strings.Left(sTargetEntityContactId, InStr(sTargetEntityContactId & ",", ",") - 1)

			' Command name before "(", or the whole command when there is none. Example:
			' "Dial(Destination=5)" gives "Dial".
			sAction = Strings.Left(sAction, InStr(sAction & "(", "(") - 1)

			sHeldConnectionId = GetParam(sCommand, "HeldConnectionId")
			Select Case UCase(sAction)

				Case "CUSTOM"
					xApp = xCombinedSettings.SubPacket("User\Events\Applications\" & Replace(sTargetEntityContactId, ")", ""))

					If IsNothing(xApp) OrElse Not xApp.Valid Then Exit Sub
					DoAppAction(xApp.Value("Text"), xApp, CType(m_Device, UCClient.Device).GetConnection(sConnectionId))

				Case "DEVICEACTION"
					oDevice = AccountManagementGlobal.GetDevice(GetParam(sCommand, "DeviceId"))
					If oDevice Is Nothing Then
						oDevice = gDevice
					End If
					Result = oDevice.DoAction(GetParam(sCommand, "Action"), GetParam(sCommand, "ContactId"), xValues)

				Case "MULTIACTION"
					xValues.Value("DeviceId") = GetParam(sCommand, "DeviceId")
					xValues.Value("Tel") = GetParam(sCommand, "Tel")

					RaiseEvent DoAction(sCommand, xValues)
				Case "HELP"
					Process.Start(xValues.Value("Url"))
				Case "SOFTPHONE"
					CType(m_Device, IDeviceTelephony).Feature("SOFTPHONE", "SHOW")

				Case "DIALDEVICE"
					m_Device.SetProperty("DialDeviceId", Replace(sTargetEntityContactId, ")", ""))

				Case "VIDEO"
					CType(m_Device, IDeviceVideo).BeginVideo(sConnectionId)

				Case "ANSWER"
					CType(m_Device, IDeviceTelephony).Answer(sConnectionId)

				Case "HANGUP"
					CType(m_Device, IDeviceTelephony).Hangup(sConnectionId)

				Case "HOLD"
					CType(m_Device, IDeviceTelephony).Hold(sConnectionId)

				Case "UNHOLD"
					CType(m_Device, IDeviceTelephony).Unhold(sConnectionId)

				Case "COMPLETE"
					CType(m_Device, IDeviceTelephony).TransferComplete(sHeldConnectionId, sConnectionId)

				Case "CANCEL"
					CType(m_Device, IDeviceTelephony).TransferCancel(sHeldConnectionId, sConnectionId)

				Case "CONFERENCE"
					CType(m_Device, IDeviceTelephony).ConferenceComplete(sHeldConnectionId, sConnectionId)

				Case "SETPROFILE"
					UCClientUi.SetAvailability(Replace(sTargetEntityContactId, ")", ""))

				Case "MOUSEMOVE"
					If Not PreviewCalls Then Exit Sub
					If m_Device Is Nothing Then Exit Sub

					Dim xConns As dbPacket
					xConns = CType(m_Device, IDeviceTelephony).GetProperty("Connections")
					For Each xConn In xConns.SubPackets
						UpdatePreview(xConn.Id, "Connection", xConn)
					Next

				Case Else
					RaiseEvent DoAction(sCommand, xValues)

			End Select
		End If
	End Sub
#End Region

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		gTrayMenu = Me
	End Sub

	Public Sub Initialize(ByVal sCaption As String, ByVal xMenu As dbPacket)
		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.Initialize")
		Resume Next ' In case of error, don't want to lose the call
L1:

		Dim i As Integer
		Dim item As System.Windows.Forms.ToolStripItem = Nothing
		Dim mitem As System.Windows.Forms.ToolStripMenuItem = Nothing
		Dim g As Graphics
		Dim xItem As dbPacket

		i = -1

		' TrayMenu_Disposed removes these same three handlers.
		AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf DisplaySessionOrPowerChanged
		AddHandler Microsoft.Win32.SystemEvents.DisplaySettingsChanging, AddressOf DisplaySessionOrPowerChanged
		AddHandler Microsoft.Win32.SystemEvents.SessionSwitch, AddressOf DisplaySessionOrPowerChanged

		Me.mnuTray.RightToLeft = gTranslate.RightToLeft
		' Cleared so a repeated Initialize rebuilds the menu instead of appending to it.
		Me.mnuTray.Items.Clear()
		For Each xItem In xMenu.SubPackets
			mitem = Nothing
			Select Case UCase(xItem.Value("Type"))
				Case "SEPARATOR"
					i = Me.mnuTray.Items.Add(New ToolStripSeparator)
					item = Me.mnuTray.Items(i)
				Case "HELP"
					' The Help item is left out when branding has no HelpUrl. Its URL is written
					' into its Tag later by ResetHelp.
					If Len(libBranding.GetBrandingText("HelpUrl"))=0 Then Continue For 
					xItem.Value("Action") = "Help"
					item = Me.mnuTray.Items.Add(QT(xItem.Value("Text", _
														  "Help"), False,"",""), Resources.GetPicture(xItem.Value("Picture", "Help16")))
					tsmHelp = item
					AddHandler item.Click, AddressOf TrayItem_Click

				Case "MAKECALL"
					m_SearchText = IIf(IsTrue(libBranding.GetBrandingInteger("HasAb", "1")), _
								   "(Enter search text or number to dial)", _
								   "(Enter number to dial)")
					m_SearchText = xItem.Value("Text", QT(m_SearchText, False, "", ""))

					i = Me.mnuTray.Items.Add(New ToolStripTextBox)
					item = Me.mnuTray.Items(i)
					item.Text = m_SearchText
					g = Me.CreateGraphics()
					item.AutoSize = False
					' Width fits the prompt text, measured with a 1000 px layout limit.
					item.Width = CInt(g.MeasureString(item.Text, item.Font, 1000).Width)
					If g IsNot Nothing Then
						CType(g, System.IDisposable).Dispose()
					End If

					With CType(item, System.Windows.Forms.ToolStripTextBox)
						AddHandler .Click, AddressOf mnuMakeCall_Click
						AddHandler .GotFocus, AddressOf mnuMakeCall_GotFocus
						AddHandler .KeyPress, AddressOf mnuMakeCall_KeyPress
						AddHandler .LostFocus, AddressOf mnuMakeCall_LostFocus
					End With

					' Applies the grey italic prompt before the box is first shown.
					mnuMakeCall_LostFocus(item, Nothing)

				Case "DIALDEVICE"
					mitem = Me.mnuTray.Items.Add(xItem.Value("Text", _
										QT("Preferred device", False,"","")), Resources.GetPicture(xItem.Value("Picture", "DialDevice16")))
					' Placeholder so the item shows a submenu arrow; mnuTray_Opening clears and
					' fills the real entries.
					mitem.DropDownItems.Add(New System.Windows.Forms.ToolStripLabel(""))

				Case "SOFTPHONE"
					item = Me.mnuTray.Items.Add(QT(xItem.Value("Text", _
														"Show softphone"), False,"",""), Resources.GetPicture(xItem.Value("Picture", "Softphone16")))
					AddHandler item.Click, AddressOf TrayItem_Click

				Case "RECENT"
					mitem = Me.mnuTray.Items.Add(xItem.Value("Text", _
														QT("Recent", False,"","")), Resources.GetPicture(xItem.Value("Picture", "Recent16")))
					mitem.DropDownItems.Add(New System.Windows.Forms.ToolStripLabel(""))
					' The recent list is loaded once per control, from Recent.xml under the user's
					' AppData folder. A missing or empty file gives an empty list.
					If m_xRecent Is Nothing Then
						m_RecentFile = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\" & gAppName & "\Recent.xml"
						If File.Exists(m_RecentFile) Then
							Dim sRecent As String
							sRecent = My.Computer.FileSystem.ReadAllText(m_RecentFile)
							m_xRecent = UCDatabase.StringToPacket(sRecent)
						End If
						If m_xRecent Is Nothing OrElse m_xRecent.Count=0 Then m_xRecent = New dbPacket("Recent")
					End If

				Case "FAVORITE"
					' When clicked, menu will be populated. 
					mitem = Me.mnuTray.Items.Add(xItem.Value("Text", _
										QT("Favorites", False,"","")), Resources.GetPicture(xItem.Value("Picture", "Favorite16")))
					mitem.DropDownItems.Add(New System.Windows.Forms.ToolStripLabel(""))

				Case "FEATURE"
					' The default is 1 with or without -beta on the command line, so Features
					' shows unless branding sets ShowFeatures false.
					If IsFalse(libBranding.GetBrandingInteger("ShowFeatures", IIf(InStr(Command, "-beta", CompareMethod.Text) > 0, 1, 1))) Then Continue For
					' When clicked, menu will be populated. 
					mitem = Me.mnuTray.Items.Add(xItem.Value("Text", _
										QT("Features", False,"","")), Resources.GetPicture(xItem.Value("Picture", "Feature16")))
					If IsTrue(libBranding.GetBrandingInteger("ShowCallSettings", 0)) Then
						' tsmForward is reassigned just below; only this item's Tag routes it to
						' CALLSETTINGS.
						tsmForward = mitem.DropDownItems.Add(QT("Call &settings", True,"",""), Resources.GetPicture("CallSettings16"), AddressOf TrayForward_Click)
						tsmForward.Tag = "CALLSETTINGS"
					End If
					' Forward All has no Tag. Forwarding is set through the destination box in its
					' submenu.
					tsmForward = mitem.DropDownItems.Add(QT("Set &Forward All", True,"",""), Resources.GetPicture("ForwardAll16"), AddressOf TrayForward_Click)

					tsForwardDest = New ToolStripTextBox()
					tsForwardDest.ForeColor = Color.Gray
					tsForwardDest.Size = New Drawing.Size(120, 23)
					tsForwardDest.Text = QT("(Enter destination)")
					tsmForward.DropDownItems.Add(tsForwardDest)

					tsmDnd = mitem.DropDownItems.Add(QT("Set &Do Not Disturb", True,"",""), Resources.GetPicture("Dnd16"), AddressOf TrayForward_Click)
					tsmDnd.Tag = "DND"

					tsmForwardOff = mitem.DropDownItems.Add(QT("&Cancel Forward", True,"",""), Resources.GetPicture("ForwardNone16"), AddressOf TrayForward_Click)
					tsmForwardOff.Tag = "CANCEL"

				Case "PROFILE"
					m_Availabilities = libBranding.GetBrandingText("AvailabilityStates", "*")
					mitem = Me.mnuTray.Items.Add(xItem.Value("Text", QT("Availability", False,"","")), _
										 Resources.GetPicture(xItem.Value("Picture", "Profile16")))
					AvailabilityMenu = mitem
					' "*" enables every state. The test is a substring match, so a list containing
					' UNAVAILABLE also enables Available.
					If InStr(m_Availabilities, "AVAILABLE", CompareMethod.Text) > 0 Or m_Availabilities = "*" Then
						tsmAvail = mitem.DropDownItems.Add("&" & QT(libBranding.GetBrandingText("Availability-Available", _
																								 UCClient.UCDatabase.GetText("Availability", "AVAILABLE"))), Resources.GetPicture("AvailabilityAvailable16"), AddressOf TrayItem_Click)
						tsmAvail.Tag = New dbPacket("Item", "Action=SetProfile(Available)")
					End If

					If InStr(m_Availabilities, "BUSY", CompareMethod.Text) > 0 Or m_Availabilities = "*" Then
						tsmBusy = mitem.DropDownItems.Add("&" & QT(libBranding.GetBrandingText("Availability-Busy", _
																								UCClient.UCDatabase.GetText("Availability", "BUSY"))), Resources.GetPicture("AvailabilityBusy16"), AddressOf TrayItem_Click)
						tsmBusy.Tag = New dbPacket("Item", "Action=SetProfile(Busy)")
					End If
					' In the old layout only Available, Busy and Away exist. The other tsm fields
					' stay Nothing, and SetAvailability tests the same branding flag before using
					' them.
					If IsTrue(libBranding.GetBrandingInteger("OldAvailability", 0)) Then

						tsmAway = mitem.DropDownItems.Add(QT("&Out of office", True,"",""), Resources.GetPicture("AvailabilityAway16"), AddressOf TrayItem_Click)
						tsmAway.Tag = New dbPacket("Item", "Action=SetProfile(Away)")
					Else
						tsmAway = mitem.DropDownItems.Add("&" & QT(libBranding.GetBrandingText("Availability-Away", _
																								UCClient.UCDatabase.GetText("Availability", "AWAY"))), Resources.GetPicture("AvailabilityAway16"), AddressOf TrayItem_Click)
						tsmAway.Tag = New dbPacket("Item", "Action=SetProfile(Away)")
						' Away is always created and only hidden, because SetAvailability sets its
						' check state unconditionally.
						tsmAway.Visible = (InStr(m_Availabilities, "AWAY", CompareMethod.Text) > 0 Or m_Availabilities = "*")

						tsmBreak = mitem.DropDownItems.Add("&" & QT(libBranding.GetBrandingText("Availability-Break", _
																								 UCClient.UCDatabase.GetText("Availability", "BREAK"))), Resources.GetPicture("AvailabilityBreak16"), AddressOf TrayItem_Click)
						tsmBreak.Tag = New dbPacket("Item", "Action=SetProfile(Break)")
						tsmBreak.Visible = (InStr(m_Availabilities, "BREAK", CompareMethod.Text) > 0 Or m_Availabilities = "*")

						tsmUnavail = mitem.DropDownItems.Add("&" & QT(libBranding.GetBrandingText("Availability-Unavailable", _
																								   UCClient.UCDatabase.GetText("Availability", "UNAVAILABLE"))), Resources.GetPicture("AvailabilityUnavailable16"), AddressOf TrayItem_Click)
						tsmUnavail.Tag = New dbPacket("Item", "Action=SetProfile(Unavailable)")
						tsmUnavail.Visible = (InStr(m_Availabilities, "UNAVAILABLE", CompareMethod.Text) > 0 Or m_Availabilities = "*")

						tsmHoliday = mitem.DropDownItems.Add("&" & QT(libBranding.GetBrandingText("Availability-Holiday", _
																								   UCClient.UCDatabase.GetText("Availability", "HOLIDAY"))), Resources.GetPicture("AvailabilityHoliday16"), AddressOf TrayItem_Click)
						tsmHoliday.Tag = New dbPacket("Item", "Action=SetProfile(Holiday)")
						tsmHoliday.Visible = (InStr(m_Availabilities, "HOLIDAY", CompareMethod.Text) > 0 Or m_Availabilities = "*")

						' Webinar, Traveling and NotWorkTime start hidden; SetAvailability shows
						' each only while it is the current state.
						tsmWebinar = mitem.DropDownItems.Add("&" & QT(UCClient.UCDatabase.GetText("Availability", "WEBINAR")), Resources.GetPicture("AvailabilityWebinar16"), AddressOf TrayItem_Click)
						tsmWebinar.Tag = New dbPacket("Item", "Action=SetProfile(Webinar)")
						tsmWebinar.Visible = False

						tsmTraveling = mitem.DropDownItems.Add("&" & QT(UCClient.UCDatabase.GetText("Availability", "TRAVELING")), Resources.GetPicture("AvailabilityTraveling16"), AddressOf TrayItem_Click)
						tsmTraveling.Tag = New dbPacket("Item", "Action=SetProfile(Traveling)")
						tsmTraveling.Visible = False

						tsmIdle = mitem.DropDownItems.Add("&" & QT(UCClient.UCDatabase.GetText("Availability", "IDLE")), Resources.GetPicture("AvailabilityIdle16"), AddressOf TrayItem_Click)
						tsmIdle.Tag = New dbPacket("Item", "Action=SetProfile(Idle)")
						tsmIdle.Visible = False
						' Idle appears only when IDLE is listed by name; "*" does not include it.
						tsmIdle.Visible = (InStr(m_Availabilities, "IDLE", CompareMethod.Text) > 0)

						tsmNotWork = mitem.DropDownItems.Add("&" & QT(UCClient.UCDatabase.GetText("Availability", "NOTWORKTIME")), Resources.GetPicture("AvailabilityNotworktime16"), AddressOf TrayItem_Click)
						tsmNotWork.Tag = New dbPacket("Item", "Action=SetProfile(NotWorkTime)")
						tsmNotWork.Visible = False
					End If
					' Tells SetAvailability which set of items this menu holds.
					m_ProfileEx = False
					' Sync the check marks with the device's current availability.
					If m_Device IsNot Nothing Then SetAvailability(m_Device.GetProperty("Availability").ToString)
				' CommPilot offers a fixed set including None and stays hidden until the device's
				' READY capabilities report Availability.
				Case "COMMPILOT"
					tsmCommpilot = Me.mnuTray.Items.Add(xItem.Value("Text", _
										QT("CommPilot Express", False,"","")), Resources.GetPicture(xItem.Value("Picture", "Profile16")))
					AvailabilityMenu = tsmCommpilot
					tsmAvail = tsmCommpilot.DropDownItems.Add(QT("Available: &In Office", True,"",""), Resources.GetPicture("AvailabilityAvailable16"), AddressOf TrayItem_Click)
					tsmAvail.Tag = New dbPacket("Item", "Action=SetProfile(Available)")

					tsmAway = tsmCommpilot.DropDownItems.Add(QT("Available: &Out of office", True,"",""), Resources.GetPicture("AvailabilityAway16"), AddressOf TrayItem_Click)
					tsmAway.Tag = New dbPacket("Item", "Action=SetProfile(Away)")

					tsmBusy = tsmCommpilot.DropDownItems.Add(QT("&Busy", True,"",""), Resources.GetPicture("AvailabilityBusy16"), AddressOf TrayItem_Click)
					tsmBusy.Tag = New dbPacket("Item", "Action=SetProfile(Busy)")

					tsmUnavail = tsmCommpilot.DropDownItems.Add(QT("&Unavailable", True,"",""), Resources.GetPicture("AvailabilityUnavailable16"), AddressOf TrayItem_Click)
					tsmUnavail.Tag = New dbPacket("Item", "Action=SetProfile(Unavailable)")

					tsmNone = tsmCommpilot.DropDownItems.Add(QT("&None", True,"",""), Resources.resBlank, AddressOf TrayItem_Click)
					tsmNone.Tag = New dbPacket("Item", "Action=SetProfile(None)")

					m_ProfileEx = True

					mitem = tsmCommpilot
					If m_Device IsNot Nothing Then SetAvailability(m_Device.GetProperty("Availability").ToString)
					tsmCommpilot.Visible = False
				Case Else ' Custom menu 
					If IsTrue(xItem.Value("Translated")) Then
						item = Me.mnuTray.Items.Add(xItem.Value("Text"), _
										Resources.GetPicture(xItem.Value("Picture")))
					Else
						item = Me.mnuTray.Items.Add(QT(xItem.Value("Text")), _
										Resources.GetPicture(xItem.Value("Picture")))
					End If
					AddHandler item.Click, AddressOf TrayItem_Click
			End Select
			' Every top-level item, separators included, gets its config packet as Tag.
			' mnuTray_Opening reads Type and Policy from it, and TrayItem_Click reads Action.
			If Not mitem Is Nothing Then item = mitem
			item.Tag = xItem
		Next
		m_IconShape = IIf(IsTrue(libBranding.GetBrandingText("OldPresence", "0")), "Device", "User")
		m_Caption = sCaption

		' With -NoTray a separate frmTray window shows the state and both notify icons stay
		' hidden.
		If InStr(Command, "-NoTray", CompareMethod.Text) Then
			m_TrayForm = New frmTray
			m_TrayForm.Initialize(sCaption, Me)
			TrayIcon.Visible = False
			MessageIcon.Visible = False
		Else ' no window when not minimized. So show the right click menu in tray icon.
			TrayIcon.Text = m_Caption
			' The right-click menu is attached unless branding sets NoTray; -ShowTray overrides
			' that.
			If Not IsTrue(libBranding.GetBrandingText("NoTray", "0")) OrElse InStr(Command, "-ShowTray", CompareMethod.Text) <> 0 Then TrayIcon.ContextMenuStrip = Me.mnuTray
			If Not MasterIcon Is Nothing Then
				TrayIcon.Icon = MasterIcon
			Else
				TrayIcon.Icon = Resources.GetIcon(PeerPicture(m_IconShape, "OFFLINE", "", "TRAY", "", "", ""))
			End If
			TrayIcon.Visible = True

			MessageIcon.Icon = Resources.GetIcon("MailOn")
			MessageIcon.Visible = False
		End If
		' Runs after the menu is built so the Help item exists to receive its URL.
		ResetHelp(-1)

	End Sub

	Public Function GetRecent() As dbPacket

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.GetRecent")
		Resume Next ' In case of error, don't want to lose the call
L1:

		' Returns the live list. RecentCheck replaces it with a new packet on each removed call,
		' so a caller's reference does not see later calls.
		Return m_xRecent
	End Function

	Private Sub mnuMakeCall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.mnuMakeCall_Click")
		Resume Next ' In case of error, don't want to lose the call
L1:

		' Selects the prompt so typing replaces it; GotFocus does not clear the text.
		sender.TextBox.Select(0, Len(sender.TextBox.Text))
	End Sub

	Private Sub mnuMakeCall_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.mnuMakeCall_Enter")
		Resume Next ' In case of error, don't want to lose the call
L1:

		sender.TextBox.ForeColor = Color.Black
		sender.TextBox.Font = New Font("Segoe UI", 9)
	End Sub

	Private Sub mnuMakeCall_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.mnuMakeCall_KeyPress")
		Resume Next ' In case of error, don't want to lose the call
L1:

		Dim sTxt As String
		Dim i As Integer
		' Enter key. With the address book enabled, any letter in the text starts a contact search
		' instead of a call. Example: "smith" raises Contacts(smith), "0123" raises
		' Dial(Destination=0123).
		If Asc(e.KeyChar) = 13 Then
			sTxt = sender.TextBox.Text
			If IsTrue(libBranding.GetBrandingInteger("HasAb", "1")) Then
				For i = 1 To Len(sender.TextBox.Text)
					If InStr("abcdefghijklmnopqrstuvwxyz", Mid(sTxt, i, 1), CompareMethod.Text) > 0 Then
						RaiseAction("Contacts(" & sender.TextBox.Text & ")", sender.tag)
						Exit Sub
					End If
				Next
				e.Handled = True
			End If
			RaiseAction("Dial(Destination=" & sender.TextBox.Text & ")", sender.tag)
			mnuTray.Hide()
		End If
	End Sub

	Private Sub mnuMakeCall_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.mnuMakeCall_Enter")
		Resume Next ' In case of error, don't want to lose the call
L1:

		sender.TextBox.ForeColor = Color.DarkGray
		' Restores the prompt, discarding anything typed but not submitted with Enter.
		sender.TextBox.Text = m_SearchText
		sender.TextBox.Font = New Font("Segoe UI", 9, FontStyle.Italic)
	End Sub


	Private Sub TrayItem_Click(ByVal sender As Object, ByVal e As EventArgs)

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.TrayItem_Click")
		Resume Next ' In case of error, don't want to lose the call
L1:

		Dim xItem As dbPacket = sender.tag
		RaiseAction(xItem.Value("Action"), xItem)
	End Sub

	Private Sub TrayForward_Click(ByVal sender As Object, ByVal e As EventArgs)
		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.TrayForward_Click")
		Resume Next ' In case of error, don't want to lose the call
L1:

		' tsmForwardOff becomes visible only in mnuTray_Opening, which first retags it FORWARDOFF
		' or DNDOFF. Its initial CANCEL tag is never matched here.
		Select Case sender.tag
			Case "DND"
				CType(m_Device, UCClient.Device).Feature("DND", "ON")
			Case "DNDOFF"
				CType(m_Device, UCClient.Device).Feature("DND", "OFF")

			Case "FORWARDOFF"
				CType(m_Device, UCClient.Device).Feature("FORWARD", "OFF")
			Case "CALLSETTINGS"
				CType(m_Device, UCClient.Device).Feature("CALLSETTINGS", "")
		End Select
	End Sub
	Public Sub Initialize(ByVal sCaption As String, _
						  ByVal xMenu As dbPacket, _
						  ByVal Device As IDevice)

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.Initialize2")
		Resume Next ' In case of error, don't want to lose the call
L1:

		' m_TrayActive ensures the ring timer is attached only once, however often this is called.
		If Not m_TrayActive Then
			m_TrayActive = True
			RingTimer.AttachEvent(AddressOf RingTimer_Tick)
		End If
		' The device must be set before Initialize, because the PROFILE and COMMPILOT cases read
		' its availability.
		m_Device = Device
		Initialize(sCaption, xMenu)
		Me.ShowTrayIcon()
	End Sub

	Public Sub HideTrayIcon()

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & " @ UiSession.HideTrayIcon")
		Resume Next ' In case of error, don't want to lose the call
L1:

		TrayIcon.Visible = False
		MessageIcon.Visible = False
	End Sub

	Public Sub ShowTrayIcon(Optional ByVal sState As String = "", Optional ByVal sForward As String = "", Optional ByVal sDnd As String = "", Optional ByVal sMsgState As String = "")

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & " @ UiSession.ShowTrayIcon")
		Resume Next ' In case of error, don't want to lose the call
L1:

		Dim sAvailability As String = ""
		' A MasterIcon fixes the tray icon, and state changes are then not shown.
		If Not MasterIcon Is Nothing Then
			TrayIcon.Icon = MasterIcon
			Exit Sub
		End If

		' An empty sState means read state, forward, DND, messages and availability from the
		' device. Only this path changes icon visibility and the message tooltip.
		If Len(sState) = 0 Then
			sState = m_Device.State
			sForward = m_Device.GetProperty("ForwardState")
			sDnd = m_Device.GetProperty("DndState")
			sMsgState = m_Device.GetProperty("MessageState")
			sAvailability = m_Device.GetProperty("Availability")

			TrayIcon.Visible = True
			If IsTrue(libBranding.GetBrandingText("ShowVm", "1")) Then
				MessageIcon.Visible = Common.IsTrue(sMsgState)
			End If

			' Example: "3" gives "Messages: 3"; a non-numeric true value gives "Message waiting".
			MessageIcon.Text = IIf(Val(sMsgState) > 0, QT("Messages") & ": " & sMsgState, QT("Message waiting"))
		End If

		If Len(sState) = 0 Then sState = "MISSING"

		SetBusyLight(sState, sAvailability, sForward, sDnd, sMsgState)

		If Not m_TrayForm Is Nothing Then
			m_TrayForm.ShowState(sState)
		Else
			If sState = "MISSING" AndAlso InStr(Command, "-NoTray", CompareMethod.Text) > 0 Then Exit Sub

			' Releases the native handle of the previous icon before it is replaced.
			If Not TrayIcon.Icon Is Nothing Then Win32.DestroyIcon(TrayIcon.Icon.Handle)
			TrayIcon.Icon = Resources.GetIcon(PeerPicture(m_IconShape, sState, sAvailability, "TRAY", sForward, sDnd, ""))
			m_State = UCase(sState)

			If Len(m_Caption) > 0 Then
				' A caption ending in "+" gets a space before the colon. Example: "Phone+" gives
				' "Phone+ : Busy".
				TrayIcon.Text = m_Caption & IIf(Strings.Right(m_Caption, 1) = "+", " ", "") & ": " & QT(Proper(sState))
			End If
		End If
	End Sub

	Public Sub ShowTrayForm_Deprecated(ByVal sState As String)
		m_State = UCase(sState)
	End Sub

	Private Sub RingTimer_Tick(ByVal Quarter As Integer)

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.RingTimer_Tick")
		Resume Next ' In case of error, don't want to lose the call
L1:

		If Not MasterIcon Is Nothing Then Exit Sub

		Dim sNewState As String
		' Ringing shows the ring icon on quarter 0 and the blank MISSING icon on quarter 2,
		' blinking once per cycle. Held blinks twice per cycle. m_State keeps the real state so
		' the blinking continues.
		If m_State = "RINGING" Then
			Select Case Quarter
				Case 0
					sNewState = "RINGING"
				Case 2
					sNewState = "MISSING"
				Case Else
					Exit Sub
			End Select
			m_State = "RINGING"

		ElseIf m_State = "HELD" Then
			Select Case Quarter
				Case 0, 2
					sNewState = "HELD"
				Case 1, 3
					sNewState = "MISSING"
				Case Else
					Exit Sub
			End Select
		Else
			Exit Sub

		End If

		If Not TrayIcon.Icon Is Nothing Then Win32.DestroyIcon(TrayIcon.Icon.Handle)
		TrayIcon.Icon = Resources.GetIcon(PeerPicture(m_IconShape, sNewState, m_Device.GetProperty("Availability"), "TRAY", m_Device.GetProperty("ForwardState"), m_Device.GetProperty("DndState"), ""))

	End Sub

	Private Sub TrayIcon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrayIcon.Click
		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.TrayIcon_Click")
		Resume Next ' In case of error, don't want to lose the call
L1:

		RaiseAction("Click", New dbPacket)
	End Sub

	Private Sub TrayIcon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrayIcon.DoubleClick
		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.TrayIcon_DoubleClick")
		Resume Next ' In case of error, don't want to lose the call
L1:
		RaiseAction("DoubleClick", New dbPacket)
	End Sub

	Private Sub TrayIcon_BalloonTipClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrayIcon.BalloonTipClicked

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & " @ modInterface.TrayIcon_BalloonTipClicked")
		Resume Next ' In case of error, don't want to lose the call
L1:

		If Len(TrayIcon.Tag) > 0 Then
			' "Dial(" tags call the text after the 5 prefix characters. Example: "Dial(0123" dials
			' "0123".
			If UCase(Strings.Left(TrayIcon.Tag, 5)) = "DIAL(" Then
				CType(gDevice, IDeviceTelephony).MakeCall(Mid(TrayIcon.Tag, 6), "")
			Else
				' "#" tags come from ShowHint. Clicking the balloon records the hint as seen so
				' ShowHint will not show it again.
				If Strings.Left(TrayIcon.Tag & " ", 1) = "#" Then
					If Len(TrayIcon.Tag) > 0 Then
						Common.SaveSetting("User\Hint\" & Mid(TrayIcon.Tag, 2), "1")
					End If
				End If
				' "_" stands for "(" in tags, so "Cmd_arg" raises "Cmd(arg".
				RaiseAction(Replace(TrayIcon.Tag, "_", "("), New dbPacket)
			End If
		End If
		' Cleared so a later balloon click does not repeat this action.
		TrayIcon.Tag = ""

	End Sub

	Private Delegate Sub Delegate_DeviceEvent(ByVal Packet As dbPacket)
	Private Sub m_Device_DeviceEvent(ByVal Packet As dbPacket) Handles m_Device.DeviceEvent
		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.m_Device_DeviceEvent")
		Resume Next ' In case of error, don't want to lose the call
L1:

		Dim xCaps As dbPacket
		If Me.InvokeRequired Then BeginInvoke(CType(AddressOf m_Device_DeviceEvent, Delegate_DeviceEvent), New Object() {Packet}) : Exit Sub

		Select Case UCase(Packet.Value("Event"))
			Case "DIALDEVICE"
				mnuTray_Opening(Nothing, Nothing)

			Case "READY"
				xCaps = m_Device.GetProperty("Capabilities")
				SupportDtmf = Common.IsTrue(xCaps.Value("Dtmf", "1"))
				If Not tsmCommpilot Is Nothing Then
					' When a capability is absent the current visibility is kept, so the
					' Availability flag is what reveals the CommPilot menu.
					tsmCommpilot.Visible = Common.IsTrue(xCaps.Value("Availability", tsmCommpilot.Visible))
				End If
				If Not tsmDnd Is Nothing Then
					tsmDnd.Visible = Common.IsTrue(xCaps.Value("Dnd", tsmDnd.Visible))
				End If
			Case "CONNECTIONUPDATE"
				If Not PreviewCalls Then Exit Sub
				UpdatePreview(Packet.Id, "CONNECTION", Packet)

			Case "CONNECTIONREMOVE"
				RecentCheck(Packet)
				If Not Packet Is Nothing Then
					ContactCacheUpdate(Packet.SubPacket("Call\CallerContact"))
					ContactCacheUpdate(Packet.SubPacket("Call\CalledContact"))
				End If
				RemovePreview(Packet.Id)

			' Select Case runs only the first matching case, so DIALDEVICE is handled above and
			' this branch runs for STATEUPDATE.
			Case "STATEUPDATE", "DIALDEVICE"
				If m_TrayActive Then ShowTrayIcon()
				Select Case m_Device.State
					' OFFHOOK and RINGING mute and ONHOOK restores. Other states leave the sound
					' as it is.
					Case "OFFHOOK", "RINGING"
						MuteSound(True)
					Case "ONHOOK"
						MuteSound(False)
				End Select

			Case "ACCOUNTUPDATE"
				' tsmAway is Nothing when neither a PROFILE nor a COMMPILOT menu was built.
				If tsmAway Is Nothing Then
					' no panel
				ElseIf Len(Packet.Value("Availability")) > 0 AndAlso Packet.Value("Availability") <> Packet.Value("Availability") Then
					SetAvailability(Packet.Value("Availability"))

				Else
					SetAvailability("")
				End If
				If m_TrayActive Then ShowTrayIcon()

			Case "MESSAGEUPDATE"
				' Messages whose thread id (last 36 characters of ThreadMessageId) is in the
				' comma-delimited m_ActiveThreads are skipped. The match needs a comma on both
				' sides.
				If InStr(m_ActiveThreads, "," & Strings.Right(Packet.Value("ThreadMessageId"), 36) & ",", CompareMethod.Text) > 0 Then Exit Sub
				If PreviewMessages Then
					UpdatePreview(Packet.Id, "MESSAGE", Packet)
				Else
					RaiseAction("NewMessage", Packet)
				End If

			Case "MESSAGEREMOVE"
				RemovePreview(Packet.Id)

		End Select

	End Sub

	Public Sub SetAvailability(ByVal sAvailability As String)

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.SetAvailability")
		Resume Next ' In case of error, don't want to lose the call
L1:

		If Me.ParentForm IsNot Nothing AndAlso Me.ParentForm.InvokeRequired Then
			Dim d As New Delegate_SetAvailability(AddressOf SetAvailability)
			Me.ParentForm.BeginInvoke(d, New Object() {sAvailability})
			Exit Sub
		End If

		If Len(sAvailability) > 0 Then
			' No closing parenthesis is needed, because RaiseAction takes everything after "(" and
			' strips ")". Example: "Busy" gives "SetProfile(Busy", which parses to action
			' SetProfile with target "Busy". The check marks are then refreshed from the device
			' property, not from sAvailability.
			RaiseAction("SetProfile(" & sAvailability, Nothing)
		Else
			' With an empty argument the menu is refreshed only when the device's availability
			' differs from the one last shown.
			If m_Availability = m_Device.GetProperty("Availability") Then
				Exit Sub
			End If
		End If

		m_Availability = m_Device.GetProperty("Availability")
		tsmBusy.CheckState = IIf(m_Availability = "BUSY", CheckState.Checked, CheckState.Unchecked)
		tsmAway.CheckState = IIf(m_Availability = "AWAY", CheckState.Checked, CheckState.Unchecked)
		If m_ProfileEx Then
			tsmAvail.CheckState = IIf(m_Availability = "AVAILABLE", CheckState.Checked, CheckState.Unchecked)
			tsmUnavail.CheckState = IIf(m_Availability = "UNAVAILABLE", CheckState.Checked, CheckState.Unchecked)

			tsmNone.CheckState = IIf(tsmBusy.CheckState = CheckState.Checked Or tsmAway.CheckState = CheckState.Checked Or tsmUnavail.CheckState = CheckState.Checked Or tsmAvail.CheckState = CheckState.Checked, System.Windows.Forms.CheckState.Unchecked, System.Windows.Forms.CheckState.Checked)
		Else
			If IsTrue(libBranding.GetBrandingInteger("OldAvailability", 0)) Then
				tsmAvail.CheckState = IIf(tsmBusy.CheckState = CheckState.Checked Or tsmAway.CheckState = CheckState.Checked, System.Windows.Forms.CheckState.Unchecked, System.Windows.Forms.CheckState.Checked)
			Else
				tsmBreak.CheckState = IIf(m_Availability = "BREAK", CheckState.Checked, CheckState.Unchecked)
				tsmHoliday.CheckState = IIf(m_Availability = "HOLIDAY", CheckState.Checked, CheckState.Unchecked)
				tsmUnavail.CheckState = IIf(m_Availability = "UNAVAILABLE", CheckState.Checked, CheckState.Unchecked)
				tsmWebinar.CheckState = IIf(m_Availability = "WEBINAR", CheckState.Checked, CheckState.Unchecked)
				tsmTraveling.CheckState = IIf(m_Availability = "TRAVELING", CheckState.Checked, CheckState.Unchecked)
				tsmIdle.CheckState = IIf(m_Availability = "IDLE", CheckState.Checked, CheckState.Unchecked)
				tsmNotWork.CheckState = IIf(m_Availability = "NOTWORKTIME", CheckState.Checked, CheckState.Unchecked)

				tsmWebinar.Visible = tsmWebinar.Checked
				tsmTraveling.Visible = tsmTraveling.Checked
				' Idle stays visible while it is the current state or when AvailabilityStates
				' lists IDLE.
				tsmIdle.Visible = tsmIdle.Checked Or InStr(m_Availabilities, "IDLE", CompareMethod.Text)
				tsmNotWork.Visible = tsmNotWork.Checked

				' Available is checked exactly when no other state is checked.
				tsmAvail.CheckState = _
				   IIf(tsmBusy.CheckState = CheckState.Checked Or _
					tsmAway.CheckState = CheckState.Checked Or _
					tsmUnavail.CheckState = CheckState.Checked Or _
					tsmBreak.CheckState = CheckState.Checked Or _
					tsmHoliday.CheckState = CheckState.Checked _
					Or tsmUnavail.CheckState = CheckState.Checked _
				Or tsmWebinar.CheckState = CheckState.Checked _
					Or tsmTraveling.CheckState = CheckState.Checked Or _
					tsmIdle.CheckState = CheckState.Checked Or _
					tsmNotWork.CheckState = CheckState.Checked _
					, System.Windows.Forms.CheckState.Unchecked, System.Windows.Forms.CheckState.Checked)
				' Only this branch refreshes the tray icon after an availability change.
				ShowTrayIcon()
			End If
		End If

	End Sub

	Private Sub RecentCheck(ByVal xConnPacket As dbPacket)

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.RecentCheck")
		Resume Next ' In case of error, don't want to lose the call
L1:

		Static sDisplayName As String = ""
		Dim xContact As dbPacket = Nothing
		Dim xRecent As dbPacket = New dbPacket("Recent")
		Dim xPrevious As dbPacket
		Dim i As Integer
		Dim sTel As String

		i = 0
		If xConnPacket Is Nothing OrElse Not xConnPacket.Valid Then Exit Sub

		' Only the first letter of Direction counts: "I" records the caller and "O" the called
		' party. Anything else is not recorded.
		Select Case Strings.Left(xConnPacket.Value("Direction"), 1)
			Case "I"
				xContact = xConnPacket.SubPacket("Call\CallerContact")

			Case "O"
				xContact = xConnPacket.SubPacket("Call\CalledContact")
			Case Else
				Exit Sub
		End Select

		If xContact Is Nothing OrElse Not xContact.Valid Then Exit Sub

		sTel = xContact.Value("Tel")

		' Example: Trunk "9", Tel "0123" gives DialTel "90123" for dialing and Tel "0123 [9]" for
		' display.
		If IsTrue(libBranding.GetBrandingInteger("ShowTrunk", 0)) AndAlso Len(xConnPacket.Value("Call\Trunk")) <> 0 Then
			xContact.Value("DialTel") = xConnPacket.Value("Call\Trunk") & sTel
			xContact.Value("Tel") = sTel & " [" & xConnPacket.Value("Call\Trunk") & "]"
		End If


		' m_RecentFile is set only when the menu has a RECENT item, so without one no recent calls
		' are kept.
		If Len(m_RecentFile) > 0 Then
			xContact.Value("Direction") = Strings.Left(xConnPacket.Value("Direction"), 1)
			xContact.Value("Start") = Now
			' The new call goes first, and earlier entries with the same Tel are dropped. The
			' total is capped at m_MaxRecents, and the file is rewritten on every removed call.
			xRecent.Append(xContact.Clone())
			i += 1
			If Not m_xRecent Is Nothing Then
				For Each xPrevious In m_xRecent.SubPackets
					If xPrevious.Value("Tel") <> sTel Then
						xRecent.Append(xPrevious)
						i += 1
					End If
					If i >= m_MaxRecents Then Exit For
				Next
			End If
			m_xRecent = xRecent
			My.Computer.FileSystem.WriteAllText(m_RecentFile, m_xRecent.OuterXml, False)
		End If

	End Sub

	Public Sub ClearRecent()

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.RecentClear")
		Resume Next ' In case of error, don't want to lose the call
L1:

		m_xRecent = New dbPacket("Recent")
		My.Computer.FileSystem.WriteAllText(m_RecentFile, m_xRecent.OuterXml, False)

	End Sub


	Private Sub TrayMenu_Disposed() Handles Me.Disposed

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & " @ TrayMenu.UiSession_Disposed")
		Resume Next ' In case of error, don't want to lose the call
L1:

		If m_TrayActive Then
			TrayIcon.Visible = False
			MessageIcon.Visible = False
		End If
		RemoveHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf DisplaySessionOrPowerChanged
		RemoveHandler Microsoft.Win32.SystemEvents.DisplaySettingsChanging, AddressOf DisplaySessionOrPowerChanged
		RemoveHandler Microsoft.Win32.SystemEvents.SessionSwitch, AddressOf DisplaySessionOrPowerChanged
	End Sub

	Public Sub UpdatePreview(ByVal sId As String, ByVal sEntityType As String, ByVal Packet As dbPacket)

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.UpdatePreview")
		Resume Next ' In case of error, don't want to lose the call
L1:

		Dim i As Integer, j As Integer, k As Integer, sHash As String, iX As Integer, frm As frmPreview
		' Invoke waits for the UI thread, unlike the BeginInvoke used by RemovePreview.
		If Me.InvokeRequired Then Me.Invoke(CType(AddressOf UpdatePreview, Delegate_UpdatePreview), sId, sEntityType, Packet) : Exit Sub

		frm = Nothing
		sHash = CType(Packet.Value("Hash"), String)

		If Packet Is Nothing Then Exit Sub
		For j = 1 To UBound(Previews)
			If Previews(j) Is Nothing Then
				Continue For
			ElseIf Previews(j).Disposing Then
				Continue For
			ElseIf Previews(j).IsDisposed Then
				' Remember the first slot whose form is disposed so a new preview can reuse it
				' instead of growing the array.
				If i = 0 Then i = j
				Previews(j) = Nothing
			ElseIf Previews(j).Tag = sId Then
				frm = Previews(j)
				Exit For
			ElseIf Len(sHash) > 0 AndAlso Previews(j).Hash = sHash Then
				iX = j
			End If
		Next
		If frm Is Nothing AndAlso iX > 0 Then
			If IsFalse(Packet.Value("Ringing\DialDevice")) Then Exit Sub
			frm = Previews(iX)
		End If
		If frm Is Nothing Then
			frm = New frmPreview
			frm.SupportDtmf = Me.SupportDtmf
			If i > 0 Then
				j = i
			Else
				' The For loop ran to completion here, so j is UBound+1 and the array grows by one
				' slot. Slot 0 is never used.
				ReDim Preserve Previews(j)
			End If
			' PreviewLoc selects the corner: values below 2 use the left edge, 2 and above the
			' right; odd values use the bottom, even the top. Example: 3 is bottom-right, 0 is
			' top-left.
			k = My.Settings.PreviewLoc
			Dim iLeft As Integer


			If k < 2 Then
				iLeft = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Left + 30
			Else
				iLeft = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Right - frm.Width - 30
			End If
			If k Mod 2 = 1 Then
				' From here i holds the y coordinate; the free slot index it held was already
				' copied to j.
				i = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Bottom - frm.Height - 30
			Else
				i = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Top + 30
			End If

			' Step away from the chosen edge by one preview height plus 30 px until no open
			' preview overlaps. The loop also stops once y is no longer positive.
			Do While i> 0
				For Each f As frmPreview In Previews
					If f is nothing then Continue For
					If f.Disposing then Continue For
					If f Is frm Then Continue For
					If CheckOverlap(New System.Drawing.Rectangle(f.Left, f.Top, f.Width, f.Height), New System.Drawing.Rectangle(iLeft, i, frm.Width, frm.Height)) Then GoTo Overlap1
				Next
				Exit Do
Overlap1:
				If k Mod 2 = 1 Then
					i = i - frm.Height - 30
				Else
					i = i + frm.Height + 30
				End If
			Loop
			Previews(j) = frm
			frm.Tag = sId
			frm.Hash = sHash

			frm.oTrayMenu = Me
			Dim ptLocation As New Point(iLeft, i)
			frm.Initialize(ptLocation)
		End If
		' Marks the packet so the form renders it as a preview.
		Packet.Value("Preview") = "1"
		frm.Render(sEntityType, Packet)

	End Sub

	Public Sub RemovePreview(ByVal sId As String)

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.RemovePreview")
		Resume Next ' In case of error, don't want to lose the call
L1:

		Dim i As Integer

		If Me.InvokeRequired Then Me.BeginInvoke(CType(AddressOf RemovePreview, Delegate_RemovePreview), New Object() {sId}) : Exit Sub
		If Len(sId) = 0 Then Exit Sub
		' Locks on the shared gTrayMenu instance set in New.
		SyncLock gTrayMenu
			For i = 1 To UBound(Previews)
				If Previews(i) Is Nothing Then
				ElseIf Previews(i).Disposing Then
				ElseIf Previews(i).Tag = sId Then
					' Forms that are already disposing are skipped, so each is force-closed once.
					Previews(i).ForceClose()
					Previews(i) = Nothing
				End If
			Next
		End SyncLock

	End Sub

	Public Sub ResetHelp(Optional ByVal iItemId As Integer=-1)
		On Error GoTo L0
		GoTo L1
L0:
		Common.DealError(Err.Description & " @ TrayMenu.ResetHelp")
		Resume Next
L1:
		' -1 picks a default help id from the process name (the .VSHOST names are the debug host).
		' Branding TrayHelpId overrides it. Other process names keep -1 unless branding sets one.
		If iItemId = -1 Then
			Select Case UCase(Process.GetCurrentProcess().ProcessName)
				Case "CONNECT", "CONNECT.VSHOST"
					iItemId = 2002
				Case "COMMUNICATOR", "COMMUNICATOR.VSHOST"
					iItemId = 2002
				Case "PHONE", "PHONE.VSHOST"
					iItemId = 2002
				Case "OPERATOR", "OPERATOR.VSHOST"
					iItemId = 2006
			End Select
			iItemId = libBranding.GetBrandingInteger("TrayHelpId", iItemId)
		End If
		If Not tsmHelp Is Nothing Then
			CType(tsmHelp.Tag, dbPacket).Value("URL") = GetHelpUrl(iItemId)
		End If
	End Sub

	''' <summary>
	''' Also called directly with Nothing arguments; sender and e are not read.
	''' </summary>
	Private Sub mnuTray_Opening(ByVal sender As System.Object, _
								ByVal e As System.ComponentModel.CancelEventArgs) _
						 Handles mnuTray.Opening
		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & " @ TrayMenu.mnuTray_Opening")
		Resume Next ' In case of error, don't want to lose the call
L1:

		Dim mitem As System.Windows.Forms.ToolStripMenuItem
		Dim item As System.Windows.Forms.ToolStripItem
		Dim mitems As System.Windows.Forms.ToolStripItemCollection
		Dim xCaps As dbPacket = m_Device.GetProperty("Capabilities")
		Dim xMenuItem As dbPacket
		Dim i As Integer
		Dim xSet As dbPacket, sTel As String, xConn As dbPacket
		Dim iRecent As Integer
		Dim sTrayDialDeviceId As String
		Dim bDnd As Boolean, bForward As Boolean

		For Each item  In mnuTray.Items
			xMenuItem = Nothing
			' Only top-level items are scanned, and each holds its menu config packet from
			' Initialize. String tags on submenu items such as tsmForwardOff are never read here.
			xMenuItem = item.Tag

			If xMenuItem Is Nothing Then Continue For

			If xMenuItem.HasValue("Policy") Then
				' An item with a Policy is shown only if the session has that policy and the
				' capability of the same name is true (default "1"). Hidden items are not
				' populated.
				If gSession.HasPolicy(xMenuItem.Value("Policy")) And IsTrue(xCaps.Value(xMenuItem.Value("Policy"), "1")) Then
					item.Visible = True
				Else
					item.Visible = False
					Continue For
				End If
			End If


			Select Case UCase(xMenuItem.Value("Type"))
				Case "FAVORITE"

					mitems = CType(item, System.Windows.Forms.ToolStripMenuItem).DropDownItems
					mitems.Clear()
					i = 0
					' Favorites come from the settings Favorite1 to Favorite10. Slots with neither
					' number nor name are skipped.
					For iRecent = 1 To 10
						xSet = Common.GetSettingPacket("User\Favorites\Favorite" & iRecent)
						xConn = New dbPacket("Row")
						sTel = xSet.Value("Number")
						If Len(sTel & xSet.Value("Name")) = 0 Then Continue For

						mitem = mitems.Add(sTel & "  " & xSet.Value("Name"), Nothing, AddressOf TrayItem_Click)
						mitem.Tag = New dbPacket("Item", "Action=Dial(" & sTel & ")")

						i += 1
					Next

					If i = 0 Then
						mitem = mitems.Add(QT("(No items)"), Nothing, AddressOf TrayItem_Click)
						mitem.Tag = ""
					End If

				Case "RECENT"      ' Most recent call or calls 
					mitems = CType(item, System.Windows.Forms.ToolStripMenuItem).DropDownItems
					mitems.Clear()
					i = 0
					For Each xConn In m_xRecent.SubPackets
						mitem = mitems.Add(xConn.Value("NiceTel", xConn.Value("Tel")) & "  " & xConn.Value("DisplayName", xConn.Value("Name")), Nothing, AddressOf TrayItem_Click)

						' Dials DialTel, which includes any trunk prefix, and falls back to Tel.
						' The label prefers NiceTel and DisplayName.
						mitem.Tag = New dbPacket("Item", "Action=Dial(" & xConn.Value("DialTel", xConn.Value("Tel")) & ")")
						i += 1
						If i >= m_MaxRecents Then Exit For
					Next
					If i = 0 Then
						mitem = mitems.Add(QT("(No items)"), Nothing, AddressOf TrayItem_Click)
						mitem.Tag = ""
					End If

				Case "DIALDEVICE"      ' Optional agent, extention or other deviceId for making calls 
					sTrayDialDeviceId = m_Device.GetProperty("DialDeviceId")
					mitems = CType(item, System.Windows.Forms.ToolStripMenuItem).DropDownItems
					mitems.Clear()
					i = 0
					For Each xDialDevice As IDeviceTelephony In New UCClient.AccountManagement("IDeviceTelephony")
						Dim sMenuDisplayName As String = ""
						sMenuDisplayName = xDialDevice.GetProperty("DisplayName")
						Select Case xDialDevice.State
							Case "INITIALIZING"
								sMenuDisplayName = sMenuDisplayName & " " & QT("(Initializing)")
							Case "FAILED"
								sMenuDisplayName = sMenuDisplayName & " " & QT("(Out of service)")
						End Select

						mitem = mitems.Add(sMenuDisplayName, Nothing, AddressOf TrayItem_Click)

						mitem.Tag = New dbPacket("Item", "Action=DialDevice(" & xDialDevice.Id & ")")
						If xDialDevice.Id = sTrayDialDeviceId Then mitem.Checked = True
						i += 1
					Next

					' The preferred-device menu is shown only when more than one telephony device
					' exists.
					item.Visible = (i > 1)
				Case "SOFTPHONE"
					xCaps = m_Device.GetProperty("Capabilities")
					item.Visible = IsTrue(xCaps.Value("SoftPhone"))

				Case "FEATURE"
					xCaps = m_Device.GetProperty("Capabilities")
					bForward = IsTrue(xCaps.Value("Forward", "1"))
					bDnd = IsTrue(xCaps.Value("Dnd", "1"))
					' A false Valid capability hides both forwarding and DND regardless of the
					' other flags.
					If IsFalse(xCaps.Value("Valid")) Then
						bForward = False
						bDnd = False
					End If

					Dim xData As dbPacket = CType(m_Device.GetProperty("Data"), dbPacket)
					If xData Is Nothing Then xData = New dbPacket
					Dim sForward As String, sDnd As String
					sForward = xData.Value("ForwardState", "OFF")
					sDnd = xData.Value("DndState", "OFF")

					tsmForward.Visible = False
					tsmDnd.Visible = False
					tsmForwardOff.Visible = False
					' Only one cancel item is offered: an active forward takes precedence over an
					' active DND. While either is on, the set items are hidden.
					If IsTrue(sForward) And bForward Then
						tsmForwardOff.Visible = True
						tsmForwardOff.Text = QT("&Cancel Forward", True,"","")
						tsmForwardOff.Tag = "FORWARDOFF"
					ElseIf IsTrue(sDnd) And bDnd Then
						tsmForwardOff.Visible = True
						tsmForwardOff.Text = QT("&Cancel Do Not Disturb", True,"","")
						tsmForwardOff.Tag = "DNDOFF"
					Else
						tsmForward.Visible = bForward
						tsmDnd.Visible = bDnd
					End If
					item.Visible = bDnd Or bForward
			End Select
		Next

	End Sub

	Public Function ShowHint(ByVal sHint As String, ByVal sText As String) As Boolean

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & " @ modInterface.TrayHint")
		Resume Next ' In case of error, don't want to lose the call
L1:

		' If they've seen and acted on it, show it.
		If Me.InvokeRequired Then Return CType(gfrmDial.Invoke(CType(AddressOf ShowHint, Delegate_ShowHint), New Object() {sHint, sText}), Boolean)

		' A hint with no name always shows. A named hint shows until its balloon has been clicked
		' once. Returns whether the balloon was shown.
		If Len(sHint) = 0 OrElse Common.IsFalse(Common.GetSetting("User\Hint\" & sHint)) Then
			TrayIcon.Tag = "#" & sHint
			TrayIcon.ShowBalloonTip(BalloonTimeOut, m_Caption, sText, ToolTipIcon.Info)
			Return True
		End If
		Return False
	End Function

	Friend Sub MuteSound(ByVal bMute As Boolean)

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & " @ basInterface.MuteSound")
		Resume Next ' In case of error, don't want to lose the call
L1:

		Static iOldSoundLevel As Integer = -2
		Static bMuteOn As Boolean = False
		Dim iTemp As Integer = 0, iTempNo As Integer = 0

		' Muting runs only when the User\Interface\SoundMute setting is not false.
		If IsFalse(Common.xCombinedSettings.Value("User\Interface\SoundMute")) Then Exit Sub
		' bMuteOn remembers the last request, so repeated mute or unmute calls do nothing.
		If bMuteOn = bMute Then Exit Sub
		bMuteOn = bMute

		If bMute Then

			Win32.waveOutGetVolume(0, iTemp)
			' A zero volume is not saved, so unmuting restores the last nonzero level. The -2
			' start value means nothing was ever saved, so nothing is restored.
			If iTemp <> 0 Then iOldSoundLevel = iTemp
			gfrmDial.SendMute()
			Win32.waveOutSetVolume(iTempNo, iTempNo)
			ShowHint("MuteSound", QT("The sound has been muted while the phone is in use. It will be restored when the phone is idle."))
		Else
			Win32.waveOutGetVolume(0, iTemp)
			If iOldSoundLevel <> -2 Then
				Win32.waveOutSetVolume(0, iOldSoundLevel)
				gfrmDial.SendMute()
			End If
		End If

	End Sub

	Public Sub DisplaySessionOrPowerChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  UCClientUI.DisplaySessionOrPowerChanged")
		Resume Next ' In case of error, don't want to lose the call
L1:

		Dim i As Integer
		Dim sOld As String


		For i = 1 To UBound(Previews)
			If Previews(i) Is Nothing Then
			ElseIf Previews(i).Disposing Then
			ElseIf Previews(i).IsDisposed Then
			Else
				Previews(i).Refresh()
			End If
		Next


		If TypeOf e Is Microsoft.Win32.SessionSwitchEventArgs Then
			Dim sToSet As String
			Dim sDndState As String

			Static sMidWay As String = ""
			sToSet = ""
			sDndState = "ON"
			sOld = gDevice.GetProperty("Availability")

			' An empty availability from the device is treated as AVAILABLE, so locking still
			' applies LockedState.
			If Len(sOld) = 0 Then sOld = "AVAILABLE"

			If CType(e, Microsoft.Win32.SessionSwitchEventArgs).Reason = Microsoft.Win32.SessionSwitchReason.SessionLock Then
				' Locking changes availability only when the user is AVAILABLE, and sMidWay
				' remembers that state for the unlock. An empty LockedState leaves sMidWay empty,
				' so unlock then sets nothing.
				sMidWay = ""
				If sOld = "AVAILABLE" Then
					sToSet = UCase(xUserSettings.Value("Availability\LockedState"))
					sMidWay = IIf(Len(sToSet) > 0, sOld, "")
				End If
			ElseIf CType(e, Microsoft.Win32.SessionSwitchEventArgs).Reason = Microsoft.Win32.SessionSwitchReason.SessionUnlock Then
				sToSet = UCase(xUserSettings.Value("Availability\LockedState"))

				' On unlock with LockedState DND, the else branch below always turns DND off. For
				' any other LockedState, the pre-lock state in sMidWay is restored only if
				' availability still equals LockedState. If the user changed it while locked, it
				' is left alone. Example: LockedState AWAY, locked while AVAILABLE gives AWAY;
				' unlocked while still AWAY gives AVAILABLE again.
				If sToSet <> "DND" Then                                 ' There is some confusion on Available when turning off dnd. 
					If sOld = sToSet Then                              ' Cannot know reason for change of state to busy/away 
						sToSet = sMidWay
					Else
						sToSet = ""
					End If
				End If

				sDndState = "OFF"
			End If

			If UCase(sToSet) = "DND" Then
				CType(gDevice, IDeviceTelephony).Feature("Dnd", sDndState)
			ElseIf Len(sToSet) > 0 Then
				SetAvailability(sToSet)
			End If

			If DebugMode Then DiagnosticsOutput("SessionSwitch: " & CType(e, Microsoft.Win32.SessionSwitchEventArgs).Reason.ToString & ", Was: " & sOld & ", Now: " & sToSet)
		End If
	End Sub

	Private Sub TrayIcon_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrayIcon.MouseMove
		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  UCClientUI.TrayIcon_MouseMove")
		Resume Next ' In case of error, don't want to lose the call
L1:

		Static iLastRefresh As Date = Nothing

		' Refreshes at most about every two seconds. The default Date value is long past, so the
		' first move always refreshes.
		If DateDiff(DateInterval.Second, iLastRefresh, Now) <= 1 Then Exit Sub
		iLastRefresh = Now
		ShowTrayIcon()
		RaiseAction("MouseMove", Nothing)
	End Sub

	Private Delegate Sub Delegate_PendingEvent(ByVal Result As dbResult)
	Private Sub m_Device_PendingEvent(ByVal Result As dbResult) Handles m_Device.PendingEvent

		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & " @ UCClientUI.m_Device_PendingEvent")
		Resume Next ' In case of error, don't want to lose the call
L1:

		If Me.InvokeRequired Then BeginInvoke(CType(AddressOf m_Device_PendingEvent, Delegate_PendingEvent), New Object() {Result}) : Exit Sub
		' Only failed results that are no longer pending produce a message.
		If Result Is Nothing OrElse Result.Success OrElse Result.Pending Then Exit Sub
		If Result.ErrorCode = "WRONGSTATE" AndAlso Len(Result.ErrorText) > 0 Then
			ShowHint("", Result.ErrorText)
		ElseIf UCase(Result.Packet.Attribute("Command")) = "RECORDSUSPEND" Then
			ShowHint("", QT("Could not pause recording"))
		End If

	End Sub

	Private Sub tsForwardDest_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsForwardDest.Enter, tsForwardDest.GotFocus
		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.tsForwardDest_Enter")
		Resume Next ' In case of error, don't want to lose the call
L1:

		tsForwardDest.Text = ""
		tsForwardDest.Font = New Font(tsForwardDest.Font, FontStyle.Regular)
		tsForwardDest.ForeColor = Color.Black
	End Sub
	Private Sub tsForwardDest_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles tsForwardDest.KeyPress
		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.tsForwardDest_KeyPress")
		Resume Next ' In case of error, don't want to lose the call
L1:

		' Enter and Escape both end editing through the lost-focus path, which applies any typed
		' destination.
		If e.KeyChar = vbCr Or e.KeyChar = ChrW(27) Then
			tsForwardDest_LostFocus(Nothing, Nothing)
		End If
	End Sub
	Private Sub tsForwardDest_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles tsForwardDest.LostFocus
		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.tsForward_LostFocus")
		Resume Next ' In case of error, don't want to lose the call
L1:

		' The prompt text means nothing was typed, so no forwarding is set.
		If tsForwardDest.Text = QT("(Enter destination)") Then Exit Sub
		tsForwardDest.Text = Trim(tsForwardDest.Text)
		' A trimmed non-empty destination turns on Forward All to that number.
		If Len(tsForwardDest.Text) > 0 Then CType(m_Device, IDeviceTelephony).Feature("Forward", tsForwardDest.Text)
		tsForwardDest.Text = QT("(Enter destination)")
		tsForwardDest.Font = New Font(tsForwardDest.Font, FontStyle.Italic)
		tsForwardDest.ForeColor = Color.Gray
		mnuTray.Hide()
	End Sub


	Private Sub MessageIcon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MessageIcon.Click
		On Error GoTo L0 ' Handle error in sub-routine
		GoTo L1 ' Because using the "resume next", so that this need to be call at this place to prevent from return function value
L0:
		Common.DealError(Err.Description & "  @  TrayMenu.MessageIcon_Click")
		Resume Next ' In case of error, don't want to lose the call
L1:

		RaiseAction("VoiceMail", New dbPacket)
	End Sub
End Class
