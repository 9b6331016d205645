' DrawPage fills one configuration page of the main form from the session's data store, chosen by
' a page key, and an empty key redraws the page shown last. Each case reads one or more records
' with gSession.dbGet, and most status pages first register a State/Text monitor with dbMonitor.
' It copies field values into the page's controls and stores the record id in that page's save
' button Tag, so the save handlers can tell a new object from an existing one. Visibility and
' enabled state come from globals such as bWizard, gRunAsMdi, gTapiConfig, gShowTenants and
' branding text. After any case, or an unknown key, bDirty is cleared.
Imports UCApp
Imports UCBase
Imports UCClient

Partial Public Class frmMain
    Inherits Form

    ' Show the required page for the PBX
    Sub DrawPage(ByVal sPage As String,
                 ByVal sId As String)
        ' The error handler sits above the body and the next line jumps past it, so it only runs
        ' when a runtime error occurs.
        On Error GoTo ErrorHandler
        GoTo StartPage
ErrorHandler:
        ' The method name is appended to the error text so that DealError's report shows where the
        ' failure happened.
        DealError(Err.Description & "  @  frmMain.DrawPage")
        ' Resume Next continues with the statement after the one that failed. A failed lookup or
        ' control update therefore leaves that one control unchanged, and the rest of the page is
        ' still drawn.
        Resume Next
StartPage:

        ' Static keeps this value between calls on the form, which lets a caller redraw the
        ' current page for another id without naming the page again.
        Static sLastPage As String = ""
        Dim dsEquip As dbResult
        Dim dsLic As dbResult
        Dim dsSysPage As dbResult
        Dim dsAlloc As dbResult
        Dim sTemp As String
        Dim dbItem As dbPacket
        Dim sAddress As String
        Dim bRemote As Boolean
        Dim bSingle As Boolean
        Dim sDirMode As String
        Dim sValues As String
        Dim dbFilter As dbFilter
        Dim sRecording As String

        ' Example: after DrawPage("PBX", "7"), a call to DrawPage("", "9") takes the PBX case
        ' again for id 9.
        If Len(sPage) = 0 Then
            sPage = sLastPage
        End If
        ' This is stored before the Select, so even an unknown key becomes the page that an empty
        ' key repeats later.
        sLastPage = sPage

        ' There is no Case Else, so an unrecognised key changes no controls and only updates
        ' sLastPage and bDirty.
        Select Case sPage
            ' The tenant page reuses the licensing layout. The recursive call sets sLastPage to
            ' "LICENSING", so it is put back to "TENANT" afterwards, and a later redraw with an
            ' empty key comes through this case again.
            Case Is = "TENANT"
                ' The id is passed empty because the licensing case reads fixed system records and
                ' ignores sId.
                DrawPage("LICENSING", "")
                sLastPage = "TENANT"

            Case Is = "SITE"
                ' The connection test button is hidden while running as a wizard, and it is
                ' enabled again further down in this case.
                siteTest.Visible = Not bWizard

                ' Load data
                dsEquip = gSession.dbGet("EQUIPMENT", New dbFilter("Id", sId))

                ' Save argument globally to identify new or existing object, since field may be disabled and blank
                siteSave.Tag = sId
                ' A stored country id takes precedence. Only when it is empty is the stored
                ' country text used, falling back to gDefaultCountry.
                sTemp = dsEquip.FirstEntity.Value("LocationCountryId")
                If Len(sTemp) > 0 Then
                    ' SetComboId selects by id, whereas the fallback below uses SetComboText to
                    ' match the displayed text, which covers records that only hold the name.
                    SetComboId(siteCountry, sTemp)
                Else
                    SetComboText(siteCountry, dsEquip.FirstEntity.Value("LocationCountry", gDefaultCountry))
                End If

                ' This only acts when the area list holds exactly one item that is not selected
                ' yet. With several items, the selection is left to the id or text lookup below.
                If siteArea.SelectedIndex <> 0 AndAlso siteArea.Items.Count = 1 Then
                    siteArea.SelectedIndex = 0  ' Make clear to user that he should select an area
                End If

                ' Areas follow the same id-then-text order as countries, but the text fallback is
                ' empty, so no area is forced when the record has neither value.
                sTemp = dsEquip.FirstEntity.Value("LocationAreaId")
                If Len(sTemp) > 0 Then
                    SetComboId(siteArea, sTemp)
                Else
                    SetComboText(siteArea, dsEquip.FirstEntity.Value("LocationArea", ""))
                End If

                ' The language goes through a fallback chain: the stored value or
                ' gDefaultLanguage, then the fixed id "ENGLISHUK", then the text of the first list
                ' item. The combo therefore ends up showing some entry whenever its list has
                ' items.
                SetComboId(siteLanguage, dsEquip.FirstEntity.Value("Language", gDefaultLanguage))
                ' SelectedIndex stays -1 when SetComboId finds no item with the requested id.
                If siteLanguage.SelectedIndex = -1 Then
                    ' To prevent incorrect language values
                    SetComboId(siteLanguage, "ENGLISHUK")
                    ' This is reached only when the fixed id is also missing from the list. With
                    ' an empty list, Items(0) raises an error and the handler skips this line.
                    If siteLanguage.SelectedIndex = -1 Then
                        ' To prevent engine crashing
                        siteLanguage.Text = siteLanguage.Items(0).ToString
                    End If
                End If

                ' A record without a Name, as for a new site, shows the placeholder text instead
                ' of an empty box.
                siteName.Text = dsEquip.FirstEntity.Value("Name", QT("(New site)"))

                ' Federation settings
                siteInter.Text = dsEquip.FirstEntity.Value("Intersite")
                ' LocalAreas and Intersite are loaded as raw text, with no parsing here.
                siteLocal.Text = dsEquip.FirstEntity.Value("LocalAreas")
                ' When the field is absent the default "0" is used, so the checkbox starts
                ' unchecked for new sites.
                siteTapi.Checked = IsTrue(dsEquip.FirstEntity.Value("TapiRules", "0"))

                ' Enable/Disable buttons
                siteButtons.Enabled = bWizard

                ' Remove available when not running as wizard or mdi
                siteRemove.Enabled = Len(sId) > 1
                ' Remove is shown only when all three modes are off: not a wizard, not MDI and not
                ' TAPI configuration. It is enabled only for an id longer than one character, so
                ' an empty id, which marks a new site, cannot be removed.
                siteRemove.Visible = (Not bWizard) And (Not gRunAsMdi) And (Not gTapiConfig)

                ' FEATURE: 4039
                ' Tenants
                ' Load data
                lcmbTenant.Text = QT("&Tenant", True) & " " & QT("(Default)") & ":"

                ' The list is cleared on every draw so that repeated visits do not add duplicate
                ' tenants.
                siteTenantId.Items.Clear()
                ' When gShowTenants is off, the tenant combo stays empty and hidden, and the
                ' record's TenantId is not loaded into it.
                If gShowTenants Then
                    ' This leading entry carries an empty Id, so equipment with no TenantId has a
                    ' matching item to select.
                    dbItem = New dbPacket("Tenant")
                    dbItem.Value("Id") = ""
                    dbItem.Value("Name") = QT("(None)")
                    dbItem.ToStringName = "Name"
                    siteTenantId.Items.Add(dbItem)

                    ' ToStringName is set on the shared gTenants packets themselves each time, so
                    ' that the combo shows their Name field.
                    For Each dbItem In gTenants
                        dbItem.ToStringName = "Name"
                        siteTenantId.Items.Add(dbItem)
                    Next
                    ' SetComboId matches the equipment's TenantId against the Id of the entries
                    ' added above, including the empty one.
                    SetComboId(siteTenantId, dsEquip.FirstEntity.Value("TenantId"))

                    lcmbTenant.Visible = True
                    siteTenantId.Visible = True
                Else
                    lcmbTenant.Visible = False
                    siteTenantId.Visible = False
                End If  ' (gShowTenants)

                ' Enable/disable functions
                siteTest.Enabled = True

                ' Always finish with the focus for user feedback
                siteName.Focus()

            ' Advanced settings are read from the same EQUIPMENT record as the site page, looked
            ' up by sId.
            Case Is = "ADVANCED"
                ' Load data
                dsEquip = gSession.dbGet("EQUIPMENT", New dbFilter("Id", sId))

                ' Save argument globally to identify new or existing object, since field may be disabled and blank
                advSave.Tag = sId

                ' Load data
                advDISA.Text = dsEquip.FirstEntity.Value("DISA")
                ' These text fields take the stored values as they are, and a missing field is
                ' read without a default argument.
                advPublicIP.Text = dsEquip.FirstEntity.Value("PublicIP")
                advRegisterTimer.Text = dsEquip.FirstEntity.Value("RegisterTimer")
                advDomain.Text = dsEquip.FirstEntity.Value("Domain")
                ' AAMode defaults to the number 0 rather than a string, so a missing value leaves
                ' the box unchecked.
                advAAMode.Checked = IsTrue(dsEquip.FirstEntity.Value("AAMode", 0))

                ' Feature 3344: Panasonic internal PAS
                advPnlPanasonic.Visible = InStr(dsEquip.FirstEntity.Value("PbxType"), "Panasonic", CompareMethod.Text) <> 0

                ' Put focus always on first edit for user feedback
                advDISA.Focus()

            Case Is = "TAPIOPTIONS"
                ' Remember current sub-page for change of equipment
                sLastPage = "TAPIOPTIONS"

                ' This page reads a single fixed SYSTEMPAGE record with Id "TAPIOPTIONS" whatever
                ' sId holds, and that id is also what goes into the save Tag.
                dsSysPage = gSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "TAPIOPTIONS"))

                tapSave.Tag = "TAPIOPTIONS"
                tapiSerial.Text = dsSysPage.FirstEntity.Value("Serial", "")
                tapNumberName.Checked = IsTrue(dsSysPage.FirstEntity.Value("NumberAsName"))
                tapRepresentTransfer.Checked = IsTrue(dsSysPage.FirstEntity.Value("NewTransfer"))

                ' Only the "SERVICECHECK" licensing brand sets gUseServiceRelease. Every other
                ' brand hides the first options panel and moves the second up to its top so no gap
                ' is left. Nothing in this method makes the first panel visible again.
                Select Case GetBrandingText("Licensing")
                    Case "SERVICECHECK"
                        gUseServiceRelease = True
                    Case Else
                        pnlTapiOptions1.Visible = False
                        pnlTapiOptions2.Top = pnlTapiOptions1.Top

                End Select

                ' Enable/disable buttons
                tapButtons.Enabled = False

            ' Three reads supply this page: licensee details, licence values, and the allocation
            ' of all licences, which GetLicense uses for each grid row.
            Case Is = "LICENSING"
                ' Load data
                dsSysPage = gSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "REGISTRATION"))       ' Licensee info
                dsLic = gSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "LICENSE"))                ' Licence info
                dsAlloc = gSession.dbGet("LICENSEALLOCATION", New dbFilter("All"))                 ' Licence remaining info

                ' When the registration read fails, the text boxes keep their earlier contents and
                ' m_Registered keeps its previous value, because it is a form field and is not
                ' reset here.
                If dsSysPage.Success Then
                    ' A system counts as registered exactly when its stored Serial is non-empty.
                    m_Registered = (Len(dsSysPage.FirstEntity.Value("Serial")) > 0)

                    ' Feature 2945: Different ID than customer
                    licCustomer.Text = dsSysPage.FirstEntity.Value("Customer")
                    ' NOTE: IN CASE SOMETHING GOES WRONG WITH THE ADDRESS DATABASE STRUCTURE DO THE FOLLOWING TO SURVIVE
                    sAddress = dsSysPage.FirstEntity.Value("Address")
                    ' Street
                    licAddress.Text = Strings.Left(sAddress, InStr(sAddress & vbCrLf, vbCrLf) - 1)
                    ' Street 2
                    licAddress2.Text = dsSysPage.FirstEntity.Value("Address2", "")
                    ' vbCrLf is appended before searching so that InStr always finds a break, and
                    ' Mid then skips the two break characters. Example: "1 Main St" + CrLf +
                    ' "Springfield" + CrLf + "12345" gives street "1 Main St" and leaves
                    ' "Springfield" + CrLf + "12345". A single-line address yields the whole
                    ' string as street and an empty remainder.
                    sAddress = Mid$(sAddress, InStr(sAddress & vbCrLf, vbCrLf) + 2)
                    ' Town
                    licTown.Text = dsSysPage.FirstEntity.Value("Town", sAddress)
                    ' Province
                    licProvince.Text = dsSysPage.FirstEntity.Value("Province")
                    ' The next line is stripped the same way. In the example only "12345" remains,
                    ' and it becomes the PostalCode fallback. The Town fallback above is the whole
                    ' remainder at that point, not just its first line.
                    sAddress = Mid$(sAddress, InStr(sAddress & vbCrLf, vbCrLf) + 2)
                    ' Postalcode
                    licPostalcode.Text = dsSysPage.FirstEntity.Value("PostalCode", sAddress)
                    ' Country
                    licCountry.Text = dsSysPage.FirstEntity.Value("Country")
                    ' Contact
                    licContact.Text = dsSysPage.FirstEntity.Value("Contact")
                    ' Email
                    licEmail.Text = dsSysPage.FirstEntity.Value("Email")
                    ' Contact details are loaded as stored, without defaults, so missing fields
                    ' show empty.
                    licTelephone.Text = dsSysPage.FirstEntity.Value("Telephone")

                    licSerial.Text = dsSysPage.FirstEntity.Value("Serial")
                    licMaintName.Text = dsSysPage.FirstEntity.Value("Maintainer")
                    licPbxMac.Text = dsSysPage.FirstEntity.Value("PbxMac")
                End If

                ' The licence grid and the registered panel are visible only for a registered
                ' system. Release additionally needs a serial in the text box.
                grdLicenses.Visible = m_Registered
                licRelease.Visible = m_Registered And Len(licSerial.Text) > 0
                pnlRegistered.Visible = m_Registered
                pnlNotRegistered.Visible = Not m_Registered

                ' Once registered, the licensee details are locked. The country selector is
                ' disabled instead of made read-only.
                licAddress.ReadOnly = m_Registered
                licAddress2.ReadOnly = m_Registered
                licTown.ReadOnly = m_Registered
                licProvince.ReadOnly = m_Registered
                licPostalcode.ReadOnly = m_Registered
                licContact.ReadOnly = m_Registered
                licCustomer.ReadOnly = m_Registered
                licTelephone.ReadOnly = m_Registered
                licCountry.Enabled = Not m_Registered
                licEmail.ReadOnly = m_Registered
                licSerial.ReadOnly = m_Registered
                licMaintName.ReadOnly = m_Registered
                licPbxMac.ReadOnly = m_Registered

                ' The layout, the button captions and the tooltips all switch on the same flag. A
                ' later draw with the other state overwrites each of them, except that licRelease
                ' and licRegisterTrial each get a tooltip only in their own branch.
                If m_Registered Then
                    ' Registered system
                    licRegisterWeb.Text = QT("&Refresh licenses", True)

                    ' Give most place to license box
                    pnlSerial.Height = Me.Height - pnlSerial.Top - IIf(bWizard, 90, 76)
                    ' The panel fills the form below its top, minus 90 in wizard mode or 76
                    ' otherwise. Example: form height 600, panel top 200, not a wizard gives 600 -
                    ' 200 - 76 = 324 for the panel and 324 - 104 = 220 for the grid.
                    grdLicenses.Height = pnlSerial.Height - 104
                    ' Anchoring on all four sides makes the enlarged panel follow later form
                    ' resizes, whereas the unregistered layout keeps a fixed height of 98 and is
                    ' anchored only at the top.
                    pnlSerial.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

                    ToolTip1.SetToolTip(licRegisterWeb, QT("Use this option if your serial number has been upgraded to include additional licenses and you have a working internet connection."))
                    ToolTip1.SetToolTip(licRelease, QT("Use this option if you want to move the licenses to a new server."))
                    ToolTip1.SetToolTip(licRegisterPhone, QT("Use this option if your serial number has been upgraded to include additional licenses but you do not have a working internet connection."))
                Else
                    ' Unregistered system
                    licRegisterWeb.Text = QT("Register &online", True)
                    ' The unregistered panel only needs room for the serial entry, because the
                    ' licence grid is hidden in this state.
                    pnlSerial.Height = 98
                    pnlSerial.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

                    ToolTip1.SetToolTip(licRegisterWeb, QT("Use this option if you have received a serial number and you have a working internet connection."))
                    ToolTip1.SetToolTip(licRegisterTrial, QT("Use this option if you do not have a serial number but would like to try the software."))
                    ToolTip1.SetToolTip(licRegisterPhone, QT("Use this option if you have received a serial number but do not have a working internet connection."))
                End If
                ' This remains the same
                licRegisterPhone.Text = QT("Manual &registration", True)

                ' Enable or disable register button
                lic_TextChanged(Nothing, Nothing)

                ' Rows are cleared before the rebuild below so that each draw shows only the
                ' current licence list.
                grdLicenses.Rows.Clear()
                ' On a failed licence read, gLicenses keeps whatever it held before. The check
                ' below then replaces it only if it is Nothing or invalid.
                If dsLic.Success Then
                    gLicenses = dsLic.FirstEntity

                End If

                ' 4943: In Tenant flavor, the license allocation is mandatory, so all licenses must be allocated
                If gTenantId = "*" Then
                    ' The header is changed only for the "*" tenant id, and nothing here changes
                    ' it back.
                    colLicenseUsed.HeaderText = QT("Allocated")
                End If

                ' Just in case, leave must have members to not screw up
                If gLicenses Is Nothing OrElse (Not gLicenses.Valid) Then gLicenses = New dbPacket("Values")
                ' The list is upper-cased so that the checks below are case-insensitive. A value
                ' of "*" shows every row.
                sValues = UCase$(GetBrandingText("CONFIGLICENCES", "CLIENT,CRM,TAPI,SDK,PBX,VERSION,ASSURANCE,TENANT"))
                ' Internally, all keynames were called "Values", since v1.10013
                gLicenses.Rename("Values")

                ' Add lines in nice order
                If (InStr(sValues, "CLIENT") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("CLIENT", gLicenses, dsAlloc.Entities))
                ' InStr returns a position, 0 when absent, and Or with the Boolean test is nonzero
                ' when either applies, so a substring match is enough. The default list gives
                ' eight rows, in the order of these checks rather than the list's order: CLIENT,
                ' CRM, TAPI, SDK, PBX, VERSION, ASSURANCE and TENANT.
                If (InStr(sValues, "OUTLOOK") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("OUTLOOK", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "PRESENCE") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("PRESENCE", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "CRM") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("CRM", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "ADVANCED") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("ADVANCED", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "OPERATOR") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("OPERATOR", gLicenses, dsAlloc.Entities))
                ' gBeta adds the softphone row even when the branding list does not name it.
                If (InStr(sValues, "SOFTPHONE") Or (sValues = "*") Or gBeta) Then grdLicenses.Rows.Add(GetLicense("SOFTPHONE", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "VIRTUAL") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("VIRTUAL", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "MOBILE") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("MOBILE", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "OCS") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("OCS", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "PXP") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("PXP", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "DIRECTORY") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("DIRECTORY", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "CALENDAR") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("CALENDAR", gLicenses, dsAlloc.Entities))
                ' This checks the shorter "TAP", so a list naming "TAPI" matches it, and the row
                ' itself is built for "TAPI".
                If (InStr(sValues, "TAP") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("TAPI", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "SDK") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("SDK", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "MATCHING") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("MATCHING", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "PBX") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("PBX", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "FED") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("FED", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "ACD") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("ACD", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "VERSION") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("VERSION", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "ASSURANCE") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("ASSURANCE", gLicenses, dsAlloc.Entities))
                If (InStr(sValues, "TENANT") Or (sValues = "*")) Then grdLicenses.Rows.Add(GetLicense("TENANT", gLicenses, dsAlloc.Entities))
                ' Like softphone, charting is forced in whenever gBeta is set.
                If (InStr(sValues, "CHARTING") Or (sValues = "*") Or gBeta) Then grdLicenses.Rows.Add(GetLicense("CHARTING", gLicenses, dsAlloc.Entities))

            ' The monitor for State and Text is registered first, and the full record including
            ' State is read afterwards for display.
            Case Is = "PBX"
                ' Get latest data from monitoring
                dsEquip = gSession.dbMonitor(
                                                "EQUIPMENT",
                                                "PBX-STATE",
                                                New dbFilter("Id", sId),
                                                New dbEvents("State,Text"),
                                                New dbFields("State,Text"))

                ' Get data to display
                dsEquip = gSession.dbGet("EQUIPMENT", New dbFilter("Id", sId), New dbFields("All,State"))

                ' Update button states
                State_Updated("PBX", dsEquip.FirstEntity)

                ' Equipment marked Remote is shown but cannot be edited, because the whole panel
                ' is disabled.
                bRemote = IsTrue(dsEquip.FirstEntity.Value("Remote"))
                pnlPBX.Enabled = Not bRemote

                ' Make sure the log makes sense
                If pbxSave.Tag & "" <> sId Then pbxLog_DoubleClick(Nothing, Nothing)

                ' The Tag is overwritten only after the comparison just above. That comparison
                ' clears the log only when a different piece of equipment is shown, not on a
                ' redraw of the same one.
                pbxSave.Tag = sId
                ' The service name rides in the button's Tag, and the button is enabled only when
                ' a service name exists.
                pbxStopStart.Tag = dsEquip.FirstEntity.Value("Service")
                pbxStopStart.Enabled = (Len(pbxStopStart.Tag) > 0)

                ' Using the branding array for the special TAPI build
                Select Case GetBrandingText("ConfigSections")
                    ' Under the TAPI branding the Tag is forced to "RESTART" and the button
                    ' enabled regardless of the stored service, so it always works as a restart.
                    Case Is = "TAPI"
                        ' Add initialization of TAPI when clicking on Restart, force the button because clear equipment id
                        pbxStopStart.Tag = "RESTART"
                        pbxStopStart.Enabled = True

                        ' Adjust Stop/Start button
                        pbxStopStart.Text = QT("&Restart", True)
                End Select

                ' AutoCreate defaults to "1", so new equipment starts checked, but a disabled
                ' checkbox is always cleared.
                pbxAutoCreate.Checked = IsTrue(dsEquip.FirstEntity.Value("AutoCreate", "1"))
                If Not pbxAutoCreate.Enabled Then pbxAutoCreate.Checked = False
                pbxMUX.Checked = IsTrue(dsEquip.FirstEntity.Value("UseMux", ""))
                ' The raw stored UseMux value is kept in the Tag next to the checkbox state.
                pbxMUX.Tag = dsEquip.FirstEntity.Value("UseMux", "")
                pbxIP.Text = dsEquip.FirstEntity.Value("IP")
                ' Two ipaddresses don't work for PBS, nor for labs @home (only one lab pc with mac address to all subnets)
                pbxIP2.Text = dsEquip.FirstEntity.Value("IP2")
                pbxPort.Text = dsEquip.FirstEntity.Value("Port")
                pbxTrunk.Text = dsEquip.FirstEntity.Value("TrunkAccess")
                pbxTrunkLength.Text = dsEquip.FirstEntity.Value("TrunkLength")
                pbxUser.Text = dsEquip.FirstEntity.Value("User")
                pbxPassword.Text = dsEquip.FirstEntity.Value("Password")
                pbxAwUser.Text = dsEquip.FirstEntity.Value("AdminUser")
                pbxAwPassword.Text = dsEquip.FirstEntity.Value("AdminPassword")

                ' A branding ConfigPbxType value overrides the stored PbxName, which is passed as
                ' the fallback. While that branding value is set, the type combo and its label are
                ' hidden so the forced type cannot be changed.
                SetComboText(pbxType, GetBrandingText("ConfigPbxType", dsEquip.FirstEntity.Value("PbxName")))
                pbxType.Visible = (Len(GetBrandingText("ConfigPbxType")) = 0)
                Label19.Visible = (Len(GetBrandingText("ConfigPbxType")) = 0)

                ' When the stored name matches no list entry, two known stored spellings are
                ' mapped to their entries in the list. Any other unmatched name is appended to the
                ' list by the next statement.
                If pbxType.SelectedIndex = -1 And Len(dsEquip.FirstEntity.Value("PbxName")) > 0 Then
                    ' SOLVIMEX IP EDGE takes the place of SOLVIMEXIP Edge which is only for Solvimex IP hot desk
                    Select Case UCase(dsEquip.FirstEntity.Value("PbxName"))
                        Case "SOLVIMEX CIX"
                            SetComboText(pbxType, "Solvimex Strata CIX")

                        Case "SOLVIMEX IP EDGE"
                            SetComboText(pbxType, "Solvimex IPedge")

                    End Select
                End If

                ' If after db load, the index is still -1, then add to list
                If pbxType.SelectedIndex = -1 Then pbxType.Items.Add(dsEquip.FirstEntity.Value("PbxName")) : pbxType.SelectedIndex = pbxType.Items.Count - 1

                ' The trunk range is shown as stored text, and no check of first against last is
                ' made here.
                pbxFirstTrunk.Text = dsEquip.FirstEntity.Value("FirstTrunk")
                pbxLastTrunk.Text = dsEquip.FirstEntity.Value("LastTrunk")

                ' Avaya
                pbxTsapiServer.Text = dsEquip.FirstEntity.Value("TsapiServer")
                ' These fields are loaded without defaults, so they stay empty for equipment that
                ' does not use them.
                pbxTsapiStream.Text = dsEquip.FirstEntity.Value("TsapiStream")
                pbxTsapiUser.Text = dsEquip.FirstEntity.Value("TsapiUser")
                pbxTsapiPassword.Text = dsEquip.FirstEntity.Value("TsapiPassword")

                ' Demo
                pbxDemoAuto.Checked = IsTrue(dsEquip.FirstEntity.Value("UseGenerator", "0"))
                ' The demo fields are only filled here and are not hidden or validated in this
                ' case.
                pbxDemoDuration.Text = dsEquip.FirstEntity.Value("Duration")
                pbxDemoExts.Text = dsEquip.FirstEntity.Value("DemoExts")
                pbxDemoNumbers.Text = dsEquip.FirstEntity.Value("DemoNumbers")

                ' Fake fastcall bug
                pbxFastDevs.Text = dsEquip.FirstEntity.Value("FastcallDevices")

                ' Version
                pbxVersion.Items.Clear()
                ' The version list is rebuilt on each draw from two fixed items with Id 4 and Id
                ' 5, and the stored Version value is then selected by id.
                dbItem = New dbPacket("Item", "Id=4,Name=" & QT("Version <1> or earlier", False, 4))
                dbItem.ToStringName = "Name"
                pbxVersion.Items.Add(dbItem)
                dbItem = New dbPacket("Item", "Id=5,Name=" & QT("Version <1> or later", False, 5))
                dbItem.ToStringName = "Name"
                pbxVersion.Items.Add(dbItem)
                SetComboId(pbxVersion, dsEquip.FirstEntity.Value("Version", "Version4"))

                ' Directory Mode
                pbxDirMode.Items.Clear()
                ' Each comma-separated branding entry becomes one item whose Id is the entry
                ' itself. Split always returns at least one element, so the list is never empty.
                sValues = GetBrandingText("DirectoryModes", "Group,Enterprise")
                ' bSingle ends up reflecting only the last entry, because each other entry resets
                ' it. For example, "Group,Single" gives True, while "Single,Group" gives False.
                bSingle = False
                For Each sDirMode In sValues.Split(",")
                    dbItem = New dbPacket("Item", "Id=" & sDirMode)
                    If UCase$(sDirMode) = "SINGLE" Then
                        lPbxDirMode.Text = QT("&Mode:", True)
                        dbItem.Value("Name") = QT("Single user")
                        bSingle = True
                    Else
                        ' Entries other than Single are displayed under their id in Proper case.
                        dbItem.Value("Name") = QT(Proper(sDirMode))
                        bSingle = False
                    End If
                    dbItem.ToStringName = "Name"
                    pbxDirMode.Items.Add(dbItem)
                Next
                ' A branding DirectoryMode overrides the stored one. If no item matches, the next
                ' line selects the first item.
                SetComboId(pbxDirMode, GetBrandingText("DirectoryMode", dsEquip.FirstEntity.Value("DirectoryMode", "xxx")))
                pbxDirMode.SelectedIndex = Math.Max(pbxDirMode.SelectedIndex, 0)
                ' With only one mode there is nothing to choose, so the combo is hidden.
                pbxDirMode.Visible = (pbxDirMode.Items.Count > 1)
                ' The Tag keeps the mode id and the user name that were loaded, so later code can
                ' compare them against the user's changes.
                pbxDirMode.Tag = pbxDirMode.SelectedItem.Id
                pbxUser.Tag = pbxUser.Text

                ' Single-user mode hides the directory, auto-create and explanation panels, and
                ' nothing in this method shows them again.
                If bSingle Then
                    pnlPbxDirectory.Visible = False
                    pnlPbxAuto.Visible = False
                    pnlPbxExplanation.Visible = False
                End If
                ' Prefill
                pbxDirectoryUser.Text = dsEquip.FirstEntity.Value("DirectoryUser")

                ' Enable/disable button
                pbxButtons.Enabled = bWizard

            ' The recorder page lists all equipment of ClassType "ER" rather than the record for
            ' sId. The sId value is only parked in recType.Tag.
            Case Is = "REC"
                ' Save argument globally to identify new or existing object, since field may be disabled and blank
                recType.Tag = sId
                dbFilter = New dbFilter("ClassType", "ER")
                dsEquip = gSession.dbMonitor(
                                                "EQUIPMENT",
                                                "REC-STATE",
                                                dbFilter,
                                                New dbEvents("State,Text"),
                                                New dbFields("State,Text"))
                ' The same filter object is reused for the monitor and for the read, so both cover
                ' the same set of recorders.
                dsEquip = gSession.dbGet("EQUIPMENT", dbFilter, New dbFields("All,State"))
                State_Updated("REC", dsEquip.FirstEntity)

                ' Fill the Recording Type combobox
                sValues = GetBrandingText("RecordingType", "")
                ' The list is rebuilt on every draw. Its first item has an empty Id, so equipment
                ' with no Recorder value selects it.
                recType.Items.Clear()
                dbItem = New dbPacket("Item", "Id=")
                dbItem.Value("Name") = "(" & QT("None") & ")"
                dbItem.ToStringName = "Name"
                recType.Items.Add(dbItem)
                ' Empty entries are skipped, so an empty branding value leaves only the none item.
                For Each sRecording In sValues.Split(",")
                    If Len(sRecording) Then
                        dbItem = New dbPacket("Item", "Id=" & sRecording)
                        dbItem.ToStringName = "Name"
                        ' Only five recognised ids get a display name and an entry. Any other id
                        ' is built but never added to the list.
                        Select Case UCase$(sRecording)
                            Case Is = "IRL"
                                dbItem.Value("Name") = "4record"
                                recType.Items.Add(dbItem)

                            Case Is = "HYPER"
                                dbItem.Value("Name") = "HyperEngine"
                                recType.Items.Add(dbItem)

                            Case Is = "EYESDN"
                                dbItem.Value("Name") = "BT EVR Lite"
                                recType.Items.Add(dbItem)

                            Case Is = "ONSOFT"
                                dbItem.Value("Name") = "BT Enterprise Voice Recording"
                                recType.Items.Add(dbItem)

                            Case Is = "SENSE"
                                dbItem.Value("Name") = "Sense recorder"
                                recType.Items.Add(dbItem)
                        End Select
                    End If
                Next

                ' Sort multiple recorders of sum equipment, using the unit for that
                dsEquip.Packet.SubPacket("Entities", False).Sort("DriverSettings\HyperUnitOffset", True)

                ' A missing or invalid first recorder is replaced by an empty packet, so the
                ' fields below are filled from a blank record.
                dbItem = dsEquip.FirstEntity
                If dbItem Is Nothing OrElse Not dbItem.Valid Then dbItem = New dbPacket

                ' Save argument globally to identify new or existing object
                recSave.Tag = dbItem.Id

                ' The recorder type and per-recorder settings are all read from paths under
                ' DriverSettings of this first entity.
                SetComboId(recType, dbItem.Value("Recorder"))
                recRetServer.Text = dbItem.Value("DriverSettings\SenseIp")
                recRetPort.Text = dbItem.Value("DriverSettings\SensePort")
                recRetUser.Text = dbItem.Value("DriverSettings\SenseUser")
                recRetPassword.Text = dbItem.Value("DriverSettings\SensePassword")
                recInnPath.Text = dbItem.Value("DriverSettings\RecPath")
                recInnFormat.Text = dbItem.Value("DriverSettings\FilenameFormat")

                ' The channel counts of up to four boxes come from numbered sub-packets, read as
                ' attributes rather than values.
                recInnChannels.Text = dbItem.SubPacket("DriverSettings\Boxes\#1").Attribute("Channels")
                recInnChannels2.Text = dbItem.SubPacket("DriverSettings\Boxes\#2").Attribute("Channels")
                recInnChannels3.Text = dbItem.SubPacket("DriverSettings\Boxes\#3").Attribute("Channels")
                recInnChannels4.Text = dbItem.SubPacket("DriverSettings\Boxes\#4").Attribute("Channels")

                ' The first recorder in HyperUnitOffset order fills the first server row.
                recSumServer.Text = dbItem.Value("DriverSettings\HyperIp")
                recSumPort.Text = dbItem.Value("DriverSettings\HyperPort")
                recSumUnit.Text = dbItem.Value("DriverSettings\HyperUnitOffset")
                ' The entities at positions 1, 2 and 3 fill the second to fourth server rows. Each
                ' row's server Tag keeps that entity's Id for saving.
                dbItem = dsEquip.Entities(1)
                recSumServer2.Text = dbItem.Value("DriverSettings\HyperIp")
                recSumServer2.Tag = dbItem.Id
                recSumPort2.Text = dbItem.Value("DriverSettings\HyperPort")
                recSumUnit2.Text = dbItem.Value("DriverSettings\HyperUnitOffset")
                dbItem = dsEquip.Entities(2)
                recSumServer3.Text = dbItem.Value("DriverSettings\HyperIp")
                recSumServer3.Tag = dbItem.Id
                recSumPort3.Text = dbItem.Value("DriverSettings\HyperPort")
                recSumUnit3.Text = dbItem.Value("DriverSettings\HyperUnitOffset")
                dbItem = dsEquip.Entities(3)
                recSumServer4.Text = dbItem.Value("DriverSettings\HyperIp")
                recSumServer4.Tag = dbItem.Id
                recSumPort4.Text = dbItem.Value("DriverSettings\HyperPort")
                recSumUnit4.Text = dbItem.Value("DriverSettings\HyperUnitOffset")

            ' Federation uses the fixed SYSTEMPAGE record "FEDERATION". The save Tag takes the
            ' record's own Id, not sId.
            Case Is = "FEDERATION"
                ' Get latest data from monitoring
                dsSysPage = gSession.dbMonitor(
                                                "SYSTEMPAGE",
                                                "FEDERATION-STATE",
                                                New dbFilter("Id", "FEDERATION"),
                                                New dbEvents("State,Text"),
                                                New dbFields("State,Text"))

                ' Get data to display
                dsSysPage = gSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "FEDERATION"), New dbFields("All,State"))

                ' Save argument globally to identify new or existing object, since field may be disabled and blank
                fedSave.Tag = dsSysPage.FirstEntity.Id

                ' The status shows the monitored State field, which is empty when absent.
                fedStatus.Text = dsSysPage.FirstEntity.Value("State", "")
                fedDomain.Text = dsSysPage.FirstEntity.Value("Domain", "")
                fedActivate.Checked = IsTrue(dsSysPage.FirstEntity.Value("Active"))

            ' Geolocation has no monitor, and its read asks only for "All" without State.
            Case Is = "GEOLOCATION"
                ' Get data to display
                dsSysPage = gSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "GEOLOCATION"), New dbFields("All"))

                ' Save argument globally to identify new or existing object, since field may be disabled and blank
                geoSave.Tag = dsSysPage.FirstEntity.Id

                geoTextbox.Text = dsSysPage.FirstEntity.Value("Textbox", "")
                geoCheckbox.Checked = IsTrue(dsSysPage.FirstEntity.Value("Checkbox"))

            ' The matching page follows the same monitor-then-read order as federation, for the
            ' record "MATCHING".
            Case Is = "MATCHING"
                ' Get latest data from monitoring
                dsSysPage = gSession.dbMonitor(
                                                "SYSTEMPAGE",
                                                "MATCHING-STATE",
                                                New dbFilter("Id", "MATCHING"),
                                                New dbEvents("State,Text"),
                                                New dbFields("State,Text"))

                ' Get data to display
                dsSysPage = gSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "MATCHING"), New dbFields("All,State"))

                ' Save argument globally to identify new or existing object, since field may be disabled and blank
                matchSave.Tag = dsSysPage.FirstEntity.Id

                matchStatus.Text = dsSysPage.FirstEntity.Value("State", "")
                matchActivate.Checked = IsTrue(dsSysPage.FirstEntity.Value("Active"))
                matchMinimum.Text = dsSysPage.FirstEntity.Value("MinimumMatch", "")
                ' Val gives 0 for "0", for empty text and for non-numeric text such as "abc", so
                ' all of these show as an empty box.
                If Val(matchMinimum.Text) = 0 Then matchMinimum.Text = ""
                matchMinimum.Focus()

                ' Make sure the log makes sense
                matchLog.Items.Clear()
                ' The log restarts on every draw with one line timestamped to tenths of a second,
                ' for example "14:03:27.5".
                matchLog.Items.Add(Format(Now, "HH:mm:ss.f") & "  " & QT("Logging started") & "...")

            Case Is = "ARCHIVE"
                ' Get data to display
                dsSysPage = gSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "ARCHIVE"), New dbFields("All,State"))

                ' Save argument globally to identify new or existing object, since field may be disabled and blank
                archSave.Tag = dsSysPage.FirstEntity.Id

                ' The three retention values are text boxes with empty defaults and are not
                ' validated here.
                archExternalCalls.Text = dsSysPage.FirstEntity.Value("KeepExternalCalls", "")
                archInternalCalls.Text = dsSysPage.FirstEntity.Value("KeepInternalCalls", "")
                archMessages.Text = dsSysPage.FirstEntity.Value("KeepMessages", "")
                archExternalCalls.Focus()

            ' The online page follows the monitor-then-read order for the record "ONLINE".
            Case Is = "ONLINE"
                ' Get latest data from monitoring
                dsSysPage = gSession.dbMonitor(
                                                "SYSTEMPAGE",
                                                "ONLINE-STATE",
                                                New dbFilter("Id", "ONLINE"),
                                                New dbEvents("State,Text"),
                                                New dbFields("State,Text"))

                ' Get data to display
                dsSysPage = gSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "ONLINE"), New dbFields("All,State"))

                ' Save argument globally to identify new or existing object, since field may be disabled and blank
                onlineSave.Tag = dsSysPage.FirstEntity.Id

                ' The online and remote settings come from the same record, each with its own
                ' Active flag and key.
                onlineStatus.Text = dsSysPage.FirstEntity.Value("State", "")
                onlineActivate.Checked = IsTrue(dsSysPage.FirstEntity.Value("Active"))
                onlineKey.Text = dsSysPage.FirstEntity.Value("OnlineKey", "")

                remoteActivate.Checked = IsTrue(dsSysPage.FirstEntity.Value("RemoteActive"))
                remoteKey.Text = dsSysPage.FirstEntity.Value("RemoteKey", "")

                ' Focus goes to the status field, which is the first control on this page.
                onlineStatus.Focus()

            ' The OCS page follows the monitor-then-read order for the record "OCS".
            Case Is = "OCS"
                ' Get latest data from monitoring
                dsSysPage = gSession.dbMonitor(
                                                "SYSTEMPAGE",
                                                "OCS-STATE",
                                                New dbFilter("Id", "OCS"),
                                                New dbEvents("State,Text"),
                                                New dbFields("State,Text"))

                ' Get data to display
                dsSysPage = gSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "OCS"), New dbFields("All,State"))

                ' Save argument globally to identify new or existing object, since field may be disabled and blank
                ocsSave.Tag = dsSysPage.FirstEntity.Id

                ' The status and the E164 and I164 options are read directly from the record.
                ocsStatus.Text = dsSysPage.FirstEntity.Value("State", "")
                ocsActivate.Checked = IsTrue(dsSysPage.FirstEntity.Value("Active"))
                ocsE164.Checked = IsTrue(dsSysPage.FirstEntity.Value("E164"))
                ocsI164.Checked = IsTrue(dsSysPage.FirstEntity.Value("I164"))
                ocsTcpPort.Text = dsSysPage.FirstEntity.Value("TcpPort", "")
                ocsTlsPort.Text = dsSysPage.FirstEntity.Value("TlsPort", "")
                ' The certificate id is kept in the Tag, while the Text shows its name or
                ' "(Default)" when none is stored.
                ocsCertificate.Tag = dsSysPage.FirstEntity.Value("CertificateId", "")
                ocsCertificate.Text = dsSysPage.FirstEntity.Value("Certificate", QT("(Default)"))
                ' As on the matching page, a zero, missing or non-numeric port is shown as an
                ' empty box.
                If Val(ocsTcpPort.Text) = 0 Then ocsTcpPort.Text = ""
                If Val(ocsTlsPort.Text) = 0 Then ocsTlsPort.Text = ""
                ocsTcpPort.Focus()

                ' Make sure the log makes sense
                ocsLog.Items.Clear()
                ' The log is reset with a fresh timestamped first line each time the page is
                ' drawn.
                ocsLog.Items.Add(Format(Now, "HH:mm:ss.f") & "  " & QT("Logging started") & "...")

            ' The page key "PARTNER" maps to the record Id "PARTNERGATEWAY", both for the monitor
            ' and for the read.
            Case Is = "PARTNER"
                ' Get latest data from monitoring
                dsSysPage = gSession.dbMonitor(
                                                "SYSTEMPAGE",
                                                "PARTNER-STATE",
                                                New dbFilter("Id", "PARTNERGATEWAY"),
                                                New dbEvents("State,Text"),
                                                New dbFields("State,Text"))

                ' Get data to display
                dsSysPage = gSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "PARTNERGATEWAY"), New dbFields("All,State"))

                ' Save argument globally to identify new or existing object, since field may be disabled and blank
                parSave.Tag = dsSysPage.FirstEntity.Id

                ' The match and replace texts and both URLs are loaded without defaults.
                parStatus.Text = dsSysPage.FirstEntity.Value("State", "")
                parActivate.Checked = IsTrue(dsSysPage.FirstEntity.Value("Active"))
                parUserIdMatch.Text = dsSysPage.FirstEntity.Value("UserIdMatch")
                parUserIdReplace.Text = dsSysPage.FirstEntity.Value("UserIdReplace")
                parCdcSwitchWebServiceUrl.Text = dsSysPage.FirstEntity.Value("CdcSwitchWebServiceUrl")
                parDefaultCdcWebServiceUrl.Text = dsSysPage.FirstEntity.Value("DefaultCdcWebServiceUrl")
                parUserIdMatch.Focus()

                ' Make sure the log makes sense
                parLog.Items.Clear()
                ' The log is reset with a fresh timestamped first line each time the page is
                ' drawn.
                parLog.Items.Add(Format(Now, "HH:mm:ss.f") & "  " & QT("Logging started") & "...")

            ' Security has no monitor and reads only the "All" fields.
            Case Is = "SECURITY"
                ' Security
                ' Get data to display
                dsSysPage = gSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "SECURITY"), New dbFields("All"))

                ' Save argument globally to identify new or existing object, since field may be disabled and blank
                secSave.Tag = dsSysPage.FirstEntity.Id

                ' The string value is assigned to Checked through VB's implicit conversion, so "1"
                ' checks the box and "0" clears it. With these defaults the local options start on
                ' and the WAN options start off.
                secDynamicCreateLocal.Checked = dsSysPage.FirstEntity.Value("DynamicCreateLocal", "1")
                secAnonymousLocal.Checked = dsSysPage.FirstEntity.Value("AnonymousLocal", "1")
                secDynamicCreateWan.Checked = dsSysPage.FirstEntity.Value("DynamicCreateWan", "0")
                secAnonymousWan.Checked = dsSysPage.FirstEntity.Value("AnonymousWan", "0")

            ' The page key "AD" reads the record Id "USERSYNC".
            Case Is = "AD"
                ' Get latest data from monitoring
                dsSysPage = gSession.dbMonitor(
                                                "SYSTEMPAGE",
                                                "AD-STATE",
                                                New dbFilter("Id", "USERSYNC"),
                                                New dbEvents("State,Text"),
                                                New dbFields("State,Text"))

                ' Get data to display
                dsSysPage = gSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "USERSYNC"), New dbFields("All,State"))

                ' Save argument globally to identify new or existing object, since field may be disabled and blank
                adsSave.Tag = dsSysPage.FirstEntity.Id

                ' The state text is shown translated, unlike the raw State shown on the other
                ' status pages.
                adStatus.Text = QT(dsSysPage.FirstEntity.Value("State", ""))
                ' Gives an option for just EnableADSync
                adActivate.Checked = IsTrue(dsSysPage.FirstEntity.Value("EnableADSync"))
                ' The AdAzure flag drives the second mode option.
                adMode2.Checked = IsTrue(dsSysPage.FirstEntity.Value("AdAzure"))
                adDomain.Text = dsSysPage.FirstEntity.Value("ADDomain", "")
                adUsername.Text = dsSysPage.FirstEntity.Value("ADUsername", "")
                adPassword.Text = dsSysPage.FirstEntity.Value("ADPassword", "")
                adContainer.Text = dsSysPage.FirstEntity.Value("ADContainer", "")
                adGroup.Text = dsSysPage.FirstEntity.Value("ADGroup", "")
                adDomain.Focus()

                ' The log is reset with a fresh timestamped first line each time the page is
                ' drawn.
                adLog.Items.Clear()
                adLog.Items.Add(Format(Now, "HH:mm:ss.f") & "  " & QT("Logging started") & "...")

            ' The calendar page follows the monitor-then-read order for the record "CALENDAR".
            Case Is = "CALENDAR"
                ' Get latest data from monitoring
                dsSysPage = gSession.dbMonitor(
                                                "SYSTEMPAGE",
                                                "CALENDAR-STATE",
                                                New dbFilter("Id", "CALENDAR"),
                                                New dbEvents("State,Text"),
                                                New dbFields("State,Text"))

                ' Get data to display
                dsSysPage = gSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "CALENDAR"), New dbFields("All,State"))

                ' The status is set before the save Tag, and like the AD page it is shown
                ' translated.
                calStatus.Text = QT(dsSysPage.FirstEntity.Value("State", ""))

                ' Save argument globally to identify new or existing object, since field may be disabled and blank
                calSave.Tag = dsSysPage.FirstEntity.Id
                ' The availability flag and the web service URL and credentials come from the same
                ' record.
                excActivate.Checked = IsTrue(dsSysPage.FirstEntity.Value("EnableAvailability"))
                excServer.Text = dsSysPage.FirstEntity.Value("EWSURL", "")
                excUsername.Text = dsSysPage.FirstEntity.Value("EWSUsername", "")
                excPassword.Text = dsSysPage.FirstEntity.Value("EWSPassword", "")
                excServer.Focus()

                calLog.Items.Clear()
                calLog.Items.Add(Format(Now, "HH:mm:ss.f") & "  " & QT("Logging started") & "...")

            ' dsEquip is reused here to hold a SYSTEMPAGE record, looked up with the key "ID"
            ' written in upper case.
            Case Is = "AD2"
                ' Get data to display
                dsEquip = gSession.dbGet("SYSTEMPAGE", New dbFilter("ID", "ACTIVEDIRECTORY"))

                adServer.Text = dsEquip.FirstEntity.Value("Server", "")
                ad2Username.Text = dsEquip.FirstEntity.Value("Username", "")
                ' The stored password passes through Common.DecodeText before it is shown.
                ad2Password.Text = Common.DecodeText(dsEquip.FirstEntity.Value("Password", ""))
                ' Concatenating with "" turns a value that comes back as Nothing into an empty
                ' string.
                adThreshold.Text = dsEquip.FirstEntity.Value("Threshold", "") & ""
                ' Focus goes to the compare control, not to one of the fields loaded above.
                adCompare.Focus()

            ' This page loads no record here. lstCalls is initialised with the CallConnection
            ' source and an "All" filter.
            Case Is = "CALLS"
                ' Initialize lstCalls
                lstCalls.Initialize("CallConnection", New dbFilter("All"))

            ' The history list is initialised the same way, from the CallHistory source.
            Case Is = "CALLHISTORY"
                ' Initialize lstCalls
                lstCallHistory.Initialize("CallHistory", New dbFilter("All"))

        End Select

        ' The dirty flag is cleared after every draw, so values loaded above do not count as
        ' unsaved edits.
        bDirty = False

    End Sub

End Class
