' Draws a six-button menu screen with a banner, and switches between it, an about or alert panel
' and a screensaver panel. RenderMenu picks a menu by name and fills MenuButtons, either from
' fixed entries or from a comma list of item keys that MenuItem turns into label, picture,
' description and action data. It then lays the buttons out in a two-column grid on pnlMenu or on
' the home page's own panel, and hides the unused ones. Each button's Tag holds an action string
' that a click passes to RaiseAction; the Layout action first flips the stored home page style and
' redraws the last menu. ctl_Load must fill MenuButtons before RenderMenu runs, and Initialize
' supplies the device whose calls feed the main menu and the call list.
Imports System.ComponentModel
Imports UCClient

Public Class ctlMenu
    ''' <summary>
    ''' Device passed in through Initialize. The MAINMENU case checks it for null, but the CALLLIST
    ''' case and MenuItem's ACTIVECALL case read its connections directly, so Initialize must run
    ''' before those are used.
    ''' </summary>
    Private m_Device As UCClient.Device = Nothing
    ''' <summary>
    ''' Settings page count, shown in the banner as "n/m_Pages". On the first settings page the
    ''' counter panel shows only when this is above 1.
    ''' </summary>
    Private m_Pages As Integer = 0
    ''' <summary>
    ''' Full menu string of the last screen drawn, parameters included, so SwitchLayout can redraw
    ''' the same screen. It is left unchanged when RenderMenu falls through to the not-implemented
    ''' page.
    ''' </summary>
    Private m_LastMenu As String = ""

#Region " Load/initialize "
    ''' <summary>
    ''' Declared with bounds 0 to 6. Slot 0 is never filled, so every loop and index in this class
    ''' addresses the buttons as 1 to 6.
    ''' </summary>
    Public MenuButtons(6) As ctlButton

    Public Sub ctl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error GoTo L0

        ' Banner text colour defaults to white when branding gives none, and every banner button
        ' copies the label's colour so they stay matched.
        pnlBanner.BackgroundImage = GetBrandingImage("BannerM")
        BannerButtonBack.Image = GetBrandingImage("Back16")
        BannerLabel.ForeColor = GetBrandingColor("BannerForecolor", Color.White)
        BannerButton1.ForeColor = BannerLabel.ForeColor
        BannerButton2.ForeColor = BannerLabel.ForeColor
        BannerButtonBack.ForeColor = BannerLabel.ForeColor

        ' Filling the array here is what lets RenderMenu address the designer buttons by position.
        ' RenderMenu fails on a null slot if it runs before Load.
        MenuButtons(1) = menuButton1
        MenuButtons(2) = menuButton2
        MenuButtons(3) = menuButton3
        MenuButtons(4) = menuButton4
        MenuButtons(5) = menuButton5
        MenuButtons(6) = menuButton6
        Exit Sub
' Resume Next reports the error and carries on with the following statement, so a failed branding
' lookup leaves that one property at its designer value.
L0:     DealError(Err.Description & " @ ctlMenu.Load")
        Resume Next
    End Sub

    Public Sub Initialize(ByVal _Device As UCClient.Interfaces.IDevice)
        On Error GoTo L0

        m_Device = _Device
        Exit Sub
L0:     DealError(Err.Description & "  @  ctlMenu.Initialize")
        Resume Next
    End Sub
#End Region

#Region " Handle menu clicks "
    ''' <summary>
    ''' One handler serves the six menu buttons and the three banner buttons. Each Tag holds the
    ''' action string that RenderMenu, MenuItem or RenderBanner assigned.
    ''' </summary>
    Private Sub menuButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuButton1.Click, menuButton2.Click, menuButton3.Click, menuButton4.Click, menuButton5.Click, menuButton6.Click, BannerButtonBack.Click, BannerButton1.Click, BannerButton2.Click
        On Error GoTo L0

        Select Case UCase(sender.tag)
            Case "SWITCHLAYOUT"
                ' Only a stored value of "My Photos" (any case) switches to "Six Way". Any other
                ' value, including the "x" returned when nothing is stored, switches to "My
                ' Photos".
                If UCase(GetSetting("\User\HomePage\Style", "x")) = "MY PHOTOS" Then
                    SaveSetting("\User\HomePage\Style", "Six Way")
                Else
                    SaveSetting("\User\HomePage\Style", "My Photos")
                End If
                ' Redraws with the full last menu string so the new layout takes effect at once.
                ' The action is still raised afterwards with the same tag.
                RenderMenu(m_LastMenu)
        End Select
        RaiseAction(sender.Tag, Nothing)
        Exit Sub

L0:     DealError(Err.Description & "  @  ctlMenu.menuButton_Click")
        Resume Next
    End Sub
#End Region

#Region " Menu rendering "
    ''' <summary>
    ''' Fills MenuButtons for the named menu and tracks the next free slot in j, starting at 1. The
    ''' named case either sets buttons directly or leaves a comma list of MenuItem keys in sKeep,
    ''' which the shared loop turns into buttons until slot 6. A final pass then positions the
    ''' buttons from 1 to j-1 and hides the rest.
    ''' </summary>
    Public Sub RenderMenu(ByVal sMenu As String)
        On Error GoTo L0

        Dim x As dbPacket, j As Integer = 1, i As Integer, sKeep As String = "", sFirst As String = ""
        Dim xConnection As UCClient.Connection, oPanel As Panel = Nothing, bPicture As Boolean = False

        ' The home page panel is used only for the main menu with the "My Photos" style. oPanel
        ' then stays set, and the layout pass puts the buttons on that panel instead of pnlMenu.
        If UCase(sMenu) = "MAINMENU" Then
            sFirst = GetSetting("\User\HomePage\Style", "x")
            If UCase(sFirst) = "MY PHOTOS" Then
                oPanel = HomePage.MenuPanel
                HomePage.Visible = True
            End If
        Else
            HomePage.Visible = False
        End If
        ' A menu may carry parameters after its name, as in "Profile,Profile=Meeting".
        Select Case UCase(Strings.Left(sMenu, InStr(sMenu & ",", ",") - 1))
            Case "MAINMENU"
                RenderBanner("Main menu", , MenuItem("Layout"))
                ' Branding may replace the default list. The removals below match an item together
                ' with its neighbouring comma, so an item is removed only when that comma is
                ' present in the list.
                sKeep = GetBrandingText("MainMenu", "MakeCall,Presence,Messages,CallHistory,AddressBook,Settings")
                If gSession IsNot Nothing AndAlso Not gSession.HasPolicy("EditOwn") Then
                    sKeep = Replace(sKeep, ",Settings", "")
                End If
                If m_Device IsNot Nothing AndAlso m_Device.ConnectionsCount <> 0 Then
                    ' With calls in progress, the MakeCall slot becomes CallList. The later
                    ' Control check looks for "MakeCall," and so no longer matches; for example,
                    ' with one call and no Control policy the list keeps CallList.
                    sKeep = Replace(sKeep, "MakeCall,", "CallList,")
                End If
                If gSession IsNot Nothing Then
                    If Not gSession.HasPolicy("Control") Then
                        sKeep = Replace(sKeep, "MakeCall,", "")
                    End If
                    If Not gSession.HasPolicy("Messaging") Then
                        sKeep = Replace(sKeep, "Messages,", "")
                    End If
                    If Not gSession.HasPolicy("History") Then
                        sKeep = Replace(sKeep, "CallHistory,", "")
                    End If
                    If Not gSession.HasPolicy("ViewAB") Then
                        sKeep = Replace(sKeep, "AddressBook,", "")
                    End If
                    If Not gSession.HasPolicy("Availability") Then
                        sKeep = Replace(sKeep, "ActiveProfile,", "")
                    End If
                End If

            Case "SETTINGS1", "SETTINGS0"
                RenderBanner("Settings", MenuItem("MainMenu"))
                sKeep = GetBrandingText("SettingsMenu1", "SetSystem,SetTelephony,SetDialing,SetButtons,SetOutlook,SetCRM")
                ' Must come after RenderBanner, which always hides banCallPanel. With m_Pages at 1
                ' the label is blank, and with 0 or 1 the panel stays hidden.
                banCallPanel.Visible = (m_Pages > 1)
                banCallPanel.Tag = "SETTINGS"
                banCallLabel.Text = IIf(m_Pages = 1, "", "1/" & m_Pages)
            Case "SETTINGS2"
                RenderBanner("Settings", MenuItem("MainMenu"))
                sKeep = GetBrandingText("SettingsMenu2", "SetMeeting,SetSMS,SetSliders,SetHomePage,SetRecording,SetVersion")
                banCallPanel.Visible = True
                banCallPanel.Tag = "SETTINGS"
                banCallLabel.Text = "2/" & m_Pages
            Case "SETTINGS3"
                RenderBanner("Settings", MenuItem("MainMenu"))
                sKeep = GetBrandingText("SettingsMenu3", "SetRecording,SetVersion")
                banCallPanel.Visible = True
                banCallPanel.Tag = "SETTINGS"
                banCallLabel.Text = "3/" & m_Pages
            ' Builds one "Device(name)" entry per account, or "Device(Error: text)" when the
            ' account reports an error. "Add device" always comes last. For example, one account
            ' named Desk gives "Device(Desk),DeviceAdd": two buttons.
            Case "SERVICES"
                RenderBanner("Services", MenuItem("Settings"))
                Dim xphone As UCClient.Interfaces.IDevice
                For Each xphone In gAccounts
                    sFirst = xphone.GetProperty("Error")
                    If Len(sFirst) > 0 Then
                        sFirst = "Error: " & sFirst
                    Else
                        sFirst = xphone.GetProperty("Name")
                    End If
                    ' The list is later split on commas, and MenuItem cuts the name at the first
                    ' ")". A name containing either character produces a different button.
                    sKeep = sKeep & "Device(" & sFirst & "),"
                Next
                sKeep = sKeep & "DeviceAdd"

            Case "ADDDEVICE"
                RenderBanner("Add device", MenuItem("Services"))
                For Each x In gAccounts.InstalledAccounts.SubPackets
                Next

            Case "AVAILABILITY"
                RenderBanner("Availability", MenuItem("MainMenu"))
                ' Three fixed profiles fill slots 1 to 3 directly. sKeep is cleared afterwards, so
                ' the shared loop adds nothing and j ends at 4.
                For i = 1 To 3
                    Select Case i
                        Case 1 : sKeep = "Available"
                        Case 2 : sKeep = "Meeting"
                        Case Else : sKeep = "Out of office"
                    End Select
                    With MenuButtons(j)
                        .Text = sKeep
                        ' The profile matching gProfile exactly gets the selected image, and the
                        ' others get the plain one.
                        .Image = GetBrandingImage(IIf(gProfile = sKeep, "ProfileSelected32", "Profile32"))
                        .Description = "Select or edit the '" & sKeep & "' profile"
                        ' Clicking leads back into RenderMenu with a menu string such as
                        ' "Menu(Profile,Profile=Meeting)". The PROFILE case then reads the name
                        ' back with GetParam.
                        .Tag = "Menu(Profile,Profile=" & sKeep & ")"
                        .Visible = True
                    End With
                    j = j + 1
                Next
                sKeep = ""

            Case "PROFILE"
                ' Takes the profile name from the parameters after the first comma, so the banner
                ' and all three buttons name that profile.
                sKeep = GetParam(sMenu, "Profile")
                RenderBanner(sKeep, MenuItem("Availability"))
                With MenuButtons(1)
                    .Text = "Activate"
                    .Image = GetBrandingImage("Select32")
                    .Visible = True
                    .Description = "Make the '" & sKeep & "' profile active"
                    ' Tags may chain actions with ";". Here the profile is activated and then the
                    ' availability menu is shown again.
                    .Tag = "Profile(" & sKeep & ");Menu(Availability)"
                End With
                With MenuButtons(2)
                    .Text = "Configure"
                    .Image = GetBrandingImage("Settings32")
                    .Visible = True
                    .Description = "Configure the '" & sKeep & "' profile"
                    .Tag = "Settings(Profile,Profile=" & sKeep & ")"
                End With
                With MenuButtons(3)
                    .Text = "Reset to default"
                    .Image = GetBrandingImage("Reset32")
                    .Visible = True
                    .Description = "Reset the '" & sKeep & "' profile back to the original settings"
                    .Tag = "Reset(Profile,Profile=" & sKeep & ");Menu(Availability)"
                End With
                sKeep = ""
                ' Three slots were filled by hand, so the layout pass positions buttons 1 to 3 and
                ' hides 4 to 6.
                j = 4

            ' These menus show only a banner. sKeep stays empty and j stays 1, so every button is
            ' hidden.
            Case "SETPROFILE", "SETPROFILE3"
                RenderBanner("Set profile")

            Case "CALL"
                RenderBanner("Call", MenuItem("MainMenu"))

            Case "CALLLIST"
                RenderBanner("Current calls", MenuItem("MainMenu"))
                ' At most five calls are listed, with connections fetched by 1-based index. This
                ' leaves slot 6 for the MakeCall entry added through sKeep; for example, five
                ' calls fill slots 1 to 5 and MakeCall takes slot 6.
                For i = 1 To Math.Min(m_Device.ConnectionsCount, 5)
                    xConnection = m_Device.GetConnection(i)
                    With MenuButtons(j)
                        .Description = Proper(xConnection.State, False)
                        .Image = GetBrandingImage(Proper(xConnection.State, False) & "32")
                        .Tag = "ShowCall(" & xConnection.Id & ")"
                        ' Direction is judged by its first letter: "O" shows the called party, "I"
                        ' shows the caller, and anything else shows both. Each name falls back
                        ' from DisplayName to Name to "Unknown".
                        Select Case Strings.Left(xConnection.Direction, 1)
                            Case "O"
                                .Text = "To " & xConnection.Value("Call\CalledContact\DisplayName", xConnection.Value("Call\CalledContact\Name", "Unknown"))
                            Case "I"
                                .Text = "From " & xConnection.Value("Call\CallerContact\DisplayName", xConnection.Value("Call\CallerContact\Name", "Unknown"))
                            Case Else
                                .Text = xConnection.Value("Call\CallerContact\DisplayName", xConnection.Value("Call\CallerContact\Name", "Unknown")) & " to " & xConnection.Value("Call\CalledContact\DisplayName", xConnection.Value("Call\CalledContact\Name", "Unknown"))
                        End Select
                        .Visible = True
                        j = j + 1
                    End With
                Next
                sKeep = "MakeCall"
            Case Else
                ' Any unknown menu shows the alert page and returns early, so m_LastMenu and the
                ' buttons keep their previous state.
                RenderAbout("NotImplemented")
                Exit Sub
        End Select
        m_LastMenu = sMenu
        If Len(sKeep) > 0 Then
            For Each sFirst In sKeep.Split(",")
                ' Presence is skipped when branding sets HasSliders. The empty Then branch is how
                ' the skip is expressed.
                If UCase(sFirst) = "PRESENCE" And IsTrue(GetBrandingInteger("HasSliders", 0)) Then
                Else
                    With MenuButtons(j)
                        ' MenuItem returns a packet whose action string becomes the button's Tag,
                        ' so a click raises that action.
                        x = MenuItem(sFirst)
                        .Text = x.Value("Label", Nothing)
                        .Image = GetBrandingImage(x.Value("Picture", Nothing))
                        .Description = x.Value("Description", Nothing)
                        .Tag = x.Value("Action", Nothing)
                        .Visible = True
                    End With
                    j = j + 1
                    ' Stops at the sixth button. Any further keys in the list are dropped.
                    If j > 6 Then Exit For
                End If
            Next
        End If

        ' With the buttons that have a direct parent of pnlMenu or an alternative panel (myHomePage), locate and size appropriately

        For i = 0 To Math.Min(j - 1, 5)
            ' Loops over slots 0 to j-2 in array terms, i.e. buttons 1 to j-1. When j is 1, button
            ' 1 is still positioned once here but then hidden by the loop below.
            Dim c As ctlButton = MenuButtons(i + 1), xSize As Size, xLocation As Point, bPortrait As Boolean, sgl As Single, sgl1 As Single
            If oPanel Is Nothing Then
                c.Parent = pnlMenu
                c.Size = New System.Drawing.Size(200, 60)
                ' Two columns of 200x60 buttons, 216 apart from x=17, and rows 66 apart from y=12.
                ' Int(i / 2) floors the floating division; for example, i=3 gives column 1 and row
                ' 1, at (233, 78).
                c.Location = New System.Drawing.Point(((i Mod 2) * 216) + 17, (Int(i / 2) * 66) + 12)
                c.BackColor = Color.Transparent
            Else
                bPortrait = (oPanel.Height > oPanel.Width)
                c.Parent = oPanel
                If bPortrait Then
                    ' Buttons arranged vertically, HomePage is coming from MainMenu
                    sgl = ((oPanel.Height + 3) / 6)
                    c.Location = New Point(0, CSng(i * sgl))
                    c.Size = New Size(oPanel.Width, CSng(sgl - 3))
                Else
                    ' Buttons arranged horizontally
                    sgl = ((oPanel.Height - 10) / 2)
                    sgl1 = ((oPanel.Width - 10) / 3)
                    c.Location = New Point(Int(i / 2) * sgl1 + 5, CSng((i Mod 2) * sgl) + 5)
                    c.Size = New Size(sgl1, sgl)
                End If
                ' Semi-transparent white (alpha 96) lets the home page background show through the
                ' buttons.
                c.BackColor = Color.FromArgb(96, 255, 255, 255)
            End If
        Next
        If oPanel Is Nothing Then
            HomePage.Visible = False
        Else
            HomePage.Visible = True
            HomePage.Redraw()
        End If

        ' Hides every slot that was not filled this time, so buttons left over from a longer
        ' previous menu disappear.
        For i = j To 6
            MenuButtons(i).Visible = False
        Next

        ' Shows the menu and hides the about and screensaver panels, so only one of the three is
        ' visible.
        pnlMenu.Visible = True
        pnlAbout.Visible = False
        pnlScreensaver.Visible = False
        Exit Sub
L0:     DealError(Err.Description & " @ modInterface.RenderMenu")
        Resume Next
    End Sub
#End Region

#Region " Banner "
    ''' <summary>
    ''' Sets up the banner from optional MenuItem packets: a back button, then one or two action
    ''' buttons. Each button's Tag takes the packet's action, and a missing packet hides that
    ''' button.
    ''' </summary>
    Public Sub RenderBanner(ByVal sLabel As String, Optional ByVal xBack As dbPacket = Nothing, Optional ByVal xButton1 As dbPacket = Nothing, Optional ByVal xButton2 As dbPacket = Nothing)
        On Error GoTo L0

        pnlScreensaver.Visible = False

        ' Always hides the page counter, so a caller that needs it must show it after this call.
        banCallPanel.Visible = False
        BannerLabel.Text = QT(sLabel, False, "", "")
        If Not xBack Is Nothing Then
            ' The leading "&" makes the first letter the access key. When the label starts with S
            ' in any case, the key moves to the next letter; for example, "Services" becomes
            ' "S&ervices".
            BannerButtonBack.Text = Replace("&" & xBack.Value("Label", Nothing), "&S", "S&", , , CompareMethod.Text)
            BannerButtonBack.Image = GetBrandingImage("Back16")
            BannerButtonBack.Tag = xBack.Value("Action", Nothing)
            BannerButtonBack.Visible = True
        Else
            BannerButtonBack.Visible = False
        End If
        If Not xButton1 Is Nothing Then
            BannerButton1.Text = "&" & xButton1.Value("Label", Nothing)
            BannerButton1.Image = GetBrandingImage(xButton1.Value("Picture", Nothing))
            BannerButton1.Tag = xButton1.Value("Action", Nothing)
            BannerButton1.Visible = True
        Else
            BannerButton1.Visible = False
        End If
        If Not xButton2 Is Nothing Then
            ' With two buttons each is 60 wide, and with one the first widens to 90. The width of
            ' button 1 is thus reset on every call.
            BannerButton1.Width = 60
            BannerButton2.Width = 60
            BannerButton2.Text = "&" & xButton2.Value("Label", Nothing)
            BannerButton2.Image = GetBrandingImage(xButton2.Value("Picture", Nothing))
            BannerButton2.Tag = xButton2.Value("Action", Nothing)
            BannerButton2.Visible = True
        Else
            BannerButton2.Visible = False
            BannerButton1.Width = 90
        End If
        Exit Sub
L0:     DealError(Err.Description & "  @  basInterface.RenderBanner")
        Resume Next
    End Sub
#End Region

#Region " About "
    ''' <summary>
    ''' Fills the about panel for a loading, sending or not-implemented notice. Any other value
    ''' leaves the previous picture and text but still shows the panel.
    ''' </summary>
    Public Sub RenderAbout(ByVal sAbout As String)
        On Error GoTo L0

        Select Case UCase(sAbout)
            Case "LOADING"
                RenderBanner("Loading")
                AboutPic.Image = GetBrandingImage("Info48")
                AboutLabel.Text = QT("Please wait while <1> loads ...", False, gAppDisplayName, "")
            Case "SENDING"
                RenderBanner("Sending")
                AboutPic.Image = GetBrandingImage("Info48")
                AboutLabel.Text = QT("Please wait while the message is sent...", False, "", "")
            Case "NOTIMPLEMENTED"
                RenderBanner("Alert", MenuItem("MainMenu"))
                BannerLabel.Text = QT("Alert", False, "", "")
                AboutPic.Image = GetBrandingImage("Warning48")
                AboutLabel.Text = QT("This feature is not presently implemented", False, "", "")
        End Select
        ' Shows the about panel in place of the menu and screensaver, which is how the
        ' not-implemented fallback in RenderMenu replaces the menu screen.
        pnlAbout.Visible = True
        pnlMenu.Visible = False
        pnlScreensaver.Visible = False
        Exit Sub
L0:     DealError(Err.Description & "  @  basInterface.RenderAbout")
        Resume Next
    End Sub
#End Region

#Region " Menu items "
    ''' <summary>
    ''' Maps a menu key, optionally with an argument in brackets, to a "Menu" packet holding label,
    ''' action, picture and description. The optional parameters act as defaults that most cases
    ''' overwrite.
    ''' </summary>
    Public Function MenuItem(ByVal mnu As String, Optional ByVal sTitle As String = "", Optional ByVal sAction As String = "", Optional ByVal sPicture As String = "", Optional ByVal sDesc As String = "") As dbPacket
        On Error GoTo L0

        Dim sMnu As String, xItem As dbPacket

        ' Extracts the bracketed argument. "Device(Desk)" is cut at ")" to "Device(Desk" and then
        ' taken after "(" to give "Desk"; a key with no brackets gives an empty string.
        sMnu = Mid(mnu, 1, InStr(mnu & ")", ")") - 1)
        sMnu = Mid(sMnu, InStr(sMnu & "(", "(") + 1)

        ' The case key is the text before the first "(", upper-cased, so "device(x)" and
        ' "DEVICE(x)" match the same case.
        Select Case UCase(Mid(mnu, 1, InStr(mnu & "(", "(") - 1))
            Case "MAINMENU"
                sTitle = "Main Menu"
                sAction = "menu(MainMenu)"
                sPicture = "Back16"
            Case "LAYOUT"
                sTitle = ""
                sAction = "SwitchLayout"
                sPicture = "SwitchLayout16"
            Case "CLOSE"
                sTitle = "Close"
                sAction = "form.Cancel"
                sPicture = "Back16"
            Case "BACK"
                ' Only BACK keeps a caller-supplied title. SAVE and the contact cases keep the
                ' caller's action instead.
                If Len(sTitle) = 0 Then sTitle = "Back"
                sAction = "form.Cancel"
                sPicture = "Back16"
            Case "SEND"
                sTitle = "Send"
                sAction = "SendMessage"
                sPicture = "Send16"
            Case "SAVE"
                sTitle = "Save"
                sAction = sAction
                sPicture = "Save16"
            Case "EDITCONTACT", "SHOWCONTACT", "CREATECONTACT"
                sTitle = "Show contact"
                sAction = sAction
                sPicture = "Contact16"
            Case "ACTIVECALL"
                ' Prefers the active call, then the call list when calls exist, and otherwise
                ' falls back to the main menu. m_Device is read without a null check.
                If Len(m_Device.ActiveConnectionId) > 0 Then
                    sTitle = "Call"
                    sAction = "ShowCall(" & m_Device.ActiveConnectionId & ")"
                    sPicture = "Call32"
                ElseIf m_Device.ConnectionsCount > 0 Then
                    sTitle = "Current calls"
                    sAction = "menu(CallList)"
                    sPicture = "Calls32"
                    sDesc = "Show a list of calls in progress"
                Else
                    sTitle = "Main menu"
                    sAction = "menu(MainMenu)"
                    sPicture = "Back16"
                End If
            Case "NEWMESSAGE"
                sTitle = "New"
                sAction = "message()"
                sPicture = "Send16"
            Case "MAKECALL"
                sTitle = "Make Call"
                sAction = "MakeCall"
                sPicture = "MakeCall32"
                sDesc = "Make a new call to another person"
            Case "CONSULT"
                sTitle = "Make consultation call"
                sAction = "MakeCall(Consult)"
                sPicture = "MakeCall32"
                sDesc = "Make a consultation call to another person"
            Case "TRANSFER"
                sTitle = "Transfer call"
                sAction = "MakeCall(Transfer)"
                sPicture = "MakeCall32"
                sDesc = "Transfer the current call to another person"
            Case "CONFERENCE"
                sTitle = "Set up conference call"
                sAction = "MakeCall(Conference)"
                sPicture = "MakeCall32"
                sDesc = "Conference another person into the current call"
            Case "DEFLECT"
                sTitle = "Deflect call"
                sAction = "MakeCall(Deflect)"
                sPicture = "MakeCall32"
                sDesc = "Deflec the current call to another person"
            Case "CALLLIST"
                sTitle = "Current calls"
                sAction = "menu(CallList)"
                sPicture = "Calls32"
                sDesc = "Show a list of calls in progress"
            Case "MESSAGES"
                sTitle = "Messaging"
                sAction = "MESSAGES"
                sPicture = "Chat32"
                sDesc = "View received messages or chat to another person"
            Case "FEATURES"
                sTitle = "Feature control"
                sAction = "menu(Feature)"
                sPicture = "Features32"
                sDesc = "Implement a feature"
            Case "CALLHISTORY"
                sTitle = "Call History"
                sAction = "CallHistory()"
                sPicture = "History32"
                sDesc = "View recent call history"
            Case "CHAT"
                sTitle = "Chat"
                sAction = "message()"
                sPicture = "Message32"
                sDesc = "Chat with another person"
            Case "ADDRESSBOOK"
                sTitle = "Address Book"
                sAction = "Contacts()"
                sPicture = "AB32"
                sDesc = "Search the Address Book for a contact"
            Case "PRESENCE"
                sTitle = "Presence"
                sAction = "Presence()"
                sPicture = "Presence32"
                sDesc = "Show the Presence window"
            Case "SETTINGS", "SETTINGS0", "SETTINGS1"
                sTitle = "Configuration"
                sAction = "Settings"
                sPicture = "Settings32"
                sDesc = "Configure user options"
            Case "SETTINGS2"
                sTitle = "Settings"
                sAction = "menu(Settings2)"
                sPicture = "Settings32"
                sDesc = "Configure user options"
            Case "SETTINGS3"
                sTitle = "Settings"
                sAction = "menu(Settings3)"
                sPicture = "Settings32"
                sDesc = "Configure user options"
            Case "SETSYSTEM"
                sTitle = "System settings"
                sAction = "Settings(System)"
                sPicture = "System32"
                sDesc = "Select the server and mode of operation"
            Case "SETFIRST"
                sTitle = "System settings"
                sAction = "Settings(First)"
                sPicture = "System32"
                sDesc = "Select the server and mode of operation"
            Case "SETSIP"
                sTitle = "System settings"
                sAction = "Settings(SIP)"
                sPicture = "System32"
                sDesc = "Select the server and mode of operation"
            Case "SETTELEPHONY"
                sTitle = "Telephony settings"
                sAction = "Settings(Telephony)"
                sPicture = "MakeCall32"
                sDesc = "Configure your local telephone device"
            Case "SETTELEPHONY1"
                sTitle = "Telephony settings"
                sAction = "Settings(Telephony1)"
                sPicture = "MakeCall32"
                sDesc = "Configure your local telephone device"
            Case "SETSIP2"
                sTitle = "Telephony settings"
                sAction = "Settings(SIP2)"
                sPicture = "MakeCall32"
                sDesc = "Configure your local telephone device"
            Case "SETLIVE"
                sTitle = "Windows Live"
                sAction = "Settings(Live)"
                sPicture = "Live32"
                sDesc = "Administer your Windows Live settings"
            Case "SETPRESENCE"
                sTitle = "Presence configuration"
                sAction = "Settings(Presence)"
                sPicture = "User32"
                sDesc = "Choose how you see other users' status information"
            Case "SETRECORDING"
                sTitle = "Recording settings"
                sAction = "Settings(Recording)"
                sPicture = "Recording32"
                sDesc = "Configure recording integration"
            Case "SETDIALING"
                sTitle = "Dialing settings"
                sAction = "Settings(Dialing)"
                sPicture = "Calls32"
                sDesc = "Configure different methods of dialing"
            Case "SETOUTLOOK"
                sTitle = "Outlook settings"
                sAction = "Settings(Outlook)"
                sPicture = "Outlook32"
                sDesc = "Configure Outlook settings"
            Case "SETSMS"
                sTitle = "SMS settings"
                sAction = "Settings(SMS)"
                sPicture = "SMS32"
                sDesc = "Configure SMS text messaging service"
            Case "SETCRM"
                sTitle = "CRM integration"
                sAction = "Settings(CRM)"
                sPicture = "CRM32"
                sDesc = "CRM integration settings"
            Case "SETPROFILE"
                sTitle = "Interface settings"
                sAction = "Settings(Interface1)"
                sPicture = "Interface32"
                sDesc = "Configure interface settings"
            Case "SETPROFILE3"
                sTitle = "Interface settings"
                sAction = "Settings(Interface3)"
                sPicture = "Interface32"
                sDesc = "Configure interface settings"
            Case "SETMEETING"
                sTitle = "Meeting settings"
                sAction = "Settings(Meeting)"
                sPicture = "Meeting32"
                sDesc = "Configure meeting account"
            Case "SETBUTTONS"
                sTitle = "Customize buttons"
                sAction = "Settings(Buttons)"
                sPicture = "Buttons32"
                sDesc = "Set up buttons and actions"
            Case "SETHOMEPAGE"
                sTitle = "Home page"
                sAction = "Settings(HomePage)"
                sPicture = "Background32"
                sDesc = "Home page configuration"
            Case "SETVERSION"
                sTitle = "Version information"
                sAction = "Settings(Version)"
                sPicture = "Version32"
                sDesc = "Display file version and copyright information"
            Case "SETSHARING"
                sTitle = "File transfer and sharing"
                sAction = "Settings(Sharing)"
                sPicture = "FileTransfer32"
                sDesc = "Configure file transfer and sharing options"
            Case "SETSLIDERS"
                sTitle = "Configure sliders"
                sAction = "Settings(Sliders)"
                sPicture = "Slider32"
                sDesc = "Add, remove and configure slider panels"
            Case "SETABSENCE"
                sTitle = "Out of office"
                sAction = "Settings(Absence)"
                sPicture = "Absence32"
                sDesc = "Select the 'out of office' message and configuration"
            Case "ACTIVEPROFILE", "AVAILABILITY"
                sTitle = "Availability"
                sAction = "menu(Availability)"
                sPicture = "Profile32"
                sDesc = "Change the current profile settings"
            Case "SERVICES"
                sTitle = "Services"
                sAction = "menu(Services)"
                sPicture = "Service32"
                sDesc = "Configure the local telephony services"
            Case "SETADVANCED"
                sTitle = "Advanced"
                sAction = "menu(SetAdvanced)"
                sPicture = "Advanced32"
                sDesc = "Modify the advanced settings"
            Case "DEVICE"
                ' The bracketed argument serves as title, description and action argument, so the
                ' device name is shown untranslated.
                sTitle = sMnu
                sAction = "device(" & sMnu & ")"
                sPicture = "Device32"
                sDesc = sMnu
            Case "DEVICEADD"
                sTitle = "Add device"
                sAction = "menu(AddDevice)"
                sPicture = "NewDevice32"
                sDesc = "Add a local telephony device"
            Case "PROFILEINTERFACE"
                sTitle = "Interface"
                sAction = "menu(SetInterface)"
                sPicture = "Interface32"
                sDesc = "Select the display scheme and other cosmetic details"
            Case "PROFILEEVENTS"
                sTitle = "Events"
                sAction = "menu(SetEvents)"
                sPicture = "Events32"
                sDesc = "Select how to respond to events"
            Case "PROFILESOUNDS"
                sTitle = "Sounds"
                sAction = "menu(SetSounds)"
                sPicture = "Sounds32"
                sDesc = "Choose which sounds to play"
            Case Else
                ' Marks an unknown key. The caller's own title and description are then returned
                ' without translation, with the action and picture as passed.
                mnu = "XXX"
        End Select

        If mnu <> "XXX" Then
            sTitle = QT(sTitle, False, "", "")
            sDesc = QT(sDesc, False, "", "")
        End If

        xItem = New dbPacket("Menu")
        xItem.Value("label", Nothing) = sTitle
        xItem.Value("action", Nothing) = sAction
        ' Spaces are stripped from the picture name before GetBrandingImage looks it up.
        xItem.Value("picture", Nothing) = Replace(sPicture, " ", "")
        xItem.Value("description", Nothing) = sDesc
        Return xItem
L0:     DealError(Err.Description & " @ modInterface.MenuItem")
        Resume Next
    End Function
#End Region

#Region " Screensaver "
    ''' <summary>
    ''' Shows the screensaver over everything: a random picture with today's date on top, while the
    ''' menu and about panels are hidden.
    ''' </summary>
    Public Sub ShowScreensaver()
        On Error GoTo L0

        Dim xPacket As New dbPacket

        pnlScreensaver.Visible = True
        pnlScreensaver.BringToFront()
        savPicture.ImageLocation = ScreensaverFile()
        ' Parenting the label to the picture box lets a transparent label background show the
        ' picture rather than the panel.
        savTransparent.Parent = savPicture
        ' Full weekday, full month name, two-digit day and four-digit year, formatted with the
        ' current culture.
        savTransparent.Text = Format(Now, "dddd, MMMM dd yyyy")

        pnlScreensaver.Visible = True
        pnlMenu.Visible = False
        pnlAbout.Visible = False
        Exit Sub
L0:     DealError(Err.Description & "  @  basInterface.ShowScreensaver")
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns the full path of a random picture, or an empty string when none is found. It looks
    ''' first in the configured directory or the user's Pictures folder, then in the public Pictures
    ''' folder.
    ''' </summary>
    Public Function ScreensaverFile() As String
        On Error GoTo L0

        Dim o As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim i As Integer, s As String = ""

        s = GetSetting("\User\HomePage\Directory", "")
        If Len(s) = 0 Then
            s = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyPictures)
        End If
        ' Top level only, matching png, bmp, jpg and gif files.
        o = My.Computer.FileSystem.GetFiles(s, FileIO.SearchOption.SearchTopLevelOnly, "*.png", "*.bmp", "*.jpg", "*.gif")
        If o.Count = 0 Then
            s = "C:\Users\Public\Pictures"
            o = My.Computer.FileSystem.GetFiles(s, FileIO.SearchOption.SearchTopLevelOnly, "*.png", "*.bmp", "*.jpg", "*.gif")
        End If

        Randomize()

        ' Gives 1 to Count inclusive, and the item index below subtracts 1. For example, with
        ' Count=4 and Rnd=0.9, Int(4.6)=4 selects the last file.
        i = Int(Rnd() * o.Count + 1)

        If o.Count = 0 Then
            Return ""
        Else
            Return o.Item(i - 1)
        End If
        Exit Function
L0:     DealError(Err.Description & "  @  basInterface.ScreensaverFile")
        Resume Next
    End Function
#End Region

    ''' <summary>
    ''' Passes the whole control to the shared UCClientUi.Translate routine.
    ''' </summary>
    Public Sub Translate()
        On Error GoTo L0

        UCClientUi.Translate(Me)
        Exit Sub
L0:     DealError(Err.Description & "  @  CallPage2.Translate")
        Resume Next
    End Sub
End Class
