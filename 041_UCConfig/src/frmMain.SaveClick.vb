' Saves one settings page of the configuration form. A single click handler, wired to the page
' save buttons and the licence Next button, picks the page from the first three letters of the
' clicked control's name. It builds a dbValues packet from that page's controls and writes it
' through gSession to the EQUIPMENT or SYSTEMPAGE table. A save button's Tag carries the Id of the
' record it edits: with a Tag the record is updated by Id, and without one a record is created and
' its new Id is used for the rest of the click. After the write the handler either steps the setup
' wizard to its next panel or redraws the page, and for site and PBX saves it passes the written
' packet to SiteRefresh.
Imports System.ServiceProcess
Imports System.Security.Permissions
Imports System.DirectoryServices

Imports UCClient
Imports UCClient.basCrypt
Imports UCClient.dbObject
Imports UCClient.basDirectoryServices
Imports UCClient.UC
Imports UCClient.UCLicense

Imports UCConfig.basUCConfig
Imports UCConfig.UCActions

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' sender is typed Object, so sender.name and sender.text are resolved late at run time. Every
    ''' branch below depends on the clicked control's Name.
    ''' </summary>
    Private Sub Save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        pbxSave.Click, _
        matchSave.Click, onlineSave.Click, _
        adsSave.Click, calSave.Click, fedSave.Click, geoSave.Click, _
        siteSave.Click, advSave.Click, _
        archSave.Click, _
        ocsSave.Click, _
        secSave.Click, _
        recSave.Click, _
        licNext.Click, tapSave.Click, parSave.Click
    ' Any failing statement is reported through DealError and the rest of the handler is skipped.
    ' A failed write therefore neither clears the dirty flag, redraws the page nor advances the
    ' wizard.
    On Error GoTo EH
    ' Holds the result of the latest gSession call. Only the write at the end of the Select is
    ' tested for Success, and only when a table was chosen.
    Dim oRes As dbResult
    ' A fresh packet for each click. Each case adds only its own page's fields. The same packet is
    ' reused for the extra recorder rows and is handed to SiteRefresh afterwards.
    Dim oPacket As New dbValues
    ' sTable names the target table and stays empty when a case writes nothing. sTag is the record
    ' Id to update, and empty means create. sClass becomes the ClassType of a newly created
    ' record.
    Dim sTable As String, sTag As String, sClass As String
    ' Stays Nothing except for the TAPI page. It is passed only to the update call, not to the
    ' create call.
    Dim oOptions As dbOptions = Nothing
    Dim oRow As DataGridViewRow
    ' Running box number for the EYESDN recorder, so the boxes that are filled in are numbered
    ' without gaps.
    Dim iCount As Integer

    sTable = ""
    sTag = ""
    sClass = ""

    ' Dispatches on the uppercased first three letters of the button name; for example, licNext
    ' gives "LIC" and pbxSave gives "PBX". Two buttons whose names share a prefix would take the
    ' same branch.
    Select Case UCase(Mid(sender.name, 1, 3))

        Case "SIT"
            sTable = "EQUIPMENT"
            sTag = siteSave.Tag
            sClass = "EP"
            If siteCountry.SelectedItem IsNot Nothing Then
                oPacket.Value("LocationCountryId", True) = siteCountry.SelectedItem.Id
                ' Keeps only the text up to the first space. For "GB United Kingdom", InStr finds
                ' the space at position 3, so Mid returns "GB". The appended space makes an entry
                ' with no space return whole, and an empty entry return "".
                oPacket.Value("LocationCountry", True) = Mid(siteCountry.Text, 1, InStr(siteCountry.Text & " ", " ") - 1)
            End If
            If siteArea.SelectedItem IsNot Nothing Then
                oPacket.Value("LocationAreaId", True) = siteArea.SelectedItem.Id
                oPacket.Value("LocationArea", True) = Mid(siteArea.Text, 1, InStr(siteArea.Text & " ", " ") - 1)
            End If
            ' Unlike the two fields above, Location is written even when no area is selected; it
            ' is then taken from whatever text the area box shows.
            oPacket.Value("Location", True) = Mid(siteArea.Text, 1, InStr(siteArea.Text & " ", " ") - 1)
            ' The site name is cut to at most 255 characters.
            oPacket.Value("Name", True) = Mid(siteName.Text, 1, 255)
            If siteTenantId.SelectedItem IsNot Nothing Then oPacket.Value("TenantId", True) = siteTenantId.SelectedItem.Id ' tenant
            oPacket.Value("Intersite", True) = siteInter.Text ' intersite setting
            oPacket.Value("LocalAreas", True) = siteLocal.Text ' local area numbers
            If siteLanguage.SelectedIndex <> -1 Then oPacket.Value("Language", True) = siteLanguage.SelectedItem.id ' language setting
            ' Check boxes are stored as the strings "1" and "0" throughout this handler.
            oPacket.Value("TapiRules", True) = IIf(siteTapi.Checked, "1", "0") ' stagger or 'auto on TAPI' rules
            ' The page's button group is disabled as soon as its packet is built.
            siteButtons.Enabled = False

        '********************************************************************************************************************************************

        Case "ADV"
            sTable = "EQUIPMENT"
            sTag = advSave.Tag
            sClass = "EP"
            oPacket.Value("DISA", True) = advDISA.Text
            oPacket.Value("PublicIP", True) = advPublicIP.Text
            oPacket.Value("Domain", True) = advDomain.Text
            oPacket.Value("RegisterTimer", True) = advRegisterTimer.Text
            oPacket.Value("AAMode", True) = IIf(advAAMode.Checked, "1", "0")
            advButtons.Enabled = False

        '********************************************************************************************************************************************

        Case "TAP"
            sTable = "SYSTEMPAGE"
            ' The TAPI page always has a fixed Id, so it never takes the create branch below.
            ' Instead it is updated with the CanCreate option set on the next line.
            sTag = "TAPIOPTIONS"
            oPacket.Value("NumberAsName", True) = IIf(tapNumberName.Checked, "1", "0")
            oPacket.Value("NewTransfer", True) = IIf(tapRepresentTransfer.Checked, "1", "0")
            oPacket.Value("Serial", True) = Trim(tapiSerial.Text)
            tapButtons.Enabled = False
            oOptions = New dbOptions("CanCreate")

        '********************************************************************************************************************************************

        Case "ARC"
            sTable = "SYSTEMPAGE"
            sTag = archSave.Tag
            ' The page Id is written into the packet as well as being used as the filter. A record
            ' created when the Tag is empty therefore gets the page Id, with an empty ClassType
            ' because sClass is unset here.
            oPacket.Value("Id", vbNullString) = "ARCHIVE"
            oPacket.Value("KeepExternalCalls", True) = archExternalCalls.Text
            oPacket.Value("KeepInternalCalls", True) = archInternalCalls.Text
            oPacket.Value("KeepMessages", True) = archMessages.Text
            archButtons.Enabled = False

        '********************************************************************************************************************************************

        Case "OCS"
            sTable = "SYSTEMPAGE"
            sTag = ocsSave.Tag
            oPacket.Value("Id", vbNullString) = "OCS"
            oPacket.Value("Active", True) = IIf(ocsActivate.Checked, "1", "0")
            oPacket.Value("E164", True) = IIf(ocsE164.Checked, "1", "0")
            oPacket.Value("I164", True) = IIf(ocsI164.Checked, "1", "0")
            ' Val keeps the leading number and yields 0 for anything else. "5061" is stored as
            ' "5061", "5061abc" also as "5061", and an empty or non-numeric box as "0".
            oPacket.Value("TcpPort", True) = CStr(Val(ocsTcpPort.Text)) & ""
            oPacket.Value("TlsPort", True) = CStr(Val(ocsTlsPort.Text)) & ""
            ' Appending "" turns a Tag of Nothing into an empty string before it is stored.
            oPacket.Value("CertificateId", True) = ocsCertificate.Tag & ""
            oPacket.Value("Certificate", True) = ocsCertificate.Text & ""
            ocsButtons.Enabled = False

        '********************************************************************************************************************************************

        Case "PAR"
            sTable = "SYSTEMPAGE"
            sTag = parSave.Tag
            oPacket.Value("Id", vbNullString) = "PARTNERGATEWAY"
            oPacket.Value("Active", True) = IIf(parActivate.Checked, "1", "0")
            oPacket.Value("UserIdMatch", True) = parUserIdMatch.Text & ""
            oPacket.Value("UserIdReplace", True) = parUserIdReplace.Text & ""
            oPacket.Value("CdcSwitchWebServiceUrl", True) = parCdcSwitchWebServiceUrl.Text & ""
            oPacket.Value("DefaultCdcWebServiceUrl", True) = parDefaultCdcWebServiceUrl.Text & ""
            parButtons.Enabled = False

        '********************************************************************************************************************************************

        Case "SEC"
            sTable = "SYSTEMPAGE"
            sTag = secSave.Tag
            oPacket.Value("Id", vbNullString) = "SECURITY"
            oPacket.Value("DynamicCreateLocal", True) = IIf(secDynamicCreateLocal.Checked, "1", "0")
            oPacket.Value("AnonymousLocal", True) = IIf(secAnonymousLocal.Checked, "1", "0")
            oPacket.Value("DynamicCreateWan", True) = IIf(secDynamicCreateWan.Checked, "1", "0")
            oPacket.Value("AnonymousWan", True) = IIf(secAnonymousWan.Checked, "1", "0")

        '********************************************************************************************************************************************

        Case "ADS"
            Dim ocalpage As dbResult
            ' Before saving the user-sync page, the CALENDAR page is set with the single value
            ' Ignore= and the CanCreate option. The CAL branch does the same for USERSYNC, so each
            ' of the two pages touches the other. The result is not examined.
            ocalpage = gSession.dbSet("SYSTEMPAGE", New dbFilter("Id", "CALENDAR"), New dbValues("Ignore="), New dbOptions("CanCreate"))
            sTable = "SYSTEMPAGE"
            sTag = adsSave.Tag
            oPacket.Value("Id", vbNullString) = "USERSYNC"
            oPacket.Value("Active", True) = IIf(adActivate.Checked, "1", "0")
            oPacket.Value("EnableADSync", True) = IIf(adActivate.Checked, "1", "0")
            oPacket.Value("ADAzure", True) = IIf(adMode2.Checked, "1", "0")
            oPacket.Value("ADDomain", True) = adDomain.Text & ""
            oPacket.Value("ADUsername", True) = adUsername.Text & ""
            oPacket.Value("ADPassword", True) = adPassword.Text & ""
            oPacket.Value("ADContainer", True) = adContainer.Text & ""
            oPacket.Value("ADGroup", True) = adGroup.Text & ""

        '********************************************************************************************************************************************

        Case "CAL"
            Dim ousersync As dbResult
            ousersync = gSession.dbSet("SYSTEMPAGE", New dbFilter("Id", "USERSYNC"), _
            New dbValues("Ignore="), New dbOptions("CanCreate"))
            sTable = "SYSTEMPAGE"
            sTag = calSave.Tag
            oPacket.Value("Id", vbNullString) = "CALENDAR"
            oPacket.Value("Active", True) = IIf(excActivate.Checked, "1", "0")
            oPacket.Value("EnableAvailability", True) = IIf(excActivate.Checked, "1", "0")
            oPacket.Value("EWSURL", True) = excServer.Text & ""
            oPacket.Value("EWSUsername", True) = excUsername.Text & ""
            oPacket.Value("EWSPassword", True) = excPassword.Text & ""

        '********************************************************************************************************************************************

        Case "FED"
            sTable = "SYSTEMPAGE"
            sTag = fedSave.Tag
            oPacket.Value("Id", vbNullString) = "FEDERATION"
            ' Federation also records the enterprise Id held in gEnterpriseId.
            oPacket.Value("EnterpriseId", vbNullString) = gEnterpriseId
            oPacket.Value("Active", True) = IIf(fedActivate.Checked, "1", "0")
            oPacket.Value("Domain", True) = Trim(fedDomain.Text)
            fedButtons.Enabled = False

        '********************************************************************************************************************************************

        Case "GEO"
            sTable = "SYSTEMPAGE"
            sTag = geoSave.Tag
            oPacket.Value("Id", vbNullString) = "GEOLOCATION"
            oPacket.Value("Checkbox", True) = IIf(geoCheckbox.Checked, "1", "0")
            oPacket.Value("Textbox", True) = Trim(geoTextbox.Text)
            geoButtons.Enabled = False

        '********************************************************************************************************************************************

        Case "MAT"
            sTable = "SYSTEMPAGE"
            sTag = matchSave.Tag
            ' The matching and online pages also store a fixed display Name together with their
            ' Id.
            oPacket.Value("Name", vbNullString) = "Call matching"
            oPacket.Value("Id", vbNullString) = "MATCHING"
            oPacket.Value("Active", True) = IIf(matchActivate.Checked, "1", "0")
            oPacket.Value("MinimumMatch", True) = CStr(Val(matchMinimum.Text)) & ""
            matchButtons.Enabled = False

        '********************************************************************************************************************************************

        Case "ONL"
            sTable = "SYSTEMPAGE"
            sTag = onlineSave.Tag
            oPacket.Value("Name", vbNullString) = "Online services"
            oPacket.Value("Id", vbNullString) = "ONLINE"
            oPacket.Value("Active", True) = IIf(onlineActivate.Checked, "1", "0")
            oPacket.Value("RemoteActive", True) = IIf(remoteActivate.Checked, "1", "0")
            onlineButtons.Enabled = False

        '********************************************************************************************************************************************

        Case "LIC"
            ' With no licence serial the user is warned. Answering Yes leaves the handler with
            ' nothing saved. Answering No falls through with no table set, and the wizard then
            ' moves on to the SITE panel.
            If Len(licSerial.Text) = 0 Then
                If MsgBox(QT("You haven't registered yet. There will be no client licenses until you register.", False, "", "") & vbCrLf & QT("Would you like to go back and sign up for a trial?", False, "", ""), MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question, gAppDisplayName) = MsgBoxResult.Yes Then
                    'this isn't a save, this is a jump back to the page display so there is no return logic needed here
                    Exit Sub
                End If
            End If

        '********************************************************************************************************************************************

        Case "PBX"
            ' For a Broadsoft3 system whose branding supplies an Xsi address, the typed IP is
            ' replaced by the branded one. A user name containing "lab:", in any case, selects the
            ' Lab-Xsi address instead.
            If pbxType.Tag = "Broadsoft3" AndAlso Len(libBranding.GetBrandingText("Xsi", "")) > 0 Then
                If InStr(pbxUser.Text, "lab:", vbTextCompare) > 0 Then
                    pbxIP.Text = Trim(libBranding.GetBrandingText("Lab-Xsi", ""))
                Else
                    pbxIP.Text = Trim(libBranding.GetBrandingText("Xsi", ""))
                End If
            End If

            ' Validation runs before anything is written. A visible but empty IP box ends the
            ' click with no change to the database or the page state.
            If pbxIP.Visible And Len(pbxIP.Text) = 0 Then
                MsgBox(QT("Please enter an IP address for the telephone system.", False, "", ""), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, gAppDisplayName)
                Exit Sub
            End If

            sTable = "EQUIPMENT"
            sTag = pbxSave.Tag
            sClass = "EP"
            oPacket.Value("PBXName", True) = pbxType.Text

            ' The IP Office variant follows the password box. "IPOffice3" with no password becomes
            ' "IPOffice1", and "IPOffice1" with a password becomes "IPOffice3". The two tests need
            ' opposite password lengths, so at most one of them fires. The combo's Tag keeps the
            ' new value for later saves.
            If UCase(pbxType.Tag.ToString) = "IPOFFICE3" And Len(pbxPassword.Text) = 0 Then
                pbxType.Tag = "IPOffice1"
            End If
            If UCase(pbxType.Tag.ToString) = "IPOFFICE1" And Len(pbxPassword.Text) > 0 Then
                pbxType.Tag = "IPOffice3"
            End If

            oPacket.Value("PBXType", True) = pbxType.Tag.ToString
            oPacket.Value("PBXFullType", True) = pbxType.Text
            oPacket.Value("AutoCreate", True) = IIf(pbxAutoCreate.Checked, "1", "0")
            oPacket.Value("UseMux", True) = IIf(pbxMUX.Checked, "1", "0")
            oPacket.Value("IP", True) = pbxIP.Text
            oPacket.Value("IP2", True) = pbxIP2.Text
            oPacket.Value("Port", True) = pbxPort.Text
            oPacket.Value("TrunkAccess", True) = pbxTrunk.Text
            oPacket.Value("TrunkLength", True) = pbxTrunkLength.Text
            oPacket.Value("FirstTrunk", True) = pbxFirstTrunk.Text
            oPacket.Value("LastTrunk", True) = pbxLastTrunk.Text
            oPacket.Value("User", True) = pbxUser.Text
            oPacket.Value("Password", True) = pbxPassword.Text
            oPacket.Value("AdminUser", True) = pbxAwUser.Text
            oPacket.Value("AdminPassword", True) = pbxAwPassword.Text
            oPacket.Value("TsapiServer", True) = pbxTsapiServer.Text
            oPacket.Value("TsapiStream", True) = pbxTsapiStream.Text
            oPacket.Value("TsapiUser", True) = pbxTsapiUser.Text
            oPacket.Value("TsapiPassword", True) = pbxTsapiPassword.Text
            oPacket.Value("Duration", True) = pbxDemoDuration.Text
            oPacket.Value("DemoExts", True) = pbxDemoExts.Text
            oPacket.Value("DemoNumbers", True) = pbxDemoNumbers.Text
            oPacket.Value("FastcallDevices", True) = pbxFastDevs.Text
            oPacket.Value("UseGenerator", True) = IIf(pbxDemoAuto.Checked, "1", "0")
            oPacket.Value("DeviceClasses", vbNullString) = lConfig.Tag
            ' Use64 is "1" only for the 3CX and CSTAX types.
            oPacket.Value("Use64", vbNullString) = IIf(pbxType.Tag = "3CX" Or pbxType.Tag = "CSTAX", "1", "0")
            If pbxVersion.SelectedItem IsNot Nothing Then
                oPacket.Value("Version", True) = CType(pbxVersion.SelectedItem, dbPacket).Id
            End If
            If pbxDirMode.SelectedItem IsNot Nothing Then
                oPacket.Value("DirectoryMode", True) = CType(pbxDirMode.SelectedItem, dbPacket).Id
            End If
            oPacket.Value("DirectoryUser", True) = pbxDirectoryUser.Text

            If libBranding.GetBrandingText("ConfigSections", "") = "TAPI" Then
                oPacket.Value("Restart", vbNullString) = "1"
                ' Under TAPI branding, changing the directory mode or the user from the values
                ' held in the controls' Tags deletes every DEVICE row. If gUseServiceRelease is
                ' set, it also releases each user listed in the device grid. This happens before
                ' the equipment record below is written.
                If (pbxDirMode.SelectedItem IsNot Nothing AndAlso UCase(pbxDirMode.SelectedItem.Id) <> pbxDirMode.Tag) Or pbxUser.Text <> pbxUser.Tag Then
                    gSession.dbDelete("DEVICE", New dbFilter("All"))
                    If gUseServiceRelease Then
                        For Each oRow In grdDevice_DE.Rows
                            ServiceRelease(oRow.Cells("colUserId").Value)
                        Next
                    End If
                End If
            End If

            pbxButtons.Enabled = False

        '********************************************************************************************************************************************

        Case "REC"
            sTable = "EQUIPMENT"
            sTag = recSave.Tag
            ' Recorder rows are EQUIPMENT records of class "ER". ClassType is placed in the packet
            ' directly, so the extra rows created below also get it.
            sClass = "ER"
            oPacket.Value("Name", True) = recType.Text
            oPacket.Value("Recorder", True) = recType.SelectedItem.Id
            oPacket.Value("ClassType", vbNullString) = "ER"
            ' Links the recorder to the equipment Id held in recType's Tag.
            oPacket.Value("PbxEquipmentId", vbNullString) = recType.Tag

            ' First blanks the Recorder and Name values of every ER row. Whichever rows this save
            ' then writes receive the current recorder again.
            gSession.dbSet(sTable, New dbFilter("ClassType", "ER"), New dbValues("Recorder=,Name="))
            Select Case recType.SelectedItem.Id
                Case "HYPER"
                    'Delete/Override any currently existing technologies
                    sTag = recSumServer2.Tag
                    ' Servers 2 to 4 are each kept as a separate EQUIPMENT row whose Id sits in
                    ' that server box's Tag. Filling in an IP updates that row, or creates one
                    ' when the Tag is empty. Clearing the IP deletes an existing row. All these
                    ' rows share the packet, so they carry the same Name, Recorder and link
                    ' fields.
                    oPacket.Value("DriverSettings\HyperIp", vbNullString) = recSumServer2.Text
                    oPacket.Value("DriverSettings\HyperPort", vbNullString) = recSumPort2.Text
                    oPacket.Value("DriverSettings\HyperUnitOffset", vbNullString) = recSumUnit2.Text
                    ' Len is used as a Boolean here, so any non-empty IP counts as True.
                    If Len(oPacket.Value("DriverSettings\HyperIp", vbNullString)) Then
                        If Len(sTag) Then
                            oRes = gSession.dbSet(sTable, New dbFilter("Id", sTag), oPacket)
                        Else
                            oRes = gSession.dbCreate(sTable, oPacket)
                            sTag = oRes.Value("Id", vbNullString)
                        End If
                    Else
                        If Len(sTag) Then
                            oRes = gSession.dbDelete(sTable, New dbFilter("Id", sTag))
                        End If
                    End If

                    sTag = recSumServer3.Tag
                    oPacket.Value("DriverSettings\HyperIp", vbNullString) = recSumServer3.Text
                    oPacket.Value("DriverSettings\HyperPort", vbNullString) = recSumPort3.Text
                    oPacket.Value("DriverSettings\HyperUnitOffset", vbNullString) = recSumUnit3.Text
                    If Len(oPacket.Value("DriverSettings\HyperIp", vbNullString)) Then
                        If Len(sTag) Then
                            oRes = gSession.dbSet(sTable, New dbFilter("Id", sTag), oPacket)
                        Else
                            oRes = gSession.dbCreate(sTable, oPacket)
                            sTag = oRes.Value("Id", vbNullString)
                        End If
                    Else
                        If Len(sTag) Then
                            oRes = gSession.dbDelete(sTable, New dbFilter("Id", sTag))
                        End If
                    End If

                    sTag = recSumServer4.Tag
                    oPacket.Value("DriverSettings\HyperIp", vbNullString) = recSumServer4.Text
                    oPacket.Value("DriverSettings\HyperPort", vbNullString) = recSumPort4.Text
                    oPacket.Value("DriverSettings\HyperUnitOffset", vbNullString) = recSumUnit4.Text
                    If Len(oPacket.Value("DriverSettings\HyperIp", vbNullString)) Then
                        If Len(sTag) Then
                            oRes = gSession.dbSet(sTable, New dbFilter("Id", sTag), oPacket)
                        Else
                            oRes = gSession.dbCreate(sTable, oPacket)
                            sTag = oRes.Value("Id", vbNullString)
                        End If
                    Else
                        If Len(sTag) Then
                            oRes = gSession.dbDelete(sTable, New dbFilter("Id", sTag))
                        End If
                    End If

                    ' Restores the main recorder's Id and loads server 1 into the packet. The
                    ' common write after the Select then saves it like any other page.
                    sTag = recSave.Tag
                    oPacket.Value("DriverSettings\HyperIp", vbNullString) = recSumServer.Text
                    oPacket.Value("DriverSettings\HyperPort", vbNullString) = recSumPort.Text
                    oPacket.Value("DriverSettings\HyperUnitOffset", vbNullString) = recSumUnit.Text

                Case "SENSE"
                    oPacket.Value("DriverSettings\SenseIp", vbNullString) = recRetServer.Text
                    oPacket.Value("DriverSettings\SensePort", vbNullString) = recRetPort.Text
                    oPacket.Value("DriverSettings\SenseUser", vbNullString) = recRetUser.Text
                    oPacket.Value("DriverSettings\SensePassword", vbNullString) = recRetPassword.Text

                Case "EYESDN"
                    ' Only channel boxes that are filled in produce a Box entry, and they are
                    ' numbered in order. If only the second and fourth are filled, Box2 gets Box=1
                    ' and Box4 gets Box=2, while the sub-packet names keep their slot numbers.
                    iCount = 1
                    oPacket.Value("DriverSettings\RecPath", vbNullString) = recInnPath.Text
                    oPacket.Value("DriverSettings\FilenameFormat", vbNullString) = recInnFormat.Text
                    If Len(recInnChannels.Text) > 0 Then
                        oPacket.SubPacket("DriverSettings\Boxes\Box1", True).Attribute("Box", vbNullString) = iCount
                        iCount += 1
                        oPacket.SubPacket("DriverSettings\Boxes\Box1", True).Attribute("Channels", vbNullString) = recInnChannels.Text
                    End If
                    If Len(recInnChannels2.Text) > 0 Then
                        oPacket.SubPacket("DriverSettings\Boxes\Box2", True).Attribute("Box", vbNullString) = iCount
                        iCount += 1
                        oPacket.SubPacket("DriverSettings\Boxes\Box2", True).Attribute("Channels", vbNullString) = recInnChannels2.Text
                    End If
                    If Len(recInnChannels3.Text) > 0 Then
                        oPacket.SubPacket("DriverSettings\Boxes\Box3", True).Attribute("Box", vbNullString) = iCount
                        iCount += 1
                        oPacket.SubPacket("DriverSettings\Boxes\Box3", True).Attribute("Channels", vbNullString) = recInnChannels3.Text
                    End If
                    If Len(recInnChannels4.Text) > 0 Then
                        oPacket.SubPacket("DriverSettings\Boxes\Box4", True).Attribute("Box", vbNullString) = iCount
                        iCount += 1
                        oPacket.SubPacket("DriverSettings\Boxes\Box4", True).Attribute("Channels", vbNullString) = recInnChannels4.Text
                    End If
                    ' A new GUID is written into the driver settings on every EYESDN save.
                    oPacket.Value("DriverSettings\Random", vbNullString) = GetGuid(False)
            End Select


        '********************************************************************************************************************************************

        Case Else
            ' Any other control wired to this handler skips the write and goes straight to the
            ' wizard and redraw logic with an empty sTag.
            GoTo SkipSave
    End Select

    ' The common write: a non-empty Tag updates the record with that Id, and an empty Tag creates
    ' a record of class sClass. The created Id then replaces sTag for the redraw and the refresh
    ' that follow.
    If Len(sTag) Then
        oRes = gSession.dbSet(sTable, New dbFilter("Id", sTag), oPacket, oOptions)
    Else
        oPacket.Value("ClassType", vbNullString) = sClass
        oRes = gSession.dbCreate(sTable, oPacket)
        sTag = oRes.Value("Id", vbNullString)
        ' The first record created while gWizardEquipId is empty becomes the wizard's equipment
        ' Id.
        If Len(gWizardEquipId) = 0 Then gWizardEquipId = sTag
    End If
    ' A failed write is shown and leaves the page unsaved. LIC writes no table.
    If Len(sTable) > 0 AndAlso Not oRes.Success Then MsgBox(oRes.ErrorText, MsgBoxStyle.Exclamation, gAppDisplayName) : Exit Sub

SkipSave:
    ' In wizard mode a successful save clears the dirty flag and moves to the next panel instead
    ' of redrawing.
    If bWizard Then
        bDirty = False
        ' The PBX step takes two clicks. The first starts the service named by the equipment Id,
        ' redisplays the PBX panel and relabels the button "&Next". A second click with that
        ' caption falls through and advances to the device panel. The early exit also skips
        ' SiteRefresh.
        If UCase(sender.name) = "PBXSAVE" And sender.text <> QT("&Next", True, "", "") Then
            oRes = gSession.dbCommand("SESSION", "StartService", New dbPacket("Packet", "Service=" & sTag))
            ShowWizardPanel("PBX")
            pbxSave.Text = QT("&Next", True, "", "")
            pbxSave.Image = My.Resources.Next16
            pbxCancel.Image = My.Resources.Back16
            Exit Sub
        End If
        ' Wizard order: licence, then site, then PBX, then devices.
        Select Case UCase(Mid(sender.name, 1, 3))
            Case "LIC"
                ShowWizardPanel("SITE")
            Case "SIT"
                If Len(gWizardEquipId) = 0 Then gWizardEquipId = sTag
                ShowWizardPanel("PBX")
            Case "PBX"
                ShowWizardPanel("DEVICESDE")
            Case "MES"

        End Select
    Else
        ' Outside the wizard, the page is redrawn for the saved record Id before the dirty flag is
        ' cleared.
        DrawPage("", sTag)
        bDirty = False
    End If

    ' Only site and PBX saves refresh the site view. They pass the written packet with the
    ' sender's name added.
    If UCase(sender.name) = "SITESAVE" Or UCase(sender.name) = "PBXSAVE" Then
        oPacket.Value("Sender", vbNullString) = sender.name
        SiteRefresh(sTag, oPacket)
    End If
    Exit Sub
EH:
    ' The error text names this handler as its origin.
    DealError(Err.Description & "  @  frmMain.Save_Click")
    ' The handler ends here and leaves the page in its unsaved state.
    Exit Sub
End Sub


End Class
