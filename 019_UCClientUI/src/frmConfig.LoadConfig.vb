' Fills the configuration form's controls from the settings tree m_Config, with values from the
' session user, the directory user gADUser and branding defaults layered on top. LoadConfig works
' through the form one section at a time and reads each key as a backslash path. Device and audio
' keys start with m_DevMode, so they come from the branch that mode names. When a session user
' exists, its values override the stored ones and lock the fields they fill. The routine also
' writes into m_Config in places, such as the default codecs and the button packet fields. Any
' runtime error is passed to DealError and loading continues with the next statement.
Imports UCClient

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    Public Sub LoadConfig()
        Dim xRow As DataGridViewRow
        Dim e1 As dbPacket
        Dim e2 As dbPacket
        Dim e3 As dbPacket
        Dim eDevices As dbPacket
        Dim EOnExit As dbPacket
        Dim EOnEnter As dbPacket
        Dim eButton As dbPacket
        Dim eContacts As dbPacket
        Dim eType As String
        Dim xs As String
        Dim r As dbResult
        Dim b As Boolean
        Dim lNIC As String
        Dim i As Integer
        Dim e As dbPacket

        ' With Resume Next at L0, one failing setting does not stop the load. The error is
        ' reported, the statement after the failing one runs next, and the control it was setting
        ' keeps its previous content.
        On Error GoTo L0

        '********************************************************************************************************************
        ' General
        '--------------------------------------------------------------------------------------------------------------------
        setServer.Text = CStr(m_Config.Value("Machine\Server"))
        ' Demo mode points the client at the local machine. It also disables both the server box
        ' and the detect button, so the user cannot change the server.
        If IsTrue(CStr(xCombinedSettings.Value("Demo"))) Then
            setServer.Text = "localhost"
            setServer.Enabled = False
            setServerDetect.Enabled = False
        End If

        '********************************************************************************************************************
        ' Devices
        '--------------------------------------------------------------------------------------------------------------------
        setDeviceAddress.Text = CStr(m_Config.Value(m_DevMode & "\Devices\MainDevice\Device"))
        setDeviceUser.Text = CStr(m_Config.Value(m_DevMode & "\Devices\MainDevice\Username"))
        ' Passwords are stored encoded and decoded only for display. The Second device password
        ' below is handled the same way.
        setDevicePassword.Text = DecodeText(CStr(m_Config.Value(m_DevMode & "\Devices\MainDevice\Password")))

        ' A device counts as a softphone when its ShortName matches DEVSIP.DEVICE in any letter
        ' case. Any other value, including a missing one, leaves the box unchecked.
        setSoftphone.Checked = (UCase(m_Config.Value(m_DevMode & "\Devices\MainDevice\ShortName")) = "DEVSIP.DEVICE")
        mobSoftphone.Checked = (UCase(m_Config.Value(m_DevMode & "\Devices\Second\ShortName")) = "DEVSIP.DEVICE")

        ' The branding default is "1" only when sip32.dll is found. So without that file, and with
        ' no branding override, both softphone boxes are cleared whatever the config says.
        If IsFalse(libBranding.GetBrandingText("Softphone", IIf(Exist("sip32.dll"), "1", "0"))) Then
            setSoftphone.Checked = False
            mobSoftphone.Checked = False
        End If

        mobDevice.Text = CStr(m_Config.Value(m_DevMode & "\Devices\Second\Device"))
        mobUser.Text = CStr(m_Config.Value(m_DevMode & "\Devices\Second\Username"))
        mobPassword.Text = DecodeText(CStr(m_Config.Value(m_DevMode & "\Devices\Second\Password")))
        mobDevice2.Text = CStr(m_Config.Value(m_DevMode & "\Devices\Third\Device"))

        ' The Disabled key defaults to "1", so a missing key leaves the extra device unchecked.
        ' Only an explicit false value turns it on.
        mobEnable.Checked = IsFalse(CStr(m_Config.Value(m_DevMode & "\Devices\Second\Disabled", "1")))
        mobEnable2.Checked = IsFalse(CStr(m_Config.Value(m_DevMode & "\Devices\Third\Disabled", "1")))
        If (Not gSession Is Nothing) Then
            If (Not gSession.User Is Nothing) Then
                ' Passing -noad on the command line, in any case, skips every session-based device
                ' override below. The stored values then stay editable.
                If InStr(Command(), "-noad", CompareMethod.Text) = 0 Then
                    ' A desk device from the session locks all three device boxes. This happens
                    ' even if SecondDevice or MobileDevice are empty, in which case those boxes
                    ' end up blank and disabled.
                    If Len(gSession.User.Value("DeskDevice")) > 0 Then
                        setDeviceAddress.Text = CStr(gSession.User.Value("DeskDevice"))
                        setDeviceAddress.Enabled = False
                        mobDevice.Enabled = False
                        mobDevice2.Enabled = False
                        mobDevice.Text = CStr(gSession.User.Value("SecondDevice"))
                        mobDevice2.Text = CStr(gSession.User.Value("MobileDevice"))

                    End If
                    ' The order of these checks sets precedence for mobDevice. SoftDevice is
                    ' tested after SecondDevice, so if both are set, mobDevice shows SoftDevice
                    ' and the softphone box stays checked.
                    If Len(gSession.User.Value("SecondDevice")) > 0 Then
                        mobDevice.Text = CStr(gSession.User.Value("SecondDevice"))
                        mobSoftphone.Checked = False
                        mobDevice.Enabled = False
                    End If
                    If Len(gSession.User.Value("SoftDevice")) > 0 Then
                        mobDevice.Text = CStr(gSession.User.Value("SoftDevice"))
                        ' SoftUser and SoftPassword replace the stored credentials only when
                        ' non-empty, and they are decoded just like the config passwords.
                        If Len(gSession.User.Value("SoftUser")) > 0 Then mobUser.Text = DecodeText(CStr(gSession.User.Value("SoftUser")))
                        If Len(gSession.User.Value("SoftPassword")) > 0 Then mobPassword.Text = DecodeText(CStr(gSession.User.Value("SoftPassword")))
                        setSoftphone.Checked = False
                        mobSoftphone.Checked = True
                        mobDevice.Enabled = False
                    End If
                    If Len(gSession.User.Value("MobileDevice")) > 0 Then
                        mobDevice2.Text = CStr(gSession.User.Value("MobileDevice"))
                        mobDevice2.Enabled = False
                    End If
                End If
            End If
        End If
        setRingingExts.Text = CStr(m_Config.Value(m_DevMode & "\Devices\MainDevice\RingingDevices"))

        '********************************************************************************************************************
        ' Personal Settings 
        '--------------------------------------------------------------------------------------------------------------------
        SetComboId(setKbActive, CStr(m_Config.Value("User\Interface\KeyboardActive", "*")))
        SetComboId(setKbLayout, CStr(m_Config.Value("User\Interface\KeyboardLayout", "*")))
        ' When the directory user has no Forename, the ShortName is passed through Proper and used
        ' instead.
        setForename.Text = CStr(gADUser.Value("Forename", Proper(CStr(gADUser.Value("ShortName")), False)))
        setSurname.Text = CStr(gADUser.Value("Surname", ""))
        setEmail.Text = CStr(gADUser.Value("Email"))
        setDdi.Text = CStr(gADUser.Value("DDI"))
        If Not gSession Is Nothing Then
            ' A session user replaces all four personal fields unconditionally. An empty session
            ' value therefore blanks a field that the directory data had filled.
            If Not gSession.User Is Nothing Then
                setForename.Text = CStr(gSession.User.Value("Forename"))
                setSurname.Text = CStr(gSession.User.Value("Surname"))
                setEmail.Text = CStr(gSession.User.Value("Email"))
                setDdi.Text = CStr(gSession.User.Value("Ddi"))
            End If
        End If

        setUserName.Text = CStr(m_Config.Value("User\Username"))
        setUserPassword.Text = CStr(m_Config.Value("User\Password"))
        setSysStartup.Checked = IsTrue(CStr(m_Config.Value("User\AutoStart", "1")))
        SetComboId(cmbLanguage, CStr(m_Config.Value("User\Language")))

        '********************************************************************************************************************
        ' Advanced 
        '--------------------------------------------------------------------------------------------------------------------
        If (cmbMode.Enabled) Then
            If (cmbMode.Items.Count > 0) Then
                ' When no mode is stored, the default is the id of the first combo item. The Count
                ' check above keeps Items.Item(0) from failing on an empty list.
                SetComboId(cmbMode, CStr(m_Config.Value(m_DevMode & "\Mode", cmbMode.Items.Item(0).id)))
            End If
        End If

        ' The stored value picks one of three radio buttons. "NONE" selects mode 3, "SIMPLE"
        ' selects mode 2, and anything else, including a missing key, selects mode 1.
        Select Case m_Config.Value("Machine\UserMode")
            Case "NONE" : setUserMode3.Checked = True
            Case "SIMPLE" : setUserMode2.Checked = True
            Case Else : setUserMode1.Checked = True
        End Select

        ' The device settings above were already read under the earlier m_DevMode. Only the
        ' sections from Audio onward read the MACHINE branch when -DeviceMachine is given.
        If InStr(Command(), "-DeviceMachine", CompareMethod.Text) > 0 Then m_DevMode = "MACHINE"

        Select Case m_DevMode
            Case "USER" : setDeviceMode2.Checked = True
            Case Else : setDeviceMode1.Checked = True
        End Select
        ' A non-zero DeviceUser branding integer forces the user radio button. It does this even
        ' when m_DevMode is MACHINE.
        If IsTrue(CStr(libBranding.GetBrandingInteger("DeviceUser", 0))) Then
            setDeviceMode2.Checked = True
        End If

        '********************************************************************************************************************
        ' Audio 
        '--------------------------------------------------------------------------------------------------------------------
        setMicrophone.Text = CStr(m_Config.Value(m_DevMode & "\Audio\Microphone", ""))
        setSpeaker.Text = CStr(m_Config.Value(m_DevMode & "\Audio\Speaker", ""))
        setRinger.Text = CStr(m_Config.Value(m_DevMode & "\Audio\Ringer", ""))
        setCamera.Text = CStr(m_Config.Value(m_DevMode & "\Audio\Camera", ""))

        ' The defaults 250, 30 and 1 are used only when those audio keys are missing. They must
        ' match item ids in their combos to be selected.
        SetComboId(cmbEcho, CStr(m_Config.Value(m_DevMode & "\Audio\Echo", "250")))
        SetComboId(cmbAGC, CStr(m_Config.Value(m_DevMode & "\Audio\AGC", "30")))
        SetComboId(cmbNR, CStr(m_Config.Value(m_DevMode & "\Audio\NR", "1")))

        lNIC = CStr(m_Config.Value(m_DevMode & "\Audio\NetworkCard", ""))
        SetComboId(setNetwork, lNIC)
        ' The stored card may no longer be in the list. In that case a placeholder item is added
        ' with its id and name both set to the stored value, and it is selected, so the saved
        ' choice still shows and saves back.
        If setNetwork.SelectedItem Is Nothing Then
            e2 = New dbPacket()
            e2.Value("Id") = lNIC
            e2.ToStringName = "Name"
            e2.Value("Name") = lNIC
            setNetwork.Items.Add(e2)
            SetComboId(setNetwork, lNIC)
        End If

        ' The loop runs at most twice. The first pass checks every codec whose Codec<name> key is
        ' true. If none is found, PCMA and PCMU are written as "1" and the list is scanned again.
        ' For example, with no codec keys and a list containing PCMA, PCMU and G729, the second
        ' pass checks the first two. Because b is set before that pass, the loop then exits even
        ' if neither name is in the list.
        b = False
        Do
            For i = 0 To LstCodecs.Items.Count - 1
                If IsTrue(CStr(m_Config.Value(m_DevMode & "\Audio\Codec" & LstCodecs.Items.Item(i)))) Then
                    LstCodecs.SetItemChecked(i, True)
                    b = True
                End If
            Next

            If Not b Then
                b = True
                m_Config.Value(m_DevMode & "\Audio\CodecPCMA") = "1"
                m_Config.Value(m_DevMode & "\Audio\CodecPCMU") = "1"
            Else
                Exit Do
            End If
        Loop

        '********************************************************************************************************************
        ' UI  Settings
        '--------------------------------------------------------------------------------------------------------------------
        SetComboId(cmbBranding, CStr(m_Config.Value("User\Interface\Branding", "*")))
        ' A branding value that matches no item leaves SelectedIndex at -1. Falling back to the
        ' first entry makes sure something is selected.
        If (cmbBranding.SelectedIndex = -1) Then cmbBranding.SelectedIndex = 0

        SetComboId(setRingingAction, CStr(m_Config.Value("User\Interface\RingingAction", "*")))
        SetComboId(setAnswerAction, CStr(m_Config.Value("User\Interface\AnswerAction", "*")))
        SetComboId(setOutboundAction, CStr(m_Config.Value("User\Interface\OutboundAction", "*")))
        setPreviewCall.Checked = IsTrue(CStr(m_Config.Value("User\Interface\Preview", "1")))
        setPreviewMsg.Checked = IsTrue(CStr(m_Config.Value("User\Interface\PreviewMessage", "1")))

        setHomePageAppointments.Checked = IsTrue(CStr(m_Config.Value("User\HomePage\Appointments", "1")))
        setHomePageTasks.Checked = IsTrue(CStr(m_Config.Value("User\HomePage\Tasks", "0")))
        setHomePagePhotos.Text = CStr(m_Config.Value("User\HomePage\Directory", ""))
        setLync.Checked = IsTrue(CStr(m_Config.Value("User\Interface\Lync", "0")))
        SetLyncExperimental.Checked = IsTrue(CStr(m_Config.Value("User\Interface\LyncExperimental", "0")))

        setRingingSound.Text = CStr(m_Config.Value("User\Interface\RingingSound"))
        setWaitingSound.Text = CStr(m_Config.Value("User\Interface\WaitingSound"))
        setMessageSound.Text = CStr(m_Config.Value("User\Interface\MessageSound"))
        setSoundMute.Checked = IsTrue(CStr(m_Config.Value("User\Interface\SoundMute")))

        '********************************************************************************************************************
        ' Availability
        '--------------------------------------------------------------------------------------------------------------------
        setMeetingDetect.Checked = IsTrue(CStr(m_Config.Value("User\Availability\MeetingDetect", "0")))
        setOfficePresence.Checked = IsTrue(CStr(m_Config.Value("User\Availability\OfficePresence", "0")))
        setPbxAvailability.Checked = IsTrue(CStr(m_Config.Value("User\Availability\PbxAvailability", "1")))
        SetComboId(setMeetingState, CStr(m_Config.Value("User\Availability\MeetingState", "")))
        SetComboId(setInactivityTime, CStr(m_Config.Value("User\Availability\InactivityTime", "10")))
        SetComboId(setLockedState, CStr(m_Config.Value("User\Availability\LockedState", "")))

        ' The label shows whether the busy light is attached, based on the bBusyLight flag. Each
        ' fragment goes through QT separately before they are joined with a space.
        lBusyLight.Text = QT("Status:", False, "", "") & " " & QT(CStr(IIf(bBusyLight, "Connected", "Not connected")), False, "", "")

        '********************************************************************************************************************
        ' Calendar
        '--------------------------------------------------------------------------------------------------------------------
        setCalendarAvailability.Checked = IsTrue(CStr(m_Config.Value("User\Availability\CalendarAvailability", libBranding.GetBrandingText("CalendarAvailability", "0"))))
        setCalendarSubject.Checked = IsTrue(libBranding.GetBrandingText("CalendarSubject", CStr(m_Config.Value("User\Availability\CalendarSubject", "0"))))
        ' Branding can hide the whole calendar panel. The default is visible.
        pnlCalendar.Visible = IsTrue(libBranding.GetBrandingText("CalendarAvailability", "1"))


        '********************************************************************************************************************
        ' HotKey
        '--------------------------------------------------------------------------------------------------------------------
        SetComboId(setHotKeyDial, CStr(m_Config.Value("User\HotKey\Dial", "*")))
        SetComboId(setHotKeyAnswer, CStr(m_Config.Value("User\HotKey\Answer", "*")))
        SetComboId(setHotKeyHangup, CStr(m_Config.Value("User\HotKey\Hangup", "*")))
        SetComboId(setHotKeyHold, CStr(m_Config.Value("User\HotKey\Hold", "*")))

        '********************************************************************************************************************
        ' Dialing Options
        '--------------------------------------------------------------------------------------------------------------------
        setDialClipboard.Checked = IsTrue(CStr(m_Config.Value("User\Dialing\ClipboardOn")))
        setDialWebLink.Checked = IsTrue(CStr(m_Config.Value("User\Dialing\InternetOn")))
        setDialApp.Checked = IsTrue(CStr(m_Config.Value("User\Dialing\ApplicationOn")))
        setDialTapi.Checked = IsTrue(CStr(m_Config.Value("User\Dialing\TapiOn")))

        setDialFocus.Checked = IsTrue(CStr(m_Config.Value("User\Dialing\FocusOn")))
        ' The rows are cleared first so that calling this again does not duplicate them. Rows.Add
        ' returns the new row index, which SetDialRow then fills from one textbox packet.
        grdDialing.Rows.Clear()
        For Each e In m_Config.SubPacket("User\Dialing\ApplicationTextboxes").SubPackets
            SetDialRow(grdDialing.Rows.Add(Resources.resBlank), e)
        Next

        ' The rules packet is parked in the button's Tag rather than shown, so other code can get
        ' it from the button later.
        setDialAdvanced.Tag = m_Config.SubPacket("User\Dialing\Rules", True)
        setDialValidMin.Text = CStr(m_Config.Value("User\Dialing\ValidMin"))
        setDialValidMax.Text = CStr(m_Config.Value("User\Dialing\ValidMax"))
        setDialValidStart.Text = CStr(m_Config.Value("User\Dialing\ValidStart"))

        '********************************************************************************************************************
        ' Recording
        '--------------------------------------------------------------------------------------------------------------------
        setRecEnable.Checked = IsTrue(CStr(m_Config.Value("User\Recording\UI")))
        setRecMute.Checked = IsTrue(CStr(m_Config.Value("User\Recording\Mute")))
        setRecResumeDelay.Text = CStr(m_Config.Value("User\Recording\ResumeDelay"))
        ' Recording applications are loaded like the dialing rows. The grid is cleared, then one
        ' blank row is added per packet and filled by SetRecRow.
        grdRecording.Rows.Clear()
        For Each e1 In m_Config.SubPacket("User\Recording\Applications").SubPackets
            SetRecRow(grdRecording.Rows.Add(Resources.resBlank), e1)
        Next

        '********************************************************************************************************************
        ' Events
        '--------------------------------------------------------------------------------------------------------------------
        grdEvents.Rows.Clear()
        For Each e2 In m_Config.SubPacket("User\Events\Applications").SubPackets
            SetEventRow(grdEvents.Rows.Add(Resources.resBlank), e2)
        Next
        ' Custom buttons share the events grid with the event applications above. Buttons of type
        ' "(NONE)", in any case, are skipped. Each remaining packet gets Id, Category and Text set
        ' so that SetEventRow can show it like an event entry.
        For Each eButton In m_Config.SubPacket("User\Buttons").SubPackets
            eType = UCase(CStr(eButton.Value("Type")))
            If (eType <> "(NONE)") Then
                eButton.Value("Id") = "Button"
                eButton.Value("Category") = "Custom"
                eButton.Value("Text") = eButton.Value("Label")

                xs = CStr(UCase(eButton.Value("Action")))
                ' An action starting with "Run " names a program. For example, "Run
                ' application(notepad.exe)" becomes Application notepad.exe. Any other action runs
                ' through PhoneHelper.exe with every ")" removed from the action text, so
                ' "Dial(123)" becomes the parameters "Dial(123".
                If Mid(xs, 1, 4) = "RUN " Then
                    eButton.Value("Application") = Replace(Replace(CStr(eButton.Value("Action")), "Run application(", "", 1, -1, CompareMethod.Text), ")", "")
                Else
                    eButton.Value("Application") = "PhoneHelper.exe"
                    eButton.Value("Parameters") = Replace(CStr(eButton.Value("Action")), ")", "")
                End If
                SetEventRow(grdEvents.Rows.Add(Resources.resBlank), eButton)
            End If
        Next

        '********************************************************************************************************************
        ' Social
        '--------------------------------------------------------------------------------------------------------------------
        For Each eContacts In m_Config.SubPacket(m_DevMode & "\Devices").SubPackets
            ' Social accounts are device entries whose name starts with SOCIAL, in any case. They
            ' are picked out of the same Devices branch that the CRM and network sections scan
            ' below.
            If (UCase(Strings.Left(eContacts.Name, 6)) = "SOCIAL") Then
                SetSocRow(grdSocial.Rows.Add(Resources.resBlank), eContacts)
            End If
        Next

        If Not gSession Is Nothing AndAlso Not gSession.User Is Nothing Then
            '********************************************************************************************************************
            ' Availability Events
            '--------------------------------------------------------------------------------------------------------------------
            r = gSession.dbGet("AvailabilityEvents", New dbFilter("EntityId=" & gSession.User.Id))
            m_AvailabilityEvents = r.FirstEntity

            For Each xRow In grdAvailability.Rows
                ' Each grid row's Tag plus "Enter" or "Exit" names a subpacket. If either has
                ' content, CheckLicense is called for the Availability feature before the
                ' descriptions are shown in cells 2 and 4.
                If (m_AvailabilityEvents.SubPacket(xRow.Tag & "Enter").count > 0) Or (m_AvailabilityEvents.SubPacket(xRow.Tag & "Exit").count > 0) Then CheckLicense(m_EventsLicense, "Availability", False)

                EOnEnter = m_AvailabilityEvents.SubPacket(xRow.Tag & "Enter")
                xRow.Cells(2).Value = EOnEnter.Value("Description")
                EOnExit = m_AvailabilityEvents.SubPacket(xRow.Tag & "Exit")
                xRow.Cells(4).Value = EOnExit.Value("Description")
            Next
        End If

        '********************************************************************************************************************
        ' CRM
        '--------------------------------------------------------------------------------------------------------------------
        If Not m_secCrm Is Nothing Then
            ' cfgCrm is keyed by the upper-cased device id. The same id, prefixed with CRM: or
            ' LOCKED:, forms the section key in m_secCrm.
            cfgCrm.Clear()

            For Each eDevices In m_Config.SubPacket(m_DevMode & "\Devices").SubPackets
                If UCase(Strings.Left(eDevices.Name, 3)) = "CRM" Then
                    m_secCrm.Add("CRM:" & UCase(eDevices.Id), CStr(eDevices.Value("Name", eDevices.Id)), False)
                    cfgCrm.Add(UCase(eDevices.Id), eDevices)
                ElseIf UCase(Strings.Left(eDevices.Name, 7)) = "OUTLOOK" Then
                    eDevices.Value("Name") = "Outlook"
                    m_secCrm.Add("CRM:" & UCase(eDevices.Id), "Outlook", False)
                    cfgCrm.Add(UCase(eDevices.Id), eDevices)
                ElseIf UCase(Strings.Left(eDevices.Name, 6)) = "LOCKED" Then
                    m_secCrm.Add("LOCKED:" & UCase(eDevices.Id), CStr(eDevices.Value("Name", eDevices.Id)), False)
                    cfgCrm.Add(UCase(eDevices.Id), eDevices)
                End If
            Next eDevices

            ' The final entry uses the bare "CRM:" key with no id, which separates it from every
            ' real entry.
            m_secCrm.Add("CRM:", QT("(Add new)", False, "", ""), False)
        End If

        '********************************************************************************************************************
        ' Network Cards
        '--------------------------------------------------------------------------------------------------------------------
        If Not m_secNet Is Nothing Then
            ' Network entries are found the same way, by a NETWORK name prefix in any case. Their
            ' packets go into cfgCrm under the upper-cased id.
            For Each e3 In m_Config.SubPacket(m_DevMode & "\Devices").SubPackets
                If UCase(Strings.Left(e3.Name, 7)) = "NETWORK" Then
                    m_secNet.Add("NETWORK:" & UCase(e3.Id), CStr(e3.Value("Name", e3.Id)), False)
                    cfgCrm.Add(UCase(e3.Id), e3)
                End If
            Next e3

            ' As in the CRM list, the closing "(Add new)" item has the bare "NETWORK:" key.
            m_secNet.Add("NETWORK:", QT("(Add new)", False, "", ""), False)
        End If

        Exit Sub
L0:
        ' The routine name is added to the error text so that DealError's report shows where the
        ' error came from.
        DealError(Err.Description & " @ frmConfig.LoadConfig")
        Resume Next
    End Sub
End Class
