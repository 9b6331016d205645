' Builds the per-site navigation sections and switches the configuration form to the page picked
' from them. SiteRefresh finds or creates a ctlSection tagged "Site:<id>" and fills it with child
' items whose keys have the form "Page:Id". ItemClick later receives such a key and splits it at
' the first colon. It then chooses a panel, help topic, grid and grid filter, and brings that
' panel to the front. Both methods read the shared flags gTapiConfig, gBeta and gEquipPanel and
' the branding settings. Both log errors through DealError and carry on with the next statement.
Option Compare Binary
Option Explicit On
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports UCClient.Common
Imports UCClient.dbCache
Imports UCClient.dbPacket
Imports UCClientUI.Help
Imports UCClientUI.Constants
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Upper-cased page key last shown by ItemClick; it and m_CurrentPageId are set just before
    ''' DrawPage is called.
    ''' </summary>
    Private m_CurrentPage As String
    Private m_CurrentPageId As String

    ''' <summary>
    ''' Help window handed to ShowHelpId on every page change so the shown topic follows the current
    ''' page.
    ''' </summary>
    Private m_HelpForm As UCClientUI.frmHelp

    ''' <summary>
    ''' License packet; ItemClick reads "Licenses\PBX\Value" from it to cap how many sites can be
    ''' added.
    ''' </summary>
    Friend gLicenses As UCClient.dbPacket

    Friend WithEvents pnlVirtuals As System.Windows.Forms.Panel
    Friend WithEvents grdDevice_DV As ctlMonitorGrid
    Friend WithEvents pnlTapiOptions As System.Windows.Forms.Panel
    Friend WithEvents pnlParks As System.Windows.Forms.Panel
    Friend WithEvents grdDevice_DP As ctlMonitorGrid
    Friend WithEvents colUserId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colHandset As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlPartner As System.Windows.Forms.Panel

    ''' <summary>
    ''' An empty sId returns at once, so nothing is created or retagged for a site without an id.
    ''' </summary>
    Public Sub SiteRefresh(ByVal sId As String, ByVal xSite As UCClient.dbPacket)

        On Error GoTo dbErr

        Dim gPanel As System.Windows.Forms.Panel = Nothing
        Dim gItem As System.Windows.Forms.Control = Nothing

        Dim bFound As Boolean = False
        Dim bRemote As Boolean = False

        Dim gSection As ctlSection = Nothing
        If Len(sId) = 0 Then
            Exit Sub
        End If

        ' In TAPI configuration mode no section is built. Each existing item whose tag contains a
        ' colon keeps its prefix up to the colon and gets the new id, so "PBX:old" becomes "PBX:"
        ' & sId.
        If gTapiConfig Then
            For Each gItem In gEquipPanel.ItemPanel.Controls
                If InStr(gItem.Tag, ":") <> 0 Then
                    gItem.Tag = Strings.Left(gItem.Tag, InStr(gItem.Tag, ":")) & sId
                End If
            Next
            Exit Sub
        Else
            ' Sections are looked up in the equipment panel's item panel when it exists, otherwise
            ' in NavPanel.
            gPanel = Me.NavPanel
            If gEquipPanel IsNot Nothing Then
                gPanel = gEquipPanel.ItemPanel
            End If

            ' The match is on the exact tag "Site:" & sId. A match is reused and only its caption
            ' and size are updated further down.
            For Each gItem In gPanel.Controls
                If gItem.Tag = "Site:" & sId Then
                    gSection = CType(gItem, ctlSection)
                    bFound = True
                    Exit For
                End If
            Next

            ' A new section takes its look from branding; it starts expanded only when
            ' CONFIGSECTIONSOPEN is nonzero.
            If gSection Is Nothing Then
                gSection = New ctlSection
                gSection.Dock = DockStyle.Top
                gSection.SubSection = True
                gSection.StartExpanded = GetBrandingInteger("CONFIGSECTIONSOPEN", 0) <> 0
                gSection.BackColor = Me.NavPanel.BackColor
                gSection.ForeColor = GetBrandingColor("ConfigSectionTextColor", gSection.ForeColor)
            End If

            ' The site's own DeviceClasses are applied first and then passed as the fallback to
            ' the branding value, and beta adds ",DV". For example, site "DE,DT" in beta gives
            ' "DE,DT,DV" when branding has no fallback override.
            If xSite.HasValue("DeviceClasses") Then
                gSection.Classes = CStr(xSite("DeviceClasses"))
            End If
            gSection.Classes = GetBrandingText("DeviceClasses", gSection.Classes) & IIf(gBeta, ",DV", "")

            If bFound Then
                ' For an existing section the current caption is the fallback when the packet has
                ' no Name.
                gSection.Text = CStr(xSite("Name", gSection.Text))
                gSection.RedrawSize()
            Else
                ' Only a newly created section is cleared and filled with child items.
                gSection.Clear()
                ' ID "*" is the placeholder for a site not yet saved. Its tag carries an empty id,
                ' so ItemClick sees "Site" with no id and runs the license check. It is remembered
                ' in gNewSite.
                If xSite.ID = "*" Then
                    gSection.Text = QT("(New site)")
                    gSection.Tag = "Site:"
                    gNewSite = gSection
                    gSection.Pic.Image = My.Resources.Site16
                    gSection.Pic.Enabled = False
                Else
                    ' Remote sites get a "(Remote)" suffix and skip trunks, parks, ring groups,
                    ' speed dials, virtual devices and recording.
                    bRemote = IsTrue(xSite("Remote"))
                    gSection.Text = CStr(xSite("Name")) & IIf(bRemote, " " & QT("(Remote)"), "")
                    gSection.Tag = "Site:" & sId
                    ' The plus or minus icon matches the section's starting expanded state.
                    gSection.Pic.Image = CType(IIf(gSection.StartExpanded, My.Resources.minus, My.Resources.plus), System.Drawing.Image)
                    ' Each child key is "Page:siteId", which ItemClick splits at the first colon
                    ' to pick the page and the equipment filter.
                    gSection.Add("PBX:" & sId, GetBrandingText("Config-PBX", "Telephone system"))
                    If IsTrue(GetBrandingInteger("PbxAdvanced", 1)) Or gBeta Then
                        gSection.Add("Advanced:" & sId, "Advanced")
                    End If
                    Dim sClasses = CStr(xSite("DeviceClasses"))
                    gSection.Add("DevicesDE:" & sId, "Extensions")
                    ' A nonzero InStr position counts as true, so Agents appears when branding
                    ' enables it or the site's DeviceClasses contain "DA".
                    If IsTrue(GetBrandingInteger("PbxAgents", "0")) Or InStr(sClasses, "DA") Then
                        gSection.Add("DevicesDA:" & sId, "Agents")
                    End If
                    If Not bRemote Then
                        If IsTrue(GetBrandingInteger("PbxTrunks", "1")) Then
                            gSection.Add("DevicesDT:" & sId, "Trunks")
                        End If
                        If IsTrue(GetBrandingInteger("PbxParks", "1")) Then
                            gSection.Add("DevicesDP:" & sId, "Parks")
                        End If
                        If IsTrue(GetBrandingInteger("PbxGroups", "1")) Then
                            gSection.Add("DevicesDG:" & sId, "Ring groups")
                        End If
                        If IsTrue(GetBrandingInteger("PbxSpeeddials", "1")) Then
                            gSection.Add("DevicesDS:" & sId, "Speed dials")
                        End If
                        If gBeta Or IsTrue(GetBrandingInteger("PbxVirtual", "0")) Then
                            ' Virtual devices use a fixed equipment id rather than sId;
                            ' ItemClick's DEVICESDV case filters on the same id.
                            gSection.Add("DevicesDV:" & "10000000-1000-1000-1000-100000000c06", "Virtual devices")
                        End If
                    End If
                    If gBeta Or IsTrue(GetBrandingInteger("PbxRecording", "0")) Then
                        If Not bRemote Then
                            gSection.Add("REC:" & sId, GetBrandingText("Config-REC", "Voice recording integration"))
                            ' Call matching is added only when the CONFIGSECTIONS branding text
                            ' lacks "SERVICES"; with the default text it is left out. Its key has
                            ' no colon, so ItemClick gets an empty id.
                            If InStr(GetBrandingText("CONFIGSECTIONS", "SERVICES"), "SERVICES") = 0 Then
                                gSection.Add("Matching", "Call matching")
                            End If
                        End If
                    End If
                End If
                gSection.RedrawSize()
                ' Only newly built sections are added to the equipment panel; found ones are
                ' already in it.
                gEquipPanel.Add(gSection)
            End If
        End If

        ' The new-site placeholder is re-raised in z-order on every refresh, not only when it was
        ' just created.
        If gNewSite IsNot Nothing Then
            gNewSite.BringToFront()
        End If

        Exit Sub

dbErr:

        ' After logging, Resume Next continues with the statement after the one that failed, so
        ' one bad step does not stop the rest of the refresh.
        DealError(Err.Description & "  @  " & "frmMain.SiteRefresh")

        Resume Next

    End Sub
    ''' <summary>
    ''' sPage is either a bare page name or "Page:Id", as built by SiteRefresh.
    ''' </summary>
    Public Sub ItemClick(ByVal sPage As String)

        On Error GoTo dbErr

        Dim gGrid As ctlMonitorGrid
        Dim nHelpId As Integer
        Dim gPanel As System.Windows.Forms.Panel
        Dim sFilter As String
        Dim sId As String
        Dim gRow As System.Windows.Forms.DataGridViewRow

        ' Unsaved edits trigger a confirmation; Cancel leaves the current page and its changes
        ' untouched.
        If bDirty Then
            Select Case MsgBox(QT("If you change page then you will lose changes. Are you sure you want to continue?"), CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel, MsgBoxStyle), gAppDisplayName)
                Case MsgBoxResult.Cancel
                    Exit Sub
            End Select
        End If

        gPanel = Nothing
        gGrid = Nothing

        ' Appending ":" guarantees InStr finds a colon. "DevicesDE:abc" gives id "abc" and page
        ' "DevicesDE", while "Licensing" gives an empty id and page "Licensing". Any further
        ' colons stay in the id.
        sId = Mid$(sPage, InStr(sPage & ":", ":") + 1)
        sFilter = ""
        nHelpId = 0

        sPage = Mid$(sPage, 1, InStr(sPage & ":", ":") - 1)

        ' Page names match regardless of case; an unknown name shows pnlNone with help id 0.
        Select Case UCase$(sPage)
            Case "SITE"
                gPanel = pnlSite
                nHelpId = 1027
                ' Only adding a new site (empty id) in equipment mode outside TAPI configuration
                ' is checked. With a PBX license value of 2, a site count of 3 or more blocks the
                ' page.
                If Len(sId) = 0 And (gEquipPanel IsNot Nothing) And Not gTapiConfig Then
                    If CountSites() >= Val(gLicenses.Value("Licenses\PBX\Value")) + 1 Then
                        MsgBox(QT("Number of licenses exceeded:") & " " & Val(gLicenses.Value("Licenses\PBX\Value")), MsgBoxStyle.Exclamation, gAppDisplayName)
                        Exit Sub
                    End If
                End If
            Case "TAPIOPTIONS"
                gPanel = pnlTapiOptions
                nHelpId = 1129
            Case "LICENSING"
                gPanel = pnlLicensing
                nHelpId = 1023
            Case "SECURITY"
                gPanel = pnlSecurity
                nHelpId = 1024
            Case "USER"
                gPanel = pnlUsers
                gGrid = grdUser
                nHelpId = 1025
            Case "TENANT"
                gPanel = pnlTenants
                gGrid = grdTenant
                nHelpId = 1130
            Case "GROUP"
                gPanel = pnlGroups
                gGrid = grdGroup
                nHelpId = 1032
            Case "POLICY"
                gPanel = pnlPolicies
                gGrid = grdPolicy
                nHelpId = 1026
            Case "ADVANCED"
                gPanel = pnlAdvanced
                nHelpId = 1131
            Case "PBX"
                gPanel = pnlPBX
                ' The wizard label is visible only while the wizard is running.
                pbxWizardLabel.Visible = bWizard
                nHelpId = 1028
            Case "REC"
                gPanel = pnlRecording
                nHelpId = 1042
            Case "DEVICESDE"
                gPanel = pnlExtensions
                gGrid = grdDevice_DE
                nHelpId = 1029
                ' Id "*" lists extensions of all equipment unfiltered and hides the add and remove
                ' buttons.
                If sId = "*" Then
                    sFilter = ""
                    tsDevice_DE.tsAdd.Visible = False
                    tsDevice_DE.tsRemove.Visible = False
                Else
                    sFilter = "EquipmentId=" & sId
                End If
            Case "DEVICESDA"
                gPanel = pnlAgents
                gGrid = grdDevice_DA
                sFilter = "EquipmentId=" & sId
                nHelpId = 1030
                If sId = "*" Then
                    sFilter = ""
                    tsDevice_DA.tsAdd.Visible = False
                    tsDevice_DA.tsRemove.Visible = False
                Else
                    sFilter = "EquipmentId=" & sId
                End If
            Case "DEVICESDS"
                gPanel = pnlSpeedDials
                gGrid = grdDevice_DS
                sFilter = "EquipmentId=" & sId
                nHelpId = 1132
            Case "DEVICESDP"
                gPanel = pnlParks
                gGrid = grdDevice_DP
                sFilter = "EquipmentId=" & sId
                nHelpId = 1133
            Case "DEVICESDT"
                gPanel = pnlTrunks
                gGrid = grdDevice_DT
                sFilter = "EquipmentId=" & sId
                nHelpId = 1031
            Case "DEVICESDG"
                gPanel = pnlGroups2
                gGrid = grdDevice_DG
                sFilter = "EquipmentId=" & sId
                nHelpId = 1032
            Case "DEVICESDV"
                gPanel = pnlVirtuals
                gGrid = grdDevice_DV
                ' Same fixed equipment id that SiteRefresh uses for the Virtual devices item.
                sFilter = "EquipmentId=10000000-1000-1000-1000-100000000c06"
                nHelpId = 1134
            Case "DEVICESDF"
                gPanel = pnlFeatures
                gGrid = grdDevice_DF
                sFilter = "EquipmentId=" & sId
                nHelpId = 1135
            Case "AB"
                gPanel = pnlAB
                gGrid = grdAddressBook
                nHelpId = 1136
            Case "AD"
                gPanel = pnlAD
                nHelpId = 1033
            Case "CALENDAR"
                gPanel = pnlCalendar
                nHelpId = 1043

            ' No help id is set here, so the value stays 0.
            Case "AD2"
                gPanel = pnlAD2
            Case "ARCHIVE"
                gPanel = pnlArchive
                nHelpId = 1035
            Case "FEDERATION"
                gPanel = pnlFederation
                gGrid = grdFederation
                sFilter = "EntityType=FD"
                nHelpId = 1034
            Case "GEOLOCATION"
                gPanel = pnlGeoLocation
                gGrid = grdGeoLocation
                sFilter = "EntityType=GL"
                nHelpId = 1137
            Case "ONLINE"
                gPanel = pnlOnline
                nHelpId = 1138
            Case "OCS"
                gPanel = pnlOCS
                nHelpId = 1037
            Case "PARTNER"
                gPanel = pnlPartner
                nHelpId = -1
            Case "RULES"
                gPanel = pnlRules
                gGrid = grdRule
                nHelpId = 1041
            Case "MATCHING"
                gPanel = pnlMatching
                gGrid = grdChannel
                sFilter = "EntityType=CM"
                nHelpId = 1036
            Case "COMPUTERS"
                gPanel = pnlComputers
                gGrid = grdComputer_PC
                nHelpId = 1038
            Case "MOBILES"
                gPanel = pnlMobiles
                gGrid = grdComputer_PM
                nHelpId = 1044
            Case "PACKAGES"
                gPanel = pnlPackages
                gGrid = grdPackage_PC
                nHelpId = 1039
            Case "USERPROFILES"
                gPanel = pnlUserProfiles
                gGrid = grdUserProfile
                nHelpId = 1040
            Case "CALLS"
                gPanel = pnlCalls
                nHelpId = 1095
            Case "CALLHISTORY"
                gPanel = pnlCallHistory
                nHelpId = 1139
            Case "AVAILABILITY"
                gPanel = pnlAvailability
                gGrid = grdAvailability
                ' The filter value is left empty after "Disabled=".
                sFilter = "Disabled="
                nHelpId = 1114
            Case "SESSIONS"
                gPanel = pnlSessions
                gGrid = grdSession
                nHelpId = 1096
            Case Else
                gPanel = pnlNone
        End Select

        ' The help topic is switched before the panel is shown.
        ShowHelpId(m_HelpForm, Me, nHelpId)

        ' The page key and id are stored before DrawPage runs.
        m_CurrentPage = UCase(sPage)
        m_CurrentPageId = sId

        gPanel.Visible = True
        Call DrawPage(m_CurrentPage, sId)

        If gGrid IsNot Nothing Then
            ' The grid is initialized with its name minus the first three characters plus the
            ' filter, so "grdDevice_DE" loads as "Device_DE". Its Tag keeps the page id.
            gGrid.Initialize(Mid$(gGrid.Name, 4), sFilter)
            gGrid.Tag = sId

            ' For users, and tenants below, when the show-disabled toggle is off the "ENABLED"
            ' search is reapplied after loading.
            If UCase$(sPage) = "USER" Then
                If IsFalse(tsUser.tsShowDisabled.Tag) Then
                    Call ts_SearchChanged(tsUser, "ENABLED")
                End If
            ElseIf UCase$(sPage) = "DEVICESDE" Then

                ' The Handset and UserId columns are switched on as soon as any row has a nonblank
                ' value in them. The loop stops once both are visible, and this code never hides
                ' them.
                If Not colHandset.Visible Or Not colUserId.Visible Then
                    For Each gRow In gGrid.Rows
                        If Len(Trim(CStr(gRow.Cells("colHandset").Value))) > 0 Then
                            colHandset.Visible = True
                        End If
                        If Len(Trim(CStr(gRow.Cells("colUserId").Value))) > 0 Then
                            colUserId.Visible = True
                        End If
                        If colHandset.Visible And colUserId.Visible Then Exit For

                    Next
                End If

            ElseIf UCase$(sPage) = "TENANT" Then
                If IsFalse(tsTenant.tsShowDisabled.Tag) Then
                    Call ts_SearchChanged(tsTenant, "ENABLED")
                End If
            End If
        End If

        ' The panel colour comes from branding, with its current colour as the fallback.
        gPanel.BackColor = GetBrandingColor("ConfigSectionBackgroundColor", gPanel.BackColor)
        gPanel.BringToFront()

        ' The new page starts unmodified, so the prompt at the top fires only after later edits.
        bDirty = False

        Exit Sub

dbErr:

        DealError(Err.Description & "  @  " & "frmMain.ItemClick")

        ' Resume Next continues after the failed statement, so a failing grid load still lets the
        ' panel be brought forward and the dirty flag cleared.
        Resume Next

    End Sub
End Class
