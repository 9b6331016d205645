' Builds the configuration window when it loads. It sets icons and applies branding to decide
' which panels are visible, fills the selection lists, builds the navigation tree from a page
' list, hosts an external device's configuration control when one is selected, and then loads the
' saved settings. Branding text, the m_Config store and command-line switches such as -beta decide
' which panels and pages appear, so many layout steps depend on the order in which panels are
' shown, hidden and stacked. The list-building block runs only while m_Translated is False, but
' the inactivity, network and navigation setup runs on every call. LoadConfig runs only after all
' lists exist, with m_Loading set around it, and a non-Nothing event argument then starts CRM
' settings rendering and opens help.
Imports UCClient
Imports UCClient.Interfaces
Imports System.Threading


Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    Private Sub frmConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oDevice As dbPacket
        ' Any runtime error in this handler jumps to L0, is reported through DealError with the
        ' handler name attached, and execution then resumes at the statement after the failing
        ' one, so one failing step does not stop the rest of the form setup.
        On Error GoTo L0
        ' On normal entry this jump skips over the error handler block.
        GoTo L1
L0:
        DealError(Err.Description & "  @  frmConfig.Load")
        Resume Next
L1:
        ' showing up small as bitmap on low resolution
        Dim bDebug As Boolean = IsTrue(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\UC", "PbxPlus", ""))

        ' GetHicon creates an unmanaged icon handle that Icon.FromHandle does not take ownership
        ' of. Cloning the icon gives the form its own copy, so the handle can be released with
        ' DestroyIcon right after without affecting the form's icon.
        Dim oPic As Bitmap = Resources.GetPicture("Settings32")
        If oPic IsNot Nothing Then
            Dim hIcon As IntPtr = oPic.GetHicon
            Using oIcon As Icon = Icon.FromHandle(hIcon)
                Me.Icon = CType(oIcon.Clone, Icon)
            End Using
            Win32.DestroyIcon(hIcon)
        End If

        Me.picCalendar.Image = Resources.GetPicture("Calendar24")
        Me.picInactivity.Image = Resources.GetPicture("Inactivity24")
        Me.picLocked.Image = Resources.GetPicture("Locked24")
        Me.picMeeting.Image = Resources.GetPicture("Meeting24")
        Me.btnSave.Image = Resources.GetPicture("Save16")
        Me.btnCancel.Image = Resources.GetPicture("Backconn16")
        ' When branding hides skins, the preview panel moves up into the space the skin panel
        ' leaves.
        If IsTrue(libBranding.GetBrandingInteger("HideSkins")) Then
            Me.pnlSkin.Visible = False
            Me.pnlPreview.Top = pnlSkin.Top + 12
        End If

        ' m_DevMode is the first part of the device paths in m_Config that are read later. The
        ' stored value wins, and the branding DeviceUser flag only chooses the default between
        ' USER and MACHINE.
        m_DevMode = CStr(m_Config.Value("Machine\DeviceMode", IIf(IsTrue(libBranding.GetBrandingInteger("DeviceUser")), "USER", "MACHINE")))

        ' For this partner id the email panel is shown, the login panel is placed under it, and
        ' the container grows to the login panel's bottom edge.
        If UCase(libBranding.GetBrandingText("PartnerId")) = "4COM" Then
            Me.pnlEmailDdi.Visible = True
            Me.pnlLogin.Top = pnlEmailDdi.Bottom
            Me.pnlDevUC.Height = pnlLogin.Bottom
        End If
        m_Brandnumber = libBranding.GetBrandingInteger("BrandingVersion")

        Dim oItem As dbPacket
        Dim sMeeting, sLocked As String
        Dim sState As String

        ' Everything in this block runs only while m_Translated is False, and the flag is set
        ' inside the block. A second call to this handler therefore does not translate the form
        ' again or add these list items a second time.
        If Not m_Translated Then
            Translate(Me)
            If Len(m_Caption) > 0 Then
                Me.Text = m_Caption
            ElseIf Len(gAppDisplayName) > 0 Then
                ' A separator is chosen from the display name's last character. For example,
                ' "App+" gives "App+ Configuration" and "App" gives "App - Configuration" (before
                ' translation).
                Me.Text = gAppDisplayName & IIf(Microsoft.VisualBasic.Right(gAppDisplayName, 1) = "+", " ", " - ") & QT("Configuration")
            End If


            Column1.HeaderText = QT("Application") + "/" + QT("Domain")
            Column8.HeaderText = QT("Form") + "/" + QT("Page")
            ' QT puts its third argument in place of the <1> placeholder, here the application's
            ' display name.
            Label108.Text = QT("<1> can perform a series of actions when the availability state changes. Configure the actions in the grid below.", , gAppDisplayName)
            DataGridViewTextBoxColumn14.HeaderText = QT("Application") + "/" + QT("Domain")
            DataGridViewTextBoxColumn15.HeaderText = QT("Form") + "/" + QT("Page")

            btnDialHelper.Text = " " + QT("Dialing &handlers", True) + "..."
            ' The branding default is "1", so the dialing-handlers button replaces the TAPI and
            ' web-link checkboxes unless branding turns it off.
            If IsTrue(libBranding.GetBrandingText("DialingHelpers", "1")) Then
                btnDialHelper.Visible = True
                setDialTapi.Visible = False
                setDialWebLink.Visible = False
            End If

            m_Translated = True

            ' The Tag holds the privacy URL, and the link is only visible when that text is not
            ' empty.
            PrivacyUrl.Tag = libBranding.GetBrandingText("PrivacyUrl")
            PrivacyUrl.Visible = Len(PrivacyUrl.Tag) > 0

            ' Add echo cancellation value
            oItem = New dbPacket("Device")
            oItem.ToStringName = "Name"
            oItem.Value("Id") = "0"
            oItem.Value("Name") = QT("None")
            ' Each echo item stores its numeric setting in Id and shows the level with that value
            ' in Name, for example Id "250" with Name "Medium (250)".
            cmbEcho.Items.Add(oItem)
            ' Add echo cancellation value
            oItem = New dbPacket("Device")
            oItem.ToStringName = "Name"
            oItem.Value("Id") = "125"
            oItem.Value("Name") = QT("Low") + " (125)"
            cmbEcho.Items.Add(oItem)
            ' Add echo cancellation value
            oItem = New dbPacket("Device")
            oItem.ToStringName = "Name"
            oItem.Value("Id") = "250"
            oItem.Value("Name") = QT("Medium") + " (250)"
            cmbEcho.Items.Add(oItem)
            ' Add echo cancellation value
            oItem = New dbPacket("Device")
            oItem.ToStringName = "Name"
            oItem.Value("Id") = "500"
            oItem.Value("Name") = QT("High") + " (500)"
            cmbEcho.Items.Add(oItem)

            ' Automatic gain control levels follow the same pattern as echo, with values 0, 15, 30
            ' and 45.
            oItem = New dbPacket("Device")
            oItem.ToStringName = "Name"
            oItem.Value("Id") = "0"
            oItem.Value("Name") = QT("None")
            cmbAGC.Items.Add(oItem)
            oItem = New dbPacket("Device")
            oItem.ToStringName = "Name"
            oItem.Value("Id") = "15"
            oItem.Value("Name") = QT("Low") + " (15)"
            cmbAGC.Items.Add(oItem)
            oItem = New dbPacket("Device")
            oItem.ToStringName = "Name"
            oItem.Value("Id") = "30"
            oItem.Value("Name") = QT("Medium") + " (30)"
            cmbAGC.Items.Add(oItem)
            oItem = New dbPacket("Device")
            oItem.ToStringName = "Name"
            oItem.Value("Id") = "45"
            oItem.Value("Name") = QT("High") + " (45)"
            cmbAGC.Items.Add(oItem)

            ' Noise reduction stores the level index 0 to 3 as Id, and the name shows only the
            ' level.
            oItem = New dbPacket("Device")
            oItem.ToStringName = "Name"
            oItem.Value("Id") = "0"
            oItem.Value("Name") = QT("None")
            cmbNR.Items.Add(oItem)
            oItem = New dbPacket("Device")
            oItem.ToStringName = "Name"
            oItem.Value("Id") = "1"
            oItem.Value("Name") = QT("Low")
            cmbNR.Items.Add(oItem)
            oItem = New dbPacket("Device")
            oItem.ToStringName = "Name"
            oItem.Value("Id") = "2"
            oItem.Value("Name") = QT("Medium")
            cmbNR.Items.Add(oItem)
            oItem = New dbPacket("Device")
            oItem.ToStringName = "Name"
            oItem.Value("Id") = "3"
            oItem.Value("Name") = QT("High")
            cmbNR.Items.Add(oItem)

            ' Setup soft hotkey (config of softphone plugin)
            Dim oPacket As dbPacket
            ' One shared "(None)" packet is added as the first entry of all four hotkey lists.
            oPacket = New dbPacket("Item", "Id=")
            oPacket.Value("Name") = Trim(QT("(None)"))
            oPacket.ToStringName = "Name"
            setHotKeyDial.Items.Add(oPacket)
            setHotKeyAnswer.Items.Add(oPacket)
            setHotKeyHangup.Items.Add(oPacket)
            setHotKeyHold.Items.Add(oPacket)

            Dim sPreKey As String
            ' The modifier list starts with an empty entry, so the loop covers plain F-keys and
            ' then Ctrl, Shift and Alt, each with F1 to F12, which makes 48 packets.
            For Each sPreKey In ",Ctrl,Shift,Alt".Split(",")
                For i As Int32 = 1 To 12
                    ' The Id prefix is the first letter of the modifier, or a space when there is
                    ' none, followed by the key number. For example, Ctrl with F5 gives "C5" and
                    ' Alt with F12 gives "A12".
                    oPacket = New dbPacket("Item", "Id=" & Microsoft.VisualBasic.Left(sPreKey & " ", 1) & i)
                    oPacket.Value("Name") = Trim(QT(sPreKey) & " F" & i)
                    oPacket.ToStringName = "Name"

                    ' The dial list only takes plain and Ctrl keys, so it ends with 25 entries
                    ' including (None), while the answer, hangup and hold lists get all 49.
                    If sPreKey <> "Shift" And sPreKey <> "Alt" Then setHotKeyDial.Items.Add(oPacket)
                    setHotKeyAnswer.Items.Add(oPacket)
                    setHotKeyHangup.Items.Add(oPacket)
                    setHotKeyHold.Items.Add(oPacket)
                Next
            Next

            Dim sAction As String
            For Each sAction In "No action,Show Phone window,Show Presence,Show contact,Show conversation window".Split(",")
                oItem = New dbPacket
                ' The Id is the English action with its spaces removed and is set before any
                ' renaming below. So when the Integrator build renames "Show Phone window" to
                ' "Show Main Window", the Id stays "ShowPhonewindow" and only the shown name
                ' changes.
                oItem.Value("Id") = Replace(sAction, " ", "")
                oItem.ToStringName = "Name"
                ' Which actions appear depends on the assembly name: Communicator drops the phone
                ' window, Integrator drops presence, and only Integrator keeps the conversation
                ' window entry.
                If sAction = "Show Phone window" And My.Application.Info.AssemblyName = "Communicator" Then
                    Continue For
                ElseIf sAction = "Show Presence" And My.Application.Info.AssemblyName = "Integrator" Then
                    Continue For
                ElseIf sAction = "Show Phone window" And My.Application.Info.AssemblyName = "Integrator" Then
                    sAction = "Show Main Window"
                End If
                If sAction = "Show conversation window" And My.Application.Info.AssemblyName <> "Integrator" Then Continue For
                oItem.Value("Name") = QT(sAction)
                setRingingAction.Items.Add(oItem)
                setAnswerAction.Items.Add(oItem)
                setOutboundAction.Items.Add(oItem)
            Next

            Dim sType As String
            For Each sType In "Application only,Always".Split(",")
                oItem = New dbPacket
                oItem.Value("Name") = QT(sType)
                oItem.Value("Id") = Replace(sType, " ", "")
                oItem.ToStringName = "Name"
                setKbActive.Items.Add(oItem)
            Next
            For Each sType In "Normal,Reversed".Split(",")
                oItem = New dbPacket
                oItem.Value("Name") = QT(sType)
                oItem.Value("Id") = sType
                oItem.ToStringName = "Name"
                setKbLayout.Items.Add(oItem)
            Next

            ' The "No change" entry has an empty Id and heads both the meeting-state and
            ' locked-state lists.
            oItem = New dbPacket
            oItem.Value("Name") = QT("No change")
            oItem.Value("Id") = ""
            oItem.ToStringName = "Name"
            setMeetingState.Items.Add(oItem)
            setLockedState.Items.Add(oItem)

            ' The locked-state list comes from branding, falls back to the device's LockedStates
            ' property, and then to a fixed list of four states.
            sLocked = libBranding.GetBrandingText("LockedStates", CStr(gDevice.GetProperty("LockedStates")))
            If Len(sLocked) = 0 Then sLocked = "Away,Break,Unavailable,Idle"

            For Each sMeeting In sLocked.Split(",")
                oItem = New dbPacket
                ' The Id keeps the upper-cased state key. The name is looked up separately, which
                ' replaces sMeeting with the device's display text.
                oItem.Value("Id") = UCase(sMeeting)
                sMeeting = CStr(gDevice.GetProperty("AvailabilityText:" & sMeeting))
                ' When the device text is entirely upper case, the shown name comes instead from
                ' branding "Availability-<text>", falling back to the database text for that
                ' value.
                If sMeeting = UCase(sMeeting) Then sMeeting = libBranding.GetBrandingText("Availability-" & sMeeting, UCDatabase.GetText("Availability", sMeeting))
                oItem.Value("Name") = QT(sMeeting)
                oItem.ToStringName = "Name"
                setMeetingState.Items.Add(oItem)
                setLockedState.Items.Add(oItem)
            Next

            Dim nSide As Int32
            ' Availability
            For Each sState In (libBranding.GetBrandingText("AvailabilityStates", "Available,Busy,Away,Break,Unavailable,Holiday") & ",Webinar,Traveling,Idle,Notworktime").Split(",")
                ' Remove Traveling from Gigaset
                If sState = "Traveling" AndAlso libBranding.GetBrandingText("PartnerId") = "GIGASET" Then
                    Continue For
                End If
                ' Each row gets the icon named "Availability<state>16", the translated display
                ' name and four empty action cells. The row's Tag keeps the untranslated state key
                ' so each row can be matched back to its state. The states are the branding list
                ' followed by four fixed extras, with Traveling skipped for one partner.
                nSide = grdAvailability.Rows.Add(Resources.GetPicture("Availability" & sState & "16"), QT(libBranding.GetBrandingText("Availability-" & sState, UCDatabase.GetText("Availability", sState))), "", "", "", "")
                Me.grdAvailability.Rows(nSide).Tag = sState
            Next


            Dim sClientLicense As String
            ' Operators and regular clients read different branding license lists with different
            ' defaults.
            If IsTrue(m_Config.Value("Operator")) Then
                sClientLicense = libBranding.GetBrandingText("OperatorLicenses", "OPERATOR")
            Else
                sClientLicense = libBranding.GetBrandingText("ClientLicenses", "CLIENT,CRM")
            End If

            ' An empty license list hides the mode selector altogether.
            If Len(sClientLicense) = 0 Then
                lMode.Visible = False
                cmbMode.Visible = False
            Else
                lMode.Visible = True
                cmbMode.Visible = True
                cmbMode.Items.Clear()

                For Each sMeeting In (sClientLicense.Split(","))
                    oItem = New dbPacket("Item")
                    oItem.Value("Id") = sMeeting
                    oItem.ToStringName = "Name"
                    ' Decode license name
                    sLocked = libBranding.GetBrandingText("License-" & sMeeting, sMeeting)
                    If bDebug Then sLocked = libBranding.GetBrandingText("LicensePlus-" & sMeeting, sLocked)

                    If UCase(sLocked) = "CLIENT" Then sLocked = "Standard"
                    oItem.Value("Name") = sLocked
                    cmbMode.Items.Add(oItem)
                Next
            End If


            ' A value of "*" allows every dictionary file. Any other value works as a
            ' case-insensitive substring filter on file names.
            Dim sLanguage As String = libBranding.GetBrandingText("Languages", "*")

            cmbLanguage.Items.Clear()

            ' Add all languages
            oItem = New dbPacket("Language", "Id=,Name=" + QT("(Auto detect)"))
            oItem.ToStringName = "Name"
            cmbLanguage.Items.Add(oItem)
            ' Each .dct file in the application folder becomes a language. Its file name minus the
            ' last four characters (the extension) is both the Id and the key for the display
            ' name, so "German.dct" gives Id "German".
            For Each sState In My.Computer.FileSystem.GetFiles(My.Application.Info.DirectoryPath, FileIO.SearchOption.SearchTopLevelOnly, "*.dct")
                sState = FileEnd(sState)
                sState = Microsoft.VisualBasic.Left(sState, Len(sState) - 4)
                ' Splicecom is very hard coded. no translation 
                If UCase(sState) = "SPLICECOM" Then Continue For

                If sLanguage <> "*" And InStr(sLanguage, sState, CompareMethod.Text) = 0 Then Continue For
                oItem = New dbPacket("Language", "Id=" & sState & ",Name=" & UCDatabase.GetText("Language", sState))
                oItem.ToStringName = "Name"

                cmbLanguage.Items.Add(oItem)
            Next
            ' A language fixed by branding hides the selector and selects the first entry, which
            ' is "(Auto detect)".
            If Len(libBranding.GetBrandingText("Language")) > 0 Then
                lcmbLanguage.Visible = False
                cmbLanguage.Visible = False
                cmbLanguage.SelectedIndex = 0
            End If

            cmbBranding.Items.Clear()

            ' The skin list always offers the branded default (Id BRANDED) and no skin (Id NONE)
            ' as its first two entries.
            oItem = New dbPacket("Branding", "Id=BRANDED,Name=" & QT("(Default skin)"))
            oItem.ToStringName = "Name"
            cmbBranding.Items.Add(oItem)


            oItem = New dbPacket("Branding", "Id=NONE,Name=" & QT("No skin"))
            oItem.ToStringName = "Name"
            cmbBranding.Items.Add(oItem)
        End If


        ' Inactivity items are outside the m_Translated block. Id is the timeout in minutes, with
        ' 0 meaning disabled.
        oItem = New dbPacket
        oItem.Value("Name") = QT("Disabled")
        oItem.Value("Id") = 0
        oItem.ToStringName = "Name"
        setInactivityTime.Items.Add(oItem)

        oItem = New dbPacket
        oItem.Value("Name") = QT("<1> minutes", , 5)
        oItem.Value("Id") = 5
        oItem.ToStringName = "Name"
        setInactivityTime.Items.Add(oItem)

        oItem = New dbPacket
        oItem.Value("Name") = QT("<1> minutes", , 10)
        oItem.Value("Id") = 10
        oItem.ToStringName = "Name"
        setInactivityTime.Items.Add(oItem)

        oItem = New dbPacket
        oItem.Value("Name") = QT("<1> minutes", , 15)
        oItem.Value("Id") = 15
        oItem.ToStringName = "Name"
        setInactivityTime.Items.Add(oItem)

        oItem = New dbPacket
        oItem.Value("Name") = QT("<1> minutes", , 30)
        oItem.Value("Id") = 30
        oItem.ToStringName = "Name"
        setInactivityTime.Items.Add(oItem)

        ' The navigation background takes the branding colour and keeps the current colour when
        ' branding has none.
        SplitContainer1.Panel1.BackColor = libBranding.GetBrandingColor("ConfigMainBackgroundColor", SplitContainer1.Panel1.BackColor)

        ' The page panel stays hidden while pages are built and is made visible again once the
        ' layout is done.
        Me.PagePanel.Visible = False

        ' The Notice and EULA buttons appear only when their files exist in the application
        ' folder.
        btnNotice.Visible = UCClient.Common.Exist(My.Application.Info.DirectoryPath & "\Notice.txt")
        btnEula.Visible = UCClient.Common.Exist(My.Application.Info.DirectoryPath & "\Eula.pdf")

        Dim sPages As String
        Dim sSplit As String
        Dim bModeNfon As Boolean

        ' Show available networks
        setNetwork.Items.Clear()
        ' The network list always starts with an "(Auto detect)" entry whose Id is empty.
        oItem = New dbPacket
        oItem.Value("Id") = ""
        oItem.Value("Name") = QT("(Auto detect)")
        oItem.ToStringName = "Name"
        setNetwork.Items.Add(oItem)

        Dim oNic As System.Net.NetworkInformation.NetworkInterface()
        oNic = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
        For Each oInterface As System.Net.NetworkInformation.NetworkInterface In oNic

            If oInterface.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up Then

                For Each oAddr As System.Net.NetworkInformation.UnicastIPAddressInformation In oInterface.GetIPProperties.UnicastAddresses
                    ' Only interfaces that are up are listed, each once, labelled with its first
                    ' IPv4 address. Exit For stops at that address so further addresses do not add
                    ' duplicates.
                    If oAddr.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                        oItem = New dbPacket
                        oItem.Value("Id") = oInterface.Name
                        oItem.Value("Name") = oInterface.Name & " [" & oAddr.Address.ToString & "]"
                        oItem.ToStringName = "Name"
                        setNetwork.Items.Add(oItem)
                        Exit For
                    End If
                Next
            End If
        Next
        Dim oPic2 As Image = libBranding.GetBrandingImage("AboutLogo")
        If oPic2 IsNot Nothing Then
            AboutLogo_NORTL.Image = oPic2
            ' In right-to-left layouts the logo sits 10 pixels from the left. Otherwise it is
            ' right-aligned with a 10-pixel margin inside Panel5.
            AboutLogo_NORTL.Left = IIf(gTranslate.RightToLeft <> Windows.Forms.RightToLeft.No, 10, Panel5.Width - AboutLogo_NORTL.Width - 10)
        End If

        PagePanel.BringToFront()

        ' Sections are separated by ";". Within a section the first comma item is the section
        ' title and the rest are its pages, and "$Integration" or "$Networks" marks a section
        ' filled elsewhere. Branding CRMCONFIG can replace the whole string.
        sPages = "General,Telephony,Audio,Interface,Dialing options;Events,Call events;Integration,$Integration;About,Versions,Log"
        sPages = libBranding.GetBrandingText("CRMCONFIG", sPages)
        ' No mobility for operators. operators have a special login (and remove mobility)
        If IsTrue(m_Config.Value("Operator")) Then
            sPages = Replace(sPages, ",Mobility", "")
        End If
        setSoftphone.Visible = False
        ' The -beta switch adds extra pages only where the string contains the anchors ",Call
        ' events", ",Dialing options;" or ",Telephony,". A branded page string without those
        ' anchors is left unchanged, and pages already present are not added twice.
        If InStr(Command(), "-beta", CompareMethod.Text) <> 0 Then
            m_Beta = True
            ' Adding Recording spot to main tree
            If InStr(sPages, "Recording integration", CompareMethod.Text) = 0 Then
                sPages = Replace(sPages, ",Call events", ",Call events,Recording integration", , , CompareMethod.Text)
            End If
            ' Add Activities to main tree
            If InStr(sPages, "Activities", CompareMethod.Text) = 0 Then
                sPages = Replace(sPages, ",Call events", ",Activities,Call events", , , CompareMethod.Text)
            End If
            ' Add Availability to main tree
            If InStr(sPages, "Availability", CompareMethod.Text) = 0 Then
                sPages = Replace(sPages, ",Call events", ",Availability,Call events", , , CompareMethod.Text)
            End If
            ' Add Social Networking to main tree
            If InStr(sPages, "Social Networking", CompareMethod.Text) = 0 Then
                sPages = Replace(sPages, ",Dialing options;", ",Dialing options,Social Networking;", , , CompareMethod.Text)
            End If

            If InStr(sPages, "Mobility", CompareMethod.Text) = 0 Then
                sPages = Replace(sPages, ",Telephony,", ",Telephony,Mobility,", , , CompareMethod.Text)
            End If

            Me.setSoftphone.Visible = True
        End If


        ' Both softphone checkboxes are shown when branding Softphone says so. Without that
        ' branding value, they depend on sip32.dll being found.
        Me.mobSoftphone.Visible = IsTrue(libBranding.GetBrandingText("Softphone", IIf(Exist("sip32.dll"), "1", "0")))

        Me.setSoftphone.Visible = IsTrue(libBranding.GetBrandingText("Softphone", IIf(Exist("sip32.dll"), "1", "0")))

        ' m_Mobility is derived after the operator removal and beta insertions, so it reflects the
        ' final page list.
        m_Mobility = (InStr(sPages, "Mobility", CompareMethod.Text) > 0)

        LstCodecs.Items.AddRange({"PCMA", "PCMU", "GSM", "G722"})

        Me.NavPanel.Controls.Clear()

        For Each sPage As String In sPages.Split(";")
            sSplit = sPage
            If Len(sSplit) = 0 Then Continue For
            ' Find sections
            sLocked = Mid(sSplit, InStr(sSplit & ",", ",") + 1)
            sSplit = Mid(sSplit, 1, InStr(sSplit & ",", ",") - 1)
            Dim oSection As New ctlSection
            oSection.Dock = DockStyle.Top
            oSection.RightToLeft = gTranslate.RightToLeft
            ' The first section built is remembered as m_GeneralSection.
            If m_GeneralSection Is Nothing Then m_GeneralSection = oSection
            oSection.BackColor = NavPanel.BackColor
            oSection.Text = QT(sSplit)
            ' Section icons are looked up by title plus "24", for example "About24".
            oSection.Pic.Image = Resources.GetPicture(sSplit & "24")
            If sLocked = "$Integration" Then
                m_secCrm = oSection
                m_secCrm.m_Translate = False
                oSection.PictureName = "Integration24"
            ElseIf sLocked = "$Networks" Then
                m_secNet = oSection
                oSection.PictureName = "Network24"
            Else
                ' Add sections
                For Each sPage2 As String In sLocked.Split(",")
                    ' A page named Telephony1 is added under the Telephony label. Every other page
                    ' uses its own name for both arguments.
                    oSection.Add(sPage2, IIf(sPage2 = "Telephony1", "Telephony", sPage2))
                Next
                oSection.RedrawSize()
            End If
            NavPanel.Controls.Add(oSection)
            ' Sections dock to the top. Bringing each new one to the front makes it dock after the
            ' earlier ones, so sections appear top to bottom in string order.
            oSection.BringToFront()
        Next

        ' A VERSIONUPGRADE command opens the Versions page directly. Otherwise the first
        ' navigation item is selected.
        If UCase(m_Config.Value("Command")) = "VERSIONUPGRADE" Then
            ItemClick("VERSIONS", Nothing)
        Else
            Me.ItemClick(CStr(ctlItem.FirstItem.Tag), ctlItem.FirstItem)
        End If

        ' The availability options panel reaches down to the handset panel only when both
        ' conditions hold. Otherwise it ends at the busylight panel, and the second availability
        ' panel fills the rest of the page below it with a 10-pixel margin.
        If IsTrue(libBranding.GetBrandingInteger("PbxAvailability", "0")) And bModeNfon Then
            pnlAvailOptions.Height = pnlHandset.Bottom - pnlAvailOptions.Top
        Else
            pnlAvailOptions.Height = pnlBusylight.Bottom - pnlAvailOptions.Top
        End If
        pnlAvailability2.Top = pnlAvailOptions.Bottom + 20
        pnlAvailability2.Height = pnlAvailability.Height - pnlAvailability2.Top - 10

        PagePanel.Visible = True

        setDialTapi.Text = QT("&TAPI dialing", True) + " " & QT("(requires restart)")

        If UCase(libBranding.GetBrandingText("PartnerId", "x")) = "M6" Then
            Me.setDialTapi.Visible = False
        End If

        Me.btnSupport.Visible = Len(libBranding.GetBrandingText("RemoteSupport")) > 0

        Dim sClass As String

        ' DEVUC uses the built-in login panel. Any other type loads an external device assembly
        ' and hosts its configuration control instead.
        If UCase(m_DevType) = "DEVUC" Then
            pnlDevUC.Visible = True
            pnldevOther.Visible = False
            pnlUserMode.Top = pnlLogin.Bottom + 5
        Else
            ' Show external device


            oDevice = m_Config.SubPacket(m_DevMode & "\Devices\MainDevice", True)
            ' Every external type except DEVNFON counts as first party, which changes the operator
            ' and availability layout below.
            m_FirstParty = (UCase(m_DevType) <> "DEVNFON")

            pnlDevUC.Visible = False
            pnldevOther.Visible = True

            If InStr(Command(), "-devicesource", CompareMethod.Text) <> 0 Then
                ' With -devicesource the assembly is taken from a build folder named from the type
                ' minus its first three characters, for example DEVSIP gives SIP. Otherwise it is
                ' loaded from the application folder as "<type>.dll".
                sClass = String.Concat("c:\source\suite.25\devices\", Mid$(m_DevType, 4), "\bin\", m_DevType, ".dll")
            Else
                sClass = String.Concat(My.Application.Info.DirectoryPath, "\", m_DevType, ".dll")
            End If
            ' The device is created from type "<devtype>.device" in that assembly. Translation and
            ' branding are passed in before its control is requested.
            m_Device = CType(Common.CreateNetObjectFrom(sClass, m_DevType & ".device"), IDevice)
            If m_Device IsNot Nothing Then
                m_Device.SetProperty("Translation", gTranslate)
                m_Device.SetProperty("Branding", libBranding.Branding)
                m_Device.SetProperty("Branding2", libBranding.Branding2)
            End If

            If m_Device IsNot Nothing Then
                ' The device's own configuration control is placed in pnldevOther and given the
                ' MainDevice packet from m_Config, with the operator flag, the device and the
                ' branding equipment added first. The panel then takes the control's height, and
                ' the user-mode panel moves under it.
                m_DevControl = m_Device.GetProperty("ConfigurationControl")
                oDevice.Value("Operator") = m_Config.Value("Operator")
                oDevice.Value("ShortName") = m_Device
                oDevice.Value("Equipment") = libBranding.GetBrandingText("Equipment")
                m_DevControl.m_Device = m_Device
                pnldevOther.Controls.Clear()
                m_DevControl.width = pnldevOther.Width
                m_DevControl.Parent = pnldevOther
                m_DevControl.Dock = DockStyle.Top
                m_DevControl.anchor = 13
                m_DevControl.SetValues(oDevice)
                pnldevOther.Height = m_DevControl.Height
                pnlUserMode.Top = pnldevOther.Bottom + 5

                m_DevControl.Visible = True
                ' Otherwise the exchange\#1\device button will be hidden...
                If InStr(libBranding.GetBrandingText("CrmConfig", "Interface"), "Interface", CompareMethod.Binary) = 0 Then
                    pnlLicense.Parent = Me.pnlTelephony
                    pnlLicense.Top = pnldevOther.Bottom
                End If
                If m_FirstParty Then
                    ' Basic operator mode
                    pnlOperator.Top = pnlUserMode.Top
                    pnlOperator.Height = 103
                    setRingingExts.Enabled = False
                End If
            End If

            ' Adjust height of events page
            pnlEventsMessage.Visible = False
            ' The message events panel is hidden, so the call events panel moves up into its place
            ' and the remaining events panel fills the space below it.
            pnlEventsCall.Top = pnlEventsMessage.Top
            pnlEvents2.Top = pnlEventsCall.Bottom
            pnlEvents2.Height = pnlEvents.Height - pnlEvents2.Top - 10
            setCalendarSubject.Visible = False
            pnlOfficePresence.Visible = False

            If m_FirstParty Then
                If InStr(libBranding.GetBrandingText("Equipment"), "Broadsoft", CompareMethod.Text) > 0 Then
                    pnlCommPilot.Visible = True
                    ' Also activate meetings for broadsoft
                    lsetMeetingState.Visible = True
                    setMeetingState.Visible = True
                    setMeetingDetect.Visible = False
                End If

                ' When the pages include Activities but not Availability, the availability options
                ' move into the triggers panel. Otherwise the triggers part of the availability
                ' page is hidden.
                If InStr(sPages, "Activities", CompareMethod.Binary) > 0 And InStr(sPages, "Availability", CompareMethod.Binary) = 0 Then
                    pnlAvailOptions.Location = pnlOfficePresence.Location
                    pnlAvailOptions.Parent = Me.pnlTriggers2
                    pnlAvailOptions.Dock = DockStyle.Top
                    pnlAvailOptions.SendToBack()
                Else
                    ' Hide triggers panel on first party devices
                    pnlAvailability2.Visible = False
                End If

            ElseIf UCase(m_DevType) = "DEVNFON" Then

                ' For DEVNFON the calendar panel is docked into the availability options panel,
                ' and those options end at the busylight panel.
                pnlCalendar.Parent = pnlAvailOptions
                pnlCalendar.Dock = DockStyle.Top
                pnlCalendar.SendToBack()

                pnlAvailOptions.Height = pnlBusylight.Bottom - pnlAvailOptions.Top

            End If


            setPreviewMsg.Visible = False
        End If


        ' Move preview bar
        Select Case UCase(libBranding.GetBrandingText("PartnerId"))
            Case "4COM"
                pnlLync.Parent = pnlInterface
                pnlLync.Dock = DockStyle.None
                pnlLync.Top = pnlPreview.Bottom
                pnlLync.Left = 10
                pnlInterface2.Top = pnlLync.Bottom
            Case "LG", "NFON", "SOLVIMEX", "BRITANNIC", "XARIOS", "BT"
                ' For these partners the second availability panel is visible only with the -beta
                ' switch.
                pnlAvailability2.Visible = InStr(Command(), "-beta", CompareMethod.Text) > 0
        End Select
        ' hide hotkeys from interface if needed
        pnlInterface2.Visible = libBranding.GetBrandingInteger("HideHotkeys", 0) = 0

        ' The first interface panel is hidden, and the second moves into its place, unless
        ' branding NewPhone is set and the user is not an operator.
        If IsFalse(libBranding.GetBrandingInteger("NewPhone", 0)) Or IsTrue(m_Config.Value("Operator")) Then
            pnlInterface1.Visible = False
            pnlInterface2.Top = pnlInterface1.Top
        End If

        ' Each feature starts with a default license name. A feature is reassigned to every
        ' license in CLIENTLICENSES whose "<license>-CRM" branding text contains its comma-wrapped
        ' token, and a later license in the list wins. For example, a text ",OSC,SOFTPHONE,"
        ' assigns both social and softphone to that license. Tokens need commas on both sides, so
        ' a first or last token must have its own leading or trailing comma.
        m_SocialLicense = "CRM"
        m_SoftphoneLicense = "CRM"
        m_EventsLicense = "CRM"
        m_MobilityLicense = "CRM"
        m_CitrixLicense = "CLIENT"
        m_RecordingLicense = "CRM"

        sState = libBranding.GetBrandingText("CLIENTLICENSES", "CRM")
        For Each sMeeting In sState.Split(",")
            If InStr(libBranding.GetBrandingText(sMeeting & "-CRM"), ",OSC,", CompareMethod.Text) > 0 Then m_SocialLicense = sMeeting
            If InStr(libBranding.GetBrandingText(sMeeting & "-CRM"), ",SOFTPHONE,", CompareMethod.Text) > 0 Then m_SoftphoneLicense = sMeeting
            If InStr(libBranding.GetBrandingText(sMeeting & "-CRM"), ",RECORDING,", CompareMethod.Text) > 0 Then m_RecordingLicense = sMeeting
            If InStr(libBranding.GetBrandingText(sMeeting & "-CRM"), ",EVENTS,", CompareMethod.Text) > 0 Then m_EventsLicense = sMeeting
            If InStr(libBranding.GetBrandingText(sMeeting & "-CRM"), ",MOBILITY,", CompareMethod.Text) > 0 Then m_MobilityLicense = sMeeting
            If InStr(libBranding.GetBrandingText(sMeeting & "-CRM"), ",CITRIX,", CompareMethod.Text) > 0 Then m_CitrixLicense = sMeeting
        Next
        ' A branding SoftphoneLicense value overrides whatever the scan chose.
        m_SoftphoneLicense = libBranding.GetBrandingText("SoftphoneLicense", m_SoftphoneLicense)

        ' Msgs: check for NEt 3.5
        pnlNet35.Visible = IsFalse(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\NET Framework Setup\NDP\v3.5", "Install", 0) & "")

        ' Reset app selection
        setAppType.Items.Clear()
        ' The app type list holds a single disabled "Please wait..." placeholder until other code
        ' replaces it.
        oItem = New dbPacket("App")
        oItem.Value("Description") = QT("Please wait") + "..."
        oItem.ToStringName = "Description"
        setAppType.Items.Add(oItem)
        setAppType.SelectedIndex = 0
        setAppType.Enabled = False


        ' m_Loading is set only while LoadConfig fills the controls and the connection label is
        ' chosen.
        m_Loading = True
        LoadConfig()

        Label111.Text = QT("Connection:")
        ' The equipment of device #1 under the current device mode picks the connection subtype
        ' label. Any other equipment clears the "Connection:" caption.
        Select Case UCase(m_Config.Value(m_DevMode & "\Devices\#1\Equipment"))
            Case "EQUBROADSOFT"
                lSubversion.Text = "OCI"
            Case "EQUBROADSOFT2"
                lSubversion.Text = "CTI"
            Case "EQUBROADSOFT3"
                lSubversion.Text = "HTTP"
            Case Else
                Label111.Text = ""
        End Select
        m_Loading = False
        SetLyncExperimental.Visible = InStr(Command(), "-beta", CompareMethod.Text) <> 0

        ' For DEVLYNC, branding and preview options are hidden and unchecked, and m_DevMode is
        ' forced to USER. This happens after LoadConfig has already read settings under the
        ' earlier mode.
        If UCase(m_DevType) = "DEVLYNC" Then
            ' Do not allow branding in lync
            lcmbBranding.Visible = False
            cmbBranding.Visible = False
            pnlPreview.Visible = False
            pnlLync.Visible = False
            setPreviewCall.Checked = False
            setLync.Checked = False
            pnlUserMode.Visible = False
            m_DevMode = "USER"
            pnlEvents2.Top = pnlPreview.Top
            pnlEvents2.Height = Me.Height - pnlPreview.Top - 200
        End If

        ' Show audio selection if teams/softphone is enabled or always for regular USBs
        pnlEvents2.Visible = (IsTrue(libBranding.GetBrandingInteger("ShowConfigEvents", "1")))

        ' For types other than DEVSIP and DEVEQUIPMENT, the audio section follows whether either
        ' softphone checkbox ended up checked after LoadConfig.
        If UCase(m_DevType) <> "DEVSIP" And UCase(m_DevType) <> "DEVEQUIPMENT" Then
            ' Hide USB section
            ShowAudio(setSoftphone.Checked Or mobSoftphone.Checked)
        End If

        ' The form is never taller than the screen's working area.
        Me.Height = Math.Min(Me.Height, My.Computer.Screen.WorkingArea.Height)

        ' Calling this handler with a Nothing event argument sets up the form without starting CRM
        ' rendering or opening help.
        If Not e Is Nothing Then
            If gxAddins Is Nothing Then
                ' The selected mode is stored before rendering starts. Without add-ins,
                ' RenderSettingsCrm runs on a new single-threaded-apartment thread. With add-ins,
                ' it is queued onto the form's own thread with gxAddins as its argument.
                If cmbMode.SelectedItem IsNot Nothing Then m_Mode = CStr(cmbMode.SelectedItem.id)
                Dim oThread As New Thread(AddressOf RenderSettingsCrm)
                oThread.SetApartmentState(ApartmentState.STA)
                oThread.Start()
            Else
                BeginInvoke(New Delegate_RenderSettingsCrm(AddressOf RenderSettingsCrm), New Object() {gxAddins})
            End If
            m_HelpForm = ShowHelp(Me)
        End If

    End Sub

End Class
