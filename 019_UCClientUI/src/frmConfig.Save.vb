' Copies every setting on the configuration form into the shared m_Config packet when the save
' button is clicked, then sends parts of it to the server. A single handler runs top to bottom. It
' validates some fields for one partner id, then picks a USER or MACHINE device scope. It builds
' the device entries, either from the direct and mobility fields or from the device control with
' an optional paired device. It then writes audio, interface, availability, hotkey, dialing and
' recording values, rebuilds the CRM, social and locked device entries from cfgCrm and grdSocial,
' and changes the stored mode when an integration needs another license. Last, it posts
' availability events and a changed user profile through gSession, sets m_Result and closes the
' form unless m_apply is set.
Imports System.Xml
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports UCClient
Imports UCClient.Tapi
Imports UCClient.Wave
Imports UCClient.Cti
Imports System.Threading
Imports System.Net.Mail
Imports UCClient.Interfaces
Imports System.ComponentModel
Imports System.Xml.Serialization

Partial Public Class frmConfig
    Inherits Form

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        ' Errors jump to eventerror, which reports them through DealError with this location and
        ' then resumes at the statement after the one that failed. One bad control therefore does
        ' not stop the rest of the save.
        On Error GoTo eventerror
        ' On a normal entry this skips over the error block to the real start.
        GoTo eventstart
eventerror:
        DealError(Err.Description & " @ frmConfig.btnSave_Click")
        Resume Next
eventstart:

        Dim i As Integer
        Dim bOK As Boolean
        Dim sType As String
        Dim sProfileUser As String
        Dim sProfileMachine As String

        ' Snapshot of the User section before any edit. The end of the handler compares it with
        ' the saved result to decide whether the profile has to be uploaded.
        sProfileUser = m_Config.SubPacket("User").OuterXml
        sProfileMachine = m_Config.SubPacket("Machine").OuterXml

        ' Only for one branding partner id. Each warning control's Tag flags an invalid field. The
        ' checks run in order (forename, surname, email, DDI), so only the first failure is shown,
        ' and the save stops before anything is written.
        If UCase(libBranding.GetBrandingText("PartnerId")) = "TELVITIX" Then
            If IsTrue(setForenameWarn.Tag) Then
                MsgBox("A valid forename must be entered to continue.", MsgBoxStyle.Critical, gAppDisplayName)
                Exit Sub
            ElseIf IsTrue(setSurnameWarn.Tag) Then
                MsgBox("A valid surname must be entered to continue.", MsgBoxStyle.Critical, gAppDisplayName)
                Exit Sub
            ElseIf IsTrue(setEmailWarn.Tag) Then
                MsgBox("A valid email address must be entered to continue.", MsgBoxStyle.Critical, gAppDisplayName)
                Exit Sub
            ElseIf IsTrue(setDdiWarn.Tag) Then
                MsgBox("A valid DDI number must be entered to continue.", MsgBoxStyle.Critical, gAppDisplayName)
                Exit Sub
            End If
        End If

        ' The second device-mode option selects the USER scope and anything else selects MACHINE.
        ' The Devices section of the other scope is removed, so device definitions live in one
        ' scope only.
        Select Case True
            Case setDeviceMode2.Checked
                m_DevMode = "USER"
                m_Config.SubPacket("Machine\Devices").RemoveFromParent()
            Case Else
                m_DevMode = "MACHINE"
                m_Config.SubPacket("User\Devices").RemoveFromParent()
        End Select

        m_config.Value("Machine\DeviceMode") = m_DevMode

        Dim device_packet As dbPacket
        ' All later device paths are built from m_DevMode. The CRM, social and locked clean-up and
        ' re-append below go through this packet.
        device_packet = m_Config.SubPacket(m_DevMode + "\Devices", True)


        ' SetCrmConfig runs only while a CRM panel is showing, and it runs before the CRM device
        ' loop further down reads cfgCrm.
        If m_CurrPanel = "CRM" Or m_CurrPanel = "BETACRM" Then
            SetCrmConfig()
        End If

        m_config.Value("Machine\Server") = setServer.Text


        ' The DEVUC path builds the main, second and third devices from individual fields. Other
        ' device types get their values from m_DevControl in the Else branch.
        If UCase(m_DevType) = "DEVUC" Then
            ' The softphone checkbox decides which device driver name is stored for the main
            ' device.
            m_config.Value(m_DevMode & "\Devices\MainDevice\ShortName") = IIf(setSoftphone.Checked, "devSIP.Device", "devUC.Device")
            m_config.Value(m_DevMode & "\Devices\MainDevice\Device") = setDeviceAddress.Text
            m_config.Value(m_DevMode & "\Devices\MainDevice\Username") = Trim(setDeviceUser.Text)
            m_config.Value(m_DevMode & "\Devices\MainDevice\Password") = EncodeText(setDevicePassword.Text)

            Dim connected As Boolean = gSession.Connected

            SaveUserEmailDdi(setForename.Text, setSurname.Text, setEmail.Text, setDdi.Text, connected)

            m_config.Value("User\Username") = setUserName.Text
            m_config.Value("User\Password") = setUserPassword.Text

            Select Case True
                Case setUserMode3.Checked
                    m_config.Value("Machine\UserMode") = "NONE"
                Case setUserMode2.Checked
                    m_config.Value("Machine\UserMode") = "SIMPLE"
                Case Else
                    m_config.Value("Machine\UserMode") = "NT"
            End Select

            If m_Mobility Then
                ' An entry is kept when it is enabled or a number was typed. A typed but unchecked
                ' device is therefore kept with Disabled "1", and the entry is deleted only when
                ' both are empty.
                If mobEnable2.Checked Or Len(mobDevice2.Text) > 0 Then
                    m_config.Value(m_DevMode & "\Devices\Third\ShortName") = "devUC.Device"
                    m_config.Value(m_DevMode & "\Devices\Third\Device") = mobDevice2.Text
                    m_config.Value(m_DevMode & "\Devices\Third\Mobex") = "1"
                    m_config.Value(m_DevMode & "\Devices\Third\Sort") = "3"
                    m_config.Value(m_DevMode & "\Devices\Third\Disabled") = IIf(mobEnable2.Checked, "0", "1")


                    ' A GUID is assigned only when no Id exists yet, so an existing device keeps
                    ' its Id across saves.
                    If Len(m_config.Value(m_DevMode & "\Devices\Third\Id")) = 0 Then
                        m_config.Value(m_DevMode & "\Devices\Third\Id") = GetGuid
                    End If
                Else
                    m_config.SubPacket(m_DevMode + "\Devices").Remove("Third")
                End If

                If mobEnable.Checked Or Len(mobDevice.Text) > 0 Then
                    m_config.Value(m_DevMode & "\Devices\Second\ShortName") = IIf(mobSoftphone.Checked, "devSIP.Device", "devUC.Device")
                    m_config.Value(m_DevMode & "\Devices\Second\Username") = Trim(mobUser.Text)
                    m_config.Value(m_DevMode & "\Devices\Second\Password") = EncodeText(mobPassword.Text)
                    m_config.Value(m_DevMode & "\Devices\Second\Device") = Trim(mobDevice.Text)
                    ' Sort values order the devices: main "1", second "2x", third "3".
                    m_config.Value(m_DevMode & "\Devices\Second\Sort") = "2x"
                    m_config.Value(m_DevMode & "\Devices\Second\Disabled") = IIf(mobEnable.Checked, "0", "1")


                    If Len(m_config.Value(m_DevMode & "\Devices\Second\Id")) = 0 Then
                        m_config.Value(m_DevMode & "\Devices\Second\Id") = GetGuid
                    End If
                Else
                    m_config.SubPacket(m_DevMode + "\Devices").Remove("Second")
                End If
            End If


        Else

            ' Starts from an empty packet, so a missing device control still yields a main device
            ' with a default ShortName.
            Dim controlDevice As dbPacket = New dbPacket
            If (Not (m_DevControl Is Nothing)) Then
                controlDevice = m_DevControl.GetValues
            End If

            If Len(controlDevice.Value("ShortName")) = 0 Then
                ' Default driver name from the device type, e.g. m_DevType "devX" gives
                ' "devX.Device".
                controlDevice.Value("ShortName") = m_DevType & ".Device"
            End If

            m_Config.SubPacket(m_DevMode & "\Devices\MainDevice", True) = controlDevice.Clone("")

            ' A paired device is stored as a separate PairedDevice entry that is cross-linked by
            ' Id. For example, main Id "abc" gives the paired entry Id "abc-b", the main entry
            ' PairedDeviceId "abc-b" and the paired entry PairedDeviceId "abc".
            If controlDevice.HasValue("PairedDevice") Then ' need to split the pairedDevice into a SECOND device
                m_Config.Value(m_DevMode & "\Devices\MainDevice\PairedDeviceId") = controlDevice.Id & "-b"

                Dim pairedDevice As dbPacket = controlDevice.Clone("")
                ' Reads the original Id before the next step overwrites it with the "-b" form.
                pairedDevice.Value("PairedDeviceId") = pairedDevice.Id
                pairedDevice.Value("Id") = pairedDevice.Id & "-b"
                pairedDevice.Value("ShortName") = pairedDevice.Value("PairedDevice")
                pairedDevice.Value("Disabled") = IIf(IsTrue(pairedDevice.Value("PairedEnabled")), "0", "1")
                ' Clearing the pairing fields means the copy is not treated as a paired device
                ' itself.
                pairedDevice.Value("PairedDevice") = ""
                pairedDevice.Value("PairedEnabled") = ""
                pairedDevice.Value("Equipment") = ""

                m_Config.SubPacket(m_DevMode & "\Devices\PairedDevice", True) = pairedDevice
            End If


        End If

        ' Covers both branches. A main device without an Id gets a fresh GUID.
        If Len(m_config.Value(m_DevMode & "\Devices\MainDevice\Id")) = 0 Then
            m_config.Value(m_DevMode & "\Devices\MainDevice\Id") = GetGuid
        End If


        m_config.Value(m_DevMode & "\Devices\MainDevice\RingingDevices") = setRingingExts.Text
        m_config.Value(m_DevMode & "\Devices\MainDevice\Sort") = "1"

        m_config.Value("User\Interface\KeyboardActive") = GetComboId(setKbActive)
        m_config.Value("User\Interface\KeyboardLayout") = GetComboId(setKbLayout)
        ' Index 0 (the first entry) and -1 (no selection) both store an empty language.
        If cmbLanguage.SelectedIndex <= 0 Then
            m_config.Value("User\Language", True) = ""
        Else
            m_config.Value("User\Language", True) = cmbLanguage.SelectedItem.Id
        End If

        ' Choose is 1-based, so index 0 maps to position 2 and stores "", index 1 maps to position
        ' 3 and stores "NONE", and no selection (-1) maps to position 1 and stores "".
        m_config.Value("User\Interface\Branding", True) = Choose(cmbBranding.SelectedIndex + 2, "", "", "NONE")


        If setRecMute.Checked Then CheckLicense(m_RecordingLicense, "Voice Recording Integration")
        If setSoftphone.Checked Then CheckLicense(m_SoftphoneLicense, "Softphone")
        If mobEnable.Checked Then CheckLicense(m_MobilityLicense, "Mobility")
        If setDeviceMode2.Checked And cmbMode.Enabled Then CheckLicense(m_CitrixLicense, "")

        ' When nothing is selected, the first mode is used. The stored mode is read back below for
        ' the license reconciliation.
        If cmbMode.Items.Count > 0 Then
            If cmbMode.SelectedItem Is Nothing Then cmbMode.SelectedIndex = 0
            m_config.Value(m_DevMode & "\Mode") = CType(cmbMode.SelectedItem, dbPacket).Id
        End If

        m_config.Value(m_DevMode & "\Audio\Microphone", True) = setMicrophone.Text
        m_config.Value(m_DevMode & "\Audio\Speaker", True) = setSpeaker.Text
        m_config.Value(m_DevMode & "\Audio\Ringer", True) = setRinger.Text
        m_config.Value(m_DevMode & "\Audio\Camera", True) = setCamera.Text
        m_config.Value(m_DevMode & "\Audio\Echo", True) = cmbEcho.SelectedItem.Id
        m_config.Value(m_DevMode & "\Audio\AGC", True) = cmbAGC.SelectedItem.Id
        m_config.Value(m_DevMode & "\Audio\NR", True) = cmbNR.SelectedItem.Id
        m_config.Value(m_DevMode & "\Audio\NetworkCard", True) = setNetwork.SelectedItem.Id

        ' One flag per listed codec, keyed by the item text. For example, a checked item "G711"
        ' writes Audio\CodecG711 = "1".
        For i = 0 To LstCodecs.Items.Count - 1
            m_config.Value(m_DevMode & "\Audio\Codec" & LstCodecs.Items(i), True) = IIf(LstCodecs.GetItemChecked(i), "1", "0")
        Next

        m_config.Value("User\AutoStart") = IIf(setSysStartup.Checked, "1", "0")

        m_config.Value("User\Interface\RingingAction") = GetComboId(setRingingAction)
        m_config.Value("User\Interface\AnswerAction") = GetComboId(setAnswerAction)
        m_config.Value("User\Interface\OutboundAction") = GetComboId(setOutboundAction)
        m_config.Value("User\Interface\Preview") = IIf(setPreviewCall.Checked, "1", "0")
        m_config.Value("User\Interface\PreviewMessage") = IIf(setPreviewMsg.Checked, "1", "0")
        m_config.Value("User\HomePage\Appointments") = IIf(setHomePageAppointments.Checked, "1", "0")
        m_config.Value("User\HomePage\Tasks") = IIf(setHomePageTasks.Checked, "1", "0")
        m_config.Value("User\HomePage\Directory") = Trim(setHomePagePhotos.Text)

        m_config.Value("User\Interface\Lync") = IIf(setLync.Checked, "1", "0")
        m_config.Value("User\Interface\LyncExperimental") = IIf(SetLyncExperimental.Checked, "1", "0")
        m_config.Value("User\Interface\RingingSound") = setRingingSound.Text
        m_config.Value("User\Interface\WaitingSound") = setWaitingSound.Text
        m_config.Value("User\Interface\MessageSound") = setMessageSound.Text
        m_config.Value("User\Interface\SoundMute") = IIf(setSoundMute.Checked, "1", "0")

        ' With first-party mode and the branding equipment text containing the given string, the
        ' meeting state comes from a combo and detection is on for any item after the first.
        ' Otherwise detection follows a checkbox and the state is fixed to "WEBINAR".
        If m_FirstParty And InStr(libBranding.GetBrandingText("Equipment"), "Broadsoft", CompareMethod.Text) > 0 Then

            m_config.Value("User\Availability\MeetingDetect") = IIf(setMeetingState.SelectedIndex <> 0, "1", "0")

            If setMeetingState.SelectedItem IsNot Nothing Then
                m_config.Value("User\Availability\MeetingState") = setMeetingState.SelectedItem.Id
            End If
        Else
            m_config.Value("User\Availability\MeetingDetect") = IIf(setMeetingDetect.Checked, "1", "0")
            m_config.Value("User\Availability\MeetingState") = "WEBINAR"
        End If

        m_config.Value("User\Availability\InactivityTime") = setInactivityTime.SelectedItem.Id

        If setLockedState.SelectedItem IsNot Nothing Then
            m_config.Value("User\Availability\LockedState") = setLockedState.SelectedItem.Id
        End If
        m_config.Value("User\Availability\CalendarAvailability") = IIf(setCalendarAvailability.Checked, "1", "0")
        m_config.Value("User\Availability\CalendarSubject") = IIf(setCalendarSubject.Checked, "1", "0")
        m_config.Value("User\Availability\OfficePresence") = IIf(setOfficePresence.Checked, "1", "0")
        m_config.Value("User\Availability\PbxAvailability") = IIf(setPbxAvailability.Checked, "1", "0")

        m_config.Value("User\HotKey\Dial", True) = setHotKeyDial.SelectedItem.Id
        m_config.Value("User\HotKey\Answer", True) = setHotKeyAnswer.SelectedItem.Id
        m_config.Value("User\HotKey\Hangup", True) = setHotKeyHangup.SelectedItem.Id
        m_config.Value("User\HotKey\Hold", True) = setHotKeyHold.SelectedItem.Id

        m_config.Value("User\Dialing\ClipboardOn") = IIf(setDialClipboard.Checked, "1", "0")
        m_config.Value("User\Dialing\InternetOn") = IIf(setDialWebLink.Checked, "1", "0")
        m_config.Value("User\Dialing\InternetLinkOn") = IIf(setDialWebLink.Checked, "1", "0")
        m_config.Value("User\Dialing\ApplicationOn") = IIf(setDialApp.Checked, "1", "0")
        m_config.Value("User\Dialing\TapiOn") = IIf(setDialTapi.Checked, "1", "0")
        m_config.Value("User\Dialing\FocusOn") = IIf(setDialFocus.Checked, "1", "0")
        ' Dialing rules are stored from the packet kept in setDialAdvanced.Tag rather than from a
        ' visible control.
        m_config.SubPacket("User\Dialing\ApplicationTextboxes", True) = GetDialingBoxes
        m_config.SubPacket("User\Dialing\Rules", True) = setDialAdvanced.Tag

        m_config.SubPacket("User\Events\Applications", True) = GetEventBoxes

        m_config.SubPacket("User").Remove("Buttons")

        m_config.Value("User\Dialing\ValidMin") = setDialValidMin.Text
        m_config.Value("User\Dialing\ValidMax") = setDialValidMax.Text
        m_config.Value("User\Dialing\ValidStart") = setDialValidStart.Text

        ' The three dialing-validity values are also written to a per-user registry key, in
        ' addition to the config packet.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\AppDataLow\Software\UCClient\Dialing", "ValidMin", setDialValidMin.Text)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\AppDataLow\Software\UCClient\Dialing", "ValidMax", setDialValidMax.Text)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\AppDataLow\Software\UCClient\Dialing", "ValidStart", setDialValidStart.Text)

        m_config.Value("User\Recording\UI") = IIf(setRecEnable.Checked, "1", "0")
        m_config.Value("User\Recording\Mute") = IIf(setRecMute.Checked, "1", "0")
        m_config.Value("User\Recording\ResumeDelay") = setRecResumeDelay.Text

        m_config.SubPacket("User\Recording\Applications", True) = GetRecordingBoxes

        ' Removes one CRM, OUTLOOK, SOCIAL or LOCKED device entry per pass and restarts the scan,
        ' so the collection is never changed while For Each walks it. The loop ends when a full
        ' scan finds none, after at most 50 removals. This clears old integration entries before
        ' they are re-added and renumbered below.
        For i = 1 To 50

            bOK = False
            For Each device_subpacket As dbPacket In m_Config.SubPacket(m_DevMode + "\Devices").SubPackets
                If UCase(Strings.Left(device_subpacket.Name, 3)) = "CRM" Then
                    device_packet.Remove(device_subpacket.Name)
                    bOK = True
                    Exit For

                ElseIf UCase(Strings.Left(device_subpacket.Name, 7)) = "OUTLOOK" Then
                    device_packet.Remove(device_subpacket.Name)
                    bOK = True
                    Exit For

                ElseIf UCase(Strings.Left(device_subpacket.Name, 6)) = "SOCIAL" Then
                    device_packet.Remove(device_subpacket.Name)
                    bOK = True
                    Exit For

                ElseIf UCase(Strings.Left(device_subpacket.Name, 6)) = "LOCKED" Then
                    device_packet.Remove(device_subpacket.Name)
                    bOK = True
                    Exit For
                End If
            Next

            If Not bOK Then Exit For
        Next


        ' The mode is read once here, so each integration below is checked against the mode as
        ' saved above, not against changes made by earlier iterations. The last mismatching device
        ' decides the final mode.
        Dim sMode As String = m_Config.Value(m_DevMode + "\Mode")
        Dim sApp As String

        i = 0
        Dim allLics As String = ""
        ' Operator users check against the operator license list and others against the client
        ' list, each with its own default.
        If IsTrue(m_Config.Value("Operator")) Then
            allLics = libBranding.GetBrandingText("OperatorLicenses", "OPERATOR")
        Else
            allLics = libBranding.GetBrandingText("ClientLicenses", "CLIENT,CRM")
        End If

        ' Text before the first comma. For example, "CLIENT,CRM" gives InStr("CLIENT,CRM,", ",") =
        ' 7, so the result is "CLIENT". A list without a comma is returned whole.
        Dim sStartLicense As String = Strings.Left(allLics, InStr(allLics & ",", ",") - 1)
        For Each CrmDevice As dbPacket In cfgCrm.Values

            ' Locked entries are left out. Because the clean-up above removed them, they are not
            ' re-added either.
            If UCase(Mid(CrmDevice.Name, 1, 6)) = "LOCKED" Then Continue For

            i = i + 1
            ' Surviving entries are numbered from 1 in order (CRM1, CRM2, ...), so the names stay
            ' contiguous after deletions.
            CrmDevice.Rename("CRM" & i)

            device_packet.Append(CrmDevice)

            If cmbMode.Items.Count > 0 Then
                sType = "CRM"

                ' The part of ShortName after the first dot. For example, "abc.Def" gives "Def". A
                ' name without a dot gives "" and becomes "XXX", which the branding lists are
                ' unlikely to contain.
                Dim sShortName As String = Mid(CrmDevice.Value("ShortName"), InStr(CrmDevice.Value("ShortName") & ".", ".") + 1)
                If Len(sShortName) = 0 Then sShortName = "XXX"

                If UCase(CrmDevice.Value("ShortName")) = "DEVOUTLOOK.DEVICE" Then
                    If InStr(libBranding.GetBrandingText("CLIENTLICENSES"), "OUTLOOK", CompareMethod.Text) > 0 Then
                        sType = "OUTLOOK"
                    End If
                End If

                ' The integration type is the first license whose "<license>-CRM" branding text
                ' contains the short name. If no license matches, the type stays at its default.
                For Each sApp In allLics.Split(",")
                    If InStr(libBranding.GetBrandingText(sApp & "-CRM"), sShortName, CompareMethod.Text) > 0 Then
                        sType = sApp
                        Exit For
                    End If
                Next

                ' A generic CRM integration under a mode other than CRM or OPERATOR shows a
                ' balloon and forces the mode to CRM.
                If sType = "CRM" And sMode <> "CRM" And sMode <> "OPERATOR" Then
                    gTrayMenu.TrayIcon.ShowBalloonTip(5000, gAppDisplayName, QT("The '<1>' license is required for this integration.", False, libBranding.GetBrandingText("License-CRM", "CRM"), ""), ToolTipIcon.Warning)
                    m_Config.Value(m_DevMode + "\Mode") = "CRM"

                ElseIf sType <> sMode And sMode <> "CRM" And sMode <> "OPERATOR" And Not InStr(libBranding.GetBrandingText(sMode & "-CRM"), sType, CompareMethod.Text) > 0 Then
                    gTrayMenu.TrayIcon.ShowBalloonTip(5000, gAppDisplayName, QT("The '<1>' license is required for this integration.", False, libBranding.GetBrandingText("License-" & sType, sType), ""), ToolTipIcon.Warning)
                    m_Config.Value(m_DevMode + "\Mode") = sType


                End If
            End If
        Next

        i = 0
        ' Each social grid row carries its device packet in Tag. Rows are appended as Social1,
        ' Social2, ... and checked like the CRM entries, except that the type starts from a
        ' different default.
        For Each li As DataGridViewRow In grdSocial.Rows
            Dim CrmDevice As dbPacket
            CrmDevice = Nothing
            CrmDevice = li.Tag
            i = i + 1
            CrmDevice.Rename("Social" & i)

            device_packet.Append(CrmDevice)

            If cmbMode.Items.Count > 0 Then
                sType = "OUTLOOK"

                Dim sShortName As String = Mid(CrmDevice.Value("ShortName"), InStr(CrmDevice.Value("ShortName") & ".", ".") + 1)
                If Len(sShortName) = 0 Then sShortName = "XXX"

                For Each sApp In allLics.Split(",")
                    If InStr(libBranding.GetBrandingText(sApp & "-CRM"), sShortName, CompareMethod.Text) > 0 Then
                        sType = sApp
                        Exit For
                    End If
                Next

                If sType = "CRM" And sMode <> "CRM" And sMode <> "OPERATOR" Then
                    gTrayMenu.TrayIcon.ShowBalloonTip(5000, gAppDisplayName, QT("The '<1>' license is required for this integration.", False, libBranding.GetBrandingText("License-CRM", "CRM"), ""), ToolTipIcon.Warning)
                    m_Config.Value(m_DevMode + "\Mode") = "CRM"

                ElseIf sType <> sMode And sMode <> "CRM" And sMode <> "OPERATOR" And Not InStr(libBranding.GetBrandingText(sMode & "-CRM"), sType, CompareMethod.Text) > 0 Then
                    gTrayMenu.TrayIcon.ShowBalloonTip(5000, gAppDisplayName, QT("The '<1>' license is required for this integration.", False, libBranding.GetBrandingText("License-" & sType, sType), ""), ToolTipIcon.Warning)
                    m_Config.Value(m_DevMode + "\Mode") = sType


                End If
            End If
        Next


        ' Sent only when a user is signed in. Exactly one of SecondDevice and SoftDevice gets the
        ' mobility number, depending on the softphone checkbox.
        If Not gSession Is Nothing AndAlso Not gSession.User Is Nothing Then
            m_AvailabilityEvents.Value("DeskDevice") = setDeviceAddress.Text
            m_AvailabilityEvents.Value("SecondDevice") = IIf(mobSoftphone.Checked, "", mobDevice.Text)

            m_AvailabilityEvents.Value("SoftDevice") = IIf(mobSoftphone.Checked, mobDevice.Text, "")

            m_AvailabilityEvents.Value("MobileDevice") = mobDevice2.Text

            ' The events are copied into a new packet named "Values" with a Type, and written
            ' against the user's entity with CanCreate so that a missing record is created.
            Dim AvailabilityEventsPacket As dbValues = New dbValues
            AvailabilityEventsPacket.XmlElement("") = m_AvailabilityEvents.XmlElement("")
            AvailabilityEventsPacket.Rename("Values")
            AvailabilityEventsPacket.Value("Type") = "AVAILABILITYEVENTS"

            Dim result As dbResult = gSession.dbSet("AvailabilityEvents", New dbFilter("EntityId=" & gSession.User.Id), AvailabilityEventsPacket, New dbOptions("CanCreate"))
        End If

        ' The profile is uploaded only when the User section's XML differs from the snapshot taken
        ' at the start and a user is signed in.
        If sProfileUser <> m_Config.SubPacket("User").OuterXml AndAlso Not gSession Is Nothing AndAlso Not gSession.User Is Nothing Then
            Dim saveUserProfile As New dbValues
            saveUserProfile.Value("Name") = "User profile: " & gSession.User.Value("Name", gSession.User.Value("ShortName"))
            saveUserProfile.Append(m_Config.SubPacket("User").Clone("Settings"))
            ' The password stays in the local settings: a profile that comes back is applied without it.
            saveUserProfile.Remove("Settings\Password")
            gSession.dbSet("USERPROFILE", New dbFilter("UserId=" & gSession.User.Id), saveUserProfile, New dbOptions("CanCreate"), "IGNORE")
        End If

        ' Success returns the whole config to the caller. The form stays open only in apply mode.
        Me.m_Result = New dbResult("SUCCESS", m_Config)
        If Not m_apply Then Me.Close()

    End Sub

End Class
