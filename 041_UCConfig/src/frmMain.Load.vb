' Builds the configuration window when it loads. It chooses between wizard mode and full
' navigation from the number of EP equipment records and from branding settings, then fills the
' language pickers, version text and branded labels, and loads licence, enterprise, group and
' tenant data into globals. The branding value CONFIGSECTIONS selects which collapsible ctlSection
' groups are stacked into NavPanel; each item is keyed by a page name, optionally followed by ":"
' and an equipment Id. Last, it fills the telephone-system type list and applies the special
' wizard panel. One On Error handler covers everything: it reports a failure and carries on with
' the next statement, so later steps still run on whatever state the failing step left.
Imports System.Diagnostics
Imports System.Security.Cryptography
Imports UCClient
Imports UCClientUI
Imports System.Text.RegularExpressions

Partial Public Class frmMain
  Inherits System.Windows.Forms.Form

  Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    ' Any runtime error below jumps to Failed, which reports the message tagged with this method's
    ' name; Resume Next then continues at the statement after the one that failed, so an error
    ' never aborts loading.
    On Error GoTo Failed

    ' Normal entry jumps over the handler block, which is reached only through On Error.
    GoTo Succeeded
Failed:
    DealError(Err.Description & "  @  frmMain.Load")
    Resume Next
Succeeded:
    ' The global form reference is set before InitForm and every later step of loading.
    gfrmMain = Me

    InitForm()

    Dim DirEQUIPMENTAll As dbResult
    Dim bInitialBottom As Boolean
    Dim PacketLanguage As dbPacket
    Dim sLanguages As String
    Dim ctlGroup As ctlSection
    Dim sLoad As String
    Dim sShowPbxTypes As String
    Dim colPacket As dbPacket

    ' A non-empty ConfigSpecial text forces wizard mode here and is passed to ShowWizardPanel at
    ' the end of loading.
    Dim sm As String = libBranding.GetBrandingText("ConfigSpecial")

    ' Only Ids are fetched, because this first query is used just to count EP equipment and to
    ' take the first record's Id.
    DirEQUIPMENTAll = gSession.dbGet("EQUIPMENT", New dbFilter("ClassType", "EP"), New dbFields("Id"))

    ' Under MDI the first equipment is used. Otherwise ConfigSpecial forces the wizard; two or
    ' more EP records or a true NoWizard switch to full navigation with gWizardEquipId "*";
    ' anything else opens the wizard on the first record. Example: one EP record with NoWizard "0"
    ' gives ShowWizard(True) on its Id, while three records give navigation.
    If gRunAsMdi Then
      bDirty = False
      ItemClick("None")
      gWizardEquipId = DirEQUIPMENTAll.FirstEntity.Id
    Else
      If Len(sm) > 0 Then
        ShowWizard(True)
      Else
        If DirEQUIPMENTAll.Entities.Count >= 2 Or IsTrue(libBranding.GetBrandingText("NoWizard", "0")) Then
          bWizard = False
          bDirty = False
          gWizardEquipId = "*" 'Any pbx other than first
          ShowWizard(False)
          ' Without the wizard, the language picker moves into the navigation panel and is docked
          ' to its bottom edge.
          mainLanguage.Parent = NavPanel
          mainLanguage.Dock = DockStyle.Bottom
        Else
          gWizardEquipId = DirEQUIPMENTAll.FirstEntity.Id
          ShowWizard(True)
        End If
      End If
    End If

    ' The help, EULA, notices and remote support controls appear only when their branding text is
    ' non-empty or their file exists in the program folder.
    licHelp.Visible = Len(libBranding.GetBrandingText("HelpUrl", "")) > 0

    btnEula.Visible = Exist(My.Application.Info.DirectoryPath & "\" & "Eula.pdf")
    btnNotices.Visible = Exist(My.Application.Info.DirectoryPath & "\" & "Notice.txt")
    btnSupport.Visible = Len(libBranding.GetBrandingText("RemoteSupport", "")) > 0

    Dim pClient As dbPacket = UCClientUi.FileVersionInfo(Process.GetCurrentProcess.MainModule.FileName)
    ' Languages defaults to "*", which accepts every dictionary file found below.
    sLanguages = libBranding.GetBrandingText("Languages", "*")
    Dim iVers As Integer = libBranding.GetBrandingInteger("BrandingVersion", 0)
    verLabel.Text = QT("Version:") & " " & GetVersionFull() & IIf(iVers > 0, "." & iVers, "")

    siteLanguage.Items.Clear()
    mainLanguage.Items.Clear()

    ' mainLanguage starts with two fixed entries: a caption with an empty Id, which is selected
    ' later so the box shows its title, and an auto-detect choice whose Id is "#".
    PacketLanguage = New dbPacket("Language", "Id=,Name=" & QT("Language"))
    PacketLanguage.ToStringName = "Name"
    mainLanguage.Items.Add(PacketLanguage)

    PacketLanguage = New dbPacket("Language", "Id=#,Name=" & QT("(Auto detect)"))
    PacketLanguage.ToStringName = "Name"
    mainLanguage.Items.Add(PacketLanguage)

    ' Each .dct file directly in the program folder (subfolders are not searched) names one
    ' language, and the same packet is added to both pickers.
    For Each sFile As String In My.Computer.FileSystem.GetFiles(My.Application.Info.DirectoryPath, FileIO.SearchOption.SearchTopLevelOnly, "*.dct")
      sFile = FileEnd(sFile)
      ' This drops the four characters of the ".dct" extension, so a name such as FRENCH.dct
      ' becomes the Id FRENCH.
      sFile = Strings.Left(sFile, Len(sFile) - 4)
      ' The filter is a case-insensitive substring search in the whole Languages text, not a split
      ' list. With Languages "GERMAN,FRENCH", GERMAN.dct and FRENCH.dct pass and ITALIAN.dct does
      ' not.
      If sLanguages = "*" Or InStr(sLanguages, sFile, vbTextCompare) Then
        PacketLanguage = New dbPacket("Language", "Id=" & sFile & ",Name=" & UCDatabase.GetText("Language", sFile))
        PacketLanguage.ToStringName = "Name"
        siteLanguage.Items.Add(PacketLanguage)
        mainLanguage.Items.Add(PacketLanguage)
      End If
    Next
    mainLanguage.Visible = mainLanguage.Items.Count > 1

    ' siteLanguage holds only dictionary files. With none found, ENGLISHUS is added to it
    ' and the main picker is hidden; otherwise the caption entry is selected.
    If siteLanguage.Items.Count = 0 Then
      PacketLanguage = New dbPacket("Language", "Id=ENGLISHUS,Name=" & UCDatabase.GetText("Language", "ENGLISHUS"))
      PacketLanguage.ToStringName = "Name"
      siteLanguage.Items.Add(PacketLanguage)
      mainLanguage.Visible = False
    Else
      mainLanguage.SelectedIndex = 0
    End If

    ' The column may not exist, so its header is set only when it is present; the two words are
    ' translated separately and joined with a slash.
    If Not colAvailabilityForward Is Nothing Then colAvailabilityForward.HeaderText = QT("Forward") & "/" & QT("DND")
    ' The & before the digit marks it as the label's mnemonic, giving each server label its own
    ' access key.
    lServer2.Text = QT("Server") & " &2:"
    lServer3.Text = QT("Server") & " &3:"
    lServer4.Text = QT("Server") & " &4:"

    icnCall.Image = libBranding.GetBrandingImage("Call32")
    icnExt.Image = libBranding.GetBrandingImage("DeviceDE32")
    icnPBX.Image = libBranding.GetBrandingImage("EquipmentEP32")
    icnRule.Image = libBranding.GetBrandingImage("Rule32")
    icnSession.Image = libBranding.GetBrandingImage("Session32")
    icnSite.Image = libBranding.GetBrandingImage("Site32")

    ' Branding may rename these captions; the branded text, or the English default, is then passed
    ' through QT for translation.
    lblCalls.Text = QT(libBranding.GetBrandingText("Config-Calls", "Calls"))
    lblPBX.Text = QT(libBranding.GetBrandingText("Config-PBX", "Telephone System"))
    lblRules.Text = QT(libBranding.GetBrandingText("Config-Rules", "Rules"))
    lblAdUser.Text = QT("Enter credentials for a user that has sufficient rights to read and write from AD.", True, QT("Active Directory"))

    ' One ShowPbxMac setting drives both the caption and the field, so they are shown or hidden
    ' together.
    licLabPbxMac.Visible = IsTrue(libBranding.GetBrandingInteger("ShowPbxMac"))
    licPbxMac.Visible = IsTrue(libBranding.GetBrandingInteger("ShowPbxMac"))

    ' The panel keeps its current colour when branding defines none.
    Splitter.Panel1.BackColor = libBranding.GetBrandingColor("ConfigMainBackgroundColor", Splitter.Panel1.BackColor)

    ' These globals are shared with the rest of the program: the LICENSE system page, the local
    ' enterprise's Id, the groups under one fixed parent group, and all tenants.
    gLicenses = gSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "LICENSE")).FirstEntity
    gEnterpriseId = gSession.dbGet("ENTERPRISE", New dbFilter("Local", "True"), New dbFields("Id")).FirstEntity.Id
    gDepartments = gSession.dbGetEntities("GROUP", New dbFilter("ParentGroupId", "10000000-1000-1000-1000-100000000c02"))
    gTenants = gSession.dbGetEntities("TENANT")

    ' Val turns a missing or non-numeric licence value into 0, which hides tenant management.
    gShowTenants = Val(gLicenses("Licenses\Tenant\Value")) > 0
    gTenantId = gSession.TenantId

    ' An empty session tenant is widened to "*" (all tenants) when a tenant list exists, and any
    ' scope other than "*" hides tenant management. Example: TenantId "" becomes "*" and keeps the
    ' licence decision, while a real tenant Id sets gShowTenants to False.
    If gTenants Is Nothing = False AndAlso Len(gTenantId) = 0 Then
      gTenantId = "*"
      gSession.TenantId = "*"
    End If

    If gTenantId <> "*" Then
      gShowTenants = False
    End If


    ' Len > 1 means a real tenant Id rather than "" or "*"; the opposite test, Len <= 1, marks the
    ' system-wide view in the sections below.
    If Len(gTenantId) > 1 Then gHasCalendar = False

    ' CONFIGSECTIONSOPEN decides whether sections start expanded. CONFIGSECTIONS is upper-cased so
    ' the keyword tests below ignore case, and its default "*" loads the standard sections.
    bInitialBottom = libBranding.GetBrandingInteger("CONFIGSECTIONSOPEN", 0) <> 0
    sLoad = UCase(libBranding.GetBrandingText("CONFIGSECTIONS", "*"))

    ' Only the exact value TAPI takes this branch, which builds one Configuration section holding
    ' the equipment pages; none of the keyword tests below match "TAPI", so no other section is
    ' added.
    Select Case sLoad
      Case "TAPI"
        gTapiConfig = True
        With pnlRegion
          .Top = 50
        End With

        ctlGroup = New ctlSection
        With ctlGroup
          .Dock = DockStyle.Top
          .StartExpanded = True

          ' In this layout the Configuration section stands in as the global equipment panel.
          gEquipPanel = ctlGroup


          .ForeColor = libBranding.GetBrandingColor("ConfigSectionTextColor", .ForeColor)
          .Text = QT("Configuration")
          .Pic.Image = My.Resources.Enterprise24
          .Add("TapiOptions", "Options")

        End With
        Call DrawPage("TAPIOPTIONS", "")

        lSite.Text = QT("Location")
        ' The equipment is queried again, with names and device classes and sorted by name, to
        ' build one group of items per system.
        DirEQUIPMENTAll = gSession.dbGet("EQUIPMENT", New dbFilter("ClassType", "EP"), New dbFields("Id,Name,DeviceClasses"), New dbSorts("Name"))

        ' With no equipment, a blank entity with an empty Id is added so the loop still adds one
        ' set of items, with keys such as "PBX:".
        If DirEQUIPMENTAll.Entities.Count = 0 Then DirEQUIPMENTAll.Entities.Add(New dbPacket("Entity", "Id=,Name="))

        For Each colPacket In DirEQUIPMENTAll.Entities
          Dim sClasses As String
          sClasses = colPacket("DeviceClasses")
          ' The Location item is added unless DeviceLocation is set to a true value.
          If IsFalse(libBranding.GetBrandingText("DeviceLocation", "0")) Then
            ctlGroup.Add("Site:" & colPacket.Id, "Location")
          End If
          ctlGroup.Add("PBX:" & colPacket.Id, libBranding.GetBrandingText("Config-PBX", "Telephone system"))

          ' Advanced is shown by default because its flag defaults to 1, and beta builds always
          ' show it.
          If IsTrue(libBranding.GetBrandingInteger("PbxAdvanced", "1")) Or gBeta Then
            ctlGroup.Add("Advanced:" & colPacket.Id, "Advanced")
          End If

          ctlGroup.Add("DevicesDE:" & colPacket.Id, "Extensions")

          ' InStr returns the 1-based position or 0, so each test is true when its branding flag
          ' is set or the class code occurs anywhere in DeviceClasses. Example: DeviceClasses
          ' "DE,DA,DT" adds Agents and Trunks but not Parks or Ring groups.
          If IsTrue(libBranding.GetBrandingInteger("PbxAgents", "0")) Or InStr(sClasses, "DA") Then
            ctlGroup.Add("DevicesDA:" & colPacket.Id, "Agents")
          End If

          If IsTrue(libBranding.GetBrandingInteger("PbxTrunks", "0")) Or InStr(sClasses, "DT") Then
            ctlGroup.Add("DevicesDT:" & colPacket.Id, "Trunks")
          End If

          If IsTrue(libBranding.GetBrandingInteger("PbxParks", "0")) Or InStr(sClasses, "DP") Then
            ctlGroup.Add("DevicesDP:" & colPacket.Id, "Parks")
          End If

          If IsTrue(libBranding.GetBrandingInteger("PbxGroups", "0")) Or InStr(sClasses, "DG") Then
            ctlGroup.Add("DevicesDG:" & colPacket.Id, "Ring groups")
          End If


          ' Virtual devices use one fixed Id in the key rather than the current system's Id.
          If gBeta Or IsTrue(libBranding.GetBrandingInteger("PbxVirtual", "0")) Or InStr(sClasses, "DV") Then
            ctlGroup.Add("DevicesDV:10000000-1000-1000-1000-100000000c06", "Virtual devices")
          End If

        Next

        ctlGroup.Add("Calls", "Calls")
        ctlGroup.Add("Rules", libBranding.GetBrandingText("Config-Rules", "Rules"))

        ' Controls docked Top are laid out in reverse z-order, so bringing each new section to the
        ' front places it below those added earlier. Sections therefore appear top to bottom in
        ' the order this method creates them.
        NavPanel.Controls.Add(ctlGroup)
        ctlGroup.BringToFront()

    End Select


    ' Any nonzero InStr position counts as true, and "*" also loads this section.
    If InStr(sLoad, "ACTIVITY") Or sLoad = "*" Then
      ctlGroup = New ctlSection
      With ctlGroup
        .Dock = DockStyle.Top
        .StartExpanded = bInitialBottom

        .ForeColor = libBranding.GetBrandingColor("ConfigSectionTextColor", .ForeColor)
        .Text = QT("Activity")
        .Pic.Image = My.Resources.Activity24
        .Add("Calls", "Calls")
        If gBeta Then .Add("CallHistory", "Call History")
        If IsTrue(libBranding.GetBrandingInteger("HasAvailability", 1)) Then .Add("Availability", "Availability")
        .Add("Sessions", "Sessions")
      End With

      NavPanel.Controls.Add(ctlGroup)
      ctlGroup.BringToFront()
    End If

    ' The trailing comma separates the base list from the numbered variants:
    ' "ENTERPRISE,EQUIPMENT" matches here, while "ENTERPRISE2,EQUIPMENT" fails this test and
    ' reaches the ENTERPRISE2 branch. Only the first matching branch builds a section.
    If InStr(sLoad, "ENTERPRISE,") Or sLoad = "*" Then
      ctlGroup = New ctlSection
      With ctlGroup
        .Dock = DockStyle.Top
        .StartExpanded = bInitialBottom

        .ForeColor = libBranding.GetBrandingColor("ConfigSectionTextColor", .ForeColor)
        .Text = QT("Enterprise")
        .Pic.Image = My.Resources.Enterprise24

        .Add("Licensing", "Licensing")
        .Add("Security", "Client security")
        .Add("User", "Users")

        If gShowTenants AndAlso gTenantId = "*" Then .Add("Tenant", "Tenants")

        .Add("Policy", "Security policies")
      End With

      NavPanel.Controls.Add(ctlGroup)
      ctlGroup.BringToFront()
    ElseIf InStr(sLoad, "ENTERPRISE1") Then
      ctlGroup = New ctlSection
      With ctlGroup
        .Dock = DockStyle.Top
        .StartExpanded = bInitialBottom

        .ForeColor = libBranding.GetBrandingColor("ConfigSectionTextColor", .ForeColor)
        .Text = QT("Enterprise")
        .Pic.Image = My.Resources.Enterprise24

        .Add("Licensing", "Licensing")
        .Add("Security", "Client security")
        .Add("User", "Users")

        If gShowTenants AndAlso gTenantId = "*" Then .Add("Tenant", "Tenants")

        .Add("Policy", "Security policies")
      End With

      NavPanel.Controls.Add(ctlGroup)
      ctlGroup.BringToFront()
    ElseIf InStr(sLoad, "ENTERPRISE2") Then
      ctlGroup = New ctlSection
      With ctlGroup
        .Dock = DockStyle.Top
        .StartExpanded = bInitialBottom

        .ForeColor = libBranding.GetBrandingColor("ConfigSectionTextColor", .ForeColor)
        .Text = QT("Enterprise")
        .Pic.Image = My.Resources.Enterprise24

        ' This variant offers tenants only in beta builds and omits Licensing when CONFIGLICENCES
        ' is NONE.
        If gShowTenants AndAlso gTenantId = "*" AndAlso gBeta Then .Add("Tenant", "Tenants")
        If UCase(libBranding.GetBrandingText("CONFIGLICENCES", "*")) <> "NONE" Then .Add("Licensing", "Licensing")

        .Add("User", "Users")
        .Add("Rules", libBranding.GetBrandingText("Config-Rules", "Rules"))
        .Add("Calls", libBranding.GetBrandingText("Config-Calls", "Calls"))
        If IsTrue(libBranding.GetBrandingInteger("HasAvailability", 1)) Then .Add("Availability", "Availability")
        .Add("Sessions", "Sessions")
        ' Partner Gateway is added for one particular PartnerId, or when the command line contains
        ' -ucpg in any case.
        If UCase(libBranding.GetBrandingText("PartnerId")) = "MIRAGE" Or InStr(Command(), "-ucpg", vbTextCompare) > 0 Then .Add("Partner", "Partner Gateway")

      End With

      NavPanel.Controls.Add(ctlGroup)
      ctlGroup.BringToFront()
    ElseIf InStr(sLoad, "ENTERPRISE3") Then
      ctlGroup = New ctlSection
      With ctlGroup
        .Dock = DockStyle.Top
        .StartExpanded = bInitialBottom

        .ForeColor = libBranding.GetBrandingColor("ConfigSectionTextColor", .ForeColor)
        .Text = QT("Enterprise")
        .Pic.Image = My.Resources.Enterprise24

        If gShowTenants AndAlso gTenantId = "*" Then .Add("Tenant", "Tenants")

        If UCase(libBranding.GetBrandingText("CONFIGLICENCES", "*")) <> "NONE" Then .Add("Licensing", "Licensing")

        .Add("Rules", libBranding.GetBrandingText("Config-Rules", "Rules"))
        .Add("Calls", libBranding.GetBrandingText("Config-Calls", "Calls"))
        .Add("CallHistory", "Call History")
        If IsTrue(libBranding.GetBrandingInteger("HasAvailability", 1)) Then .Add("Availability", "Availability")
        .Add("OCS", "Remote Call Control")

      End With

      NavPanel.Controls.Add(ctlGroup)
      ctlGroup.BringToFront()
    ElseIf InStr(sLoad, "ENTERPRISE4") Then
      ctlGroup = New ctlSection
      With ctlGroup
        .Dock = DockStyle.Top
        .StartExpanded = bInitialBottom

        .ForeColor = libBranding.GetBrandingColor("ConfigSectionTextColor", .ForeColor)
        .Text = QT("Enterprise")
        .Pic.Image = My.Resources.Enterprise24

        If UCase(libBranding.GetBrandingText("CONFIGLICENCES", "*")) <> "NONE" Then .Add("Licensing", "Licensing")

        .Add("Rules", libBranding.GetBrandingText("Config-Rules", "Rules"))
        .Add("Calls", libBranding.GetBrandingText("Config-Calls", "Calls"))

      End With

      NavPanel.Controls.Add(ctlGroup)
      ctlGroup.BringToFront()
    End If

    ' Remote is fetched as well because the list is sorted by it before the site entries are
    ' built.
    If InStr(sLoad, "EQUIPMENT") Or sLoad = "*" Then
      DirEQUIPMENTAll = gSession.dbGet("EQUIPMENT", New dbFilter("ClassType", "EP"), New dbFields("Id,Name,Remote,DeviceClasses"), New dbSorts("Name"))

      ' In the system-wide view without EQUIPMENT2, an extra entity with Id "*" and no name is
      ' appended, so SiteRefresh below also runs for it; in every other case siteRemove is hidden.
      If InStr(sLoad, "EQUIPMENT2") = 0 AndAlso Len(gTenantId) <= 1 Then
        DirEQUIPMENTAll.Entities.Add(New dbPacket("Entity", "Id=*,Name="))
      Else
        siteRemove.Visible = False

      End If

      gEquipPanel = New ctlSection
      With gEquipPanel

        .Dock = DockStyle.Top
        .StartExpanded = bInitialBottom
        .BackColor = NavPanel.BackColor


        .ForeColor = libBranding.GetBrandingColor("ConfigSectionTextColor", .ForeColor)
        .Text = QT("Equipment")
        .Pic.Image = libBranding.GetBrandingImage("EquipmentEP24")

        ' A tenant-scoped view gets only device lists keyed with "*" instead of per-system
        ' entries. Agents follows the PbxAgents flag or a DA code in the branded DeviceClasses.
        If Not Len(gTenantId) <= 1 Then
          .Add("DevicesDE:*", "Extensions")
          If IsTrue(libBranding.GetBrandingInteger("PbxAgents", "0")) Or (InStr(libBranding.GetBrandingText("DeviceClasses"), "DA") > 0) Then .Add("DevicesDA:*", "Agents")
        Else
          ' The systems are sorted on Remote before SiteRefresh is called for each one, including
          ' the "*" entity when it was appended.
          DirEQUIPMENTAll.Entities.Packet.Sort("Remote", True)
          For Each pPBX As dbPacket In DirEQUIPMENTAll.Entities
            SiteRefresh(pPBX.Id, pPBX)
            ' Clearing bInitialBottom once a system is processed makes every section created later
            ' (Services, Deployment) start collapsed; the Equipment section itself already took
            ' the original value.
            bInitialBottom = False
          Next
        End If

      End With

      NavPanel.Controls.Add(gEquipPanel)
      gEquipPanel.BringToFront()

    End If

    Dim bAdded As Boolean = False
    ' The trailing comma again separates the base Services list from SERVICES2 and SERVICESBT, and
    ' all three are skipped in a tenant-scoped view.
    If (InStr(sLoad, "SERVICES,") Or sLoad = "*") And Len(gTenantId) <= 1 Then
      ctlGroup = New ctlSection
      With ctlGroup
        .Dock = DockStyle.Top
        .StartExpanded = bInitialBottom
        .BackColor = NavPanel.BackColor


        .ForeColor = libBranding.GetBrandingColor("ConfigSectionTextColor", .ForeColor)
        .Text = QT("Services")
        .Pic.Image = My.Resources.Services24

        ' And binds tighter than Or, so each such item is added when ConfigLicences contains its
        ' keyword in any case, or when the build is beta. Example: ConfigLicences
        ' "Directory,Calendar" adds Active Directory and Calendar integration but, outside beta,
        ' not Federation.
        If Not bAdded And InStr(libBranding.GetBrandingText("ConfigLicences"), "DIRECTORY", vbTextCompare) > 0 Or gBeta Then .Add("AD", "Active Directory")
        If Not bAdded And InStr(libBranding.GetBrandingText("ConfigLicences"), "CALENDAR", vbTextCompare) > 0 Or gBeta Then .Add("Calendar", "Calendar integration")
        If Not bAdded And InStr(libBranding.GetBrandingText("ConfigLicences"), "FED", vbTextCompare) > 0 Or gBeta Then .Add("Federation", "Federation")

        If gBeta Then
          .Add("Geolocation", "Location identification")
          .Add("AB", "Address books")
          .Add("Online", "Online services")
        End If

        ' Archiving and Rules are always present in this section.
        .Add("Archive", "Archiving")

        If InStr(libBranding.GetBrandingText("ConfigLicences"), "MATCHING", vbTextCompare) > 0 Or gBeta Then .Add("Matching", "Call matching")

        If Not bAdded And InStr(libBranding.GetBrandingText("ConfigLicences"), "OCS", vbTextCompare) > 0 Or gBeta Then .Add("OCS", "Remote Call Control")

        .Add("Rules", "Rules")


      End With

      NavPanel.Controls.Add(ctlGroup)
      ctlGroup.BringToFront()
    ElseIf Not (InStr(sLoad, "SERVICES2") <= 0) And Len(gTenantId) <= 1 Then
      ctlGroup = New ctlSection
      With ctlGroup
        .Dock = DockStyle.Top
        .StartExpanded = bInitialBottom
        .BackColor = NavPanel.BackColor

        .ForeColor = libBranding.GetBrandingColor("ConfigSectionTextColor", .ForeColor)
        .Text = QT("Services")
        .Pic.Image = My.Resources.Services24

        If Not bAdded And InStr(libBranding.GetBrandingText("ConfigLicences"), "DIRECTORY", vbTextCompare) > 0 Or gBeta Then .Add("AD", "Active Directory")
        If Not bAdded And InStr(libBranding.GetBrandingText("ConfigLicences"), "CALENDAR", vbTextCompare) > 0 Or gBeta Then .Add("Calendar", "Calendar integration")
        If Not bAdded And InStr(libBranding.GetBrandingText("ConfigLicences"), "FED", vbTextCompare) > 0 Or gBeta Then .Add("Federation", "Federation")

        If InStr(libBranding.GetBrandingText("ConfigLicences"), "MATCHING", vbTextCompare) > 0 Or gBeta Then .Add("Matching", "Call matching")

        If gBeta Then
          .Add("Geolocation", "Location identification")
          .Add("AB", "Address books")
          .Add("Online", "Online services")
        End If

        ' One particular PartnerId also gets Address books outside beta.
        If libBranding.GetBrandingText("PartnerId") = "SNOM" Then .Add("AB", "Address books")
        .Add("Archive", "Archiving")
        ' Unlike the base list, Remote Call Control here depends on the OCS keyword alone, not on
        ' beta.
        If Not bAdded And InStr(libBranding.GetBrandingText("ConfigLicences"), "OCS", vbTextCompare) > 0 Then .Add("OCS", "Remote Call Control")
        .Add("Rules", "Rules")


      End With

      NavPanel.Controls.Add(ctlGroup)
      ctlGroup.BringToFront()
    ElseIf InStr(sLoad, "SERVICESBT") > 0 And Len(gTenantId) <= 1 Then
      ctlGroup = New ctlSection
      With ctlGroup
        .Dock = DockStyle.Top
        .StartExpanded = bInitialBottom
        .BackColor = NavPanel.BackColor

        .ForeColor = libBranding.GetBrandingColor("ConfigSectionTextColor", .ForeColor)
        .Text = QT("Services")
        .Pic.Image = My.Resources.Services24

        .Add("MATCHING", "Call matching")
        .Add("Rules", "Rules")

      End With

      NavPanel.Controls.Add(ctlGroup)
      ctlGroup.BringToFront()
    End If


    ' The Deployment section keeps whatever bInitialBottom holds after the equipment loop.
    If InStr(sLoad, "DEPLOYMENT") Or sLoad = "*" Then
      ctlGroup = New ctlSection
      With ctlGroup
        .Dock = DockStyle.Top
        .BackColor = NavPanel.BackColor
        .StartExpanded = bInitialBottom

        .ForeColor = libBranding.GetBrandingColor("ConfigSectionTextColor", .ForeColor)
        .Text = QT("Deployment")
        .Pic.Image = My.Resources.Deployment24

        .Add("Computers", "Computers")

        ' Mobile handsets follow a "Mobile" keyword in ConfigLicences, or beta.
        If InStr(libBranding.GetBrandingText("ConfigLicences"), "Mobile", vbTextCompare) > 0 Or gBeta Then .Add("Mobiles", "Mobile handsets")

        ' Software packages need SoftwarePackages to be true (default "1") and VersionUrl to be
        ' empty.
        If IsTrue(libBranding.GetBrandingText("SoftwarePackages", "1")) Then
          If Len(libBranding.GetBrandingText("VersionUrl")) = 0 Then .Add("Packages", "Software packages")
        End If

        .Add("UserProfiles", "User settings")

      End With

      NavPanel.Controls.Add(ctlGroup)
      ctlGroup.BringToFront()

    End If

    grdPolicy.Initialize("Policy", "")

    'Pbx type combobox
    If IsTrue(libBranding.GetBrandingText("DemoPbx", "1")) Then
      ' DemoPbx defaults to "1", so the none and demonstration entries lead the list unless
      ' branding turns them off.
      pbxType.Items.AddRange(New Object() {QT("(None)"), QT("Demonstration")})
    End If
    sShowPbxTypes = libBranding.GetBrandingText("CONFIGPBXTYPES", "*")
    ' The full built-in list is used when CONFIGPBXTYPES is "*" (its default), or in beta when
    ' PartnerId plus a comma is found in the inline list. The "xxx" default never matches, so an
    ' unset PartnerId relies on CONFIGPBXTYPES alone.
    If sShowPbxTypes = "*" Or (gBeta And InStr("Adp,Qgate,Sage,Plus,", libBranding.GetBrandingText("PartnerId", "xxx") & ",", vbTextCompare) > 0) Then
      pbxType.Items.AddRange(New Object() {"3Com NBX", "3CX", "Aastra 400", "Aastra 800", "Aastra Intelligate",
                                    "Aastra OpenCom", "Alcatel OmniPCX Office", "Alcatel OmniPCX Enterprise",
                                    "Evlador COMmander", "Evlador COMpact", "Avaya BCM", "Avaya CM",
                                    "Avaya Definity", "Avaya IP Office", "BroadWorks XSI-CTI", "BroadWorks XSI-TLS", "BroadWorks XSI-HTTP",
                                    "Cisco CME", "Cisco UC500", "Cisco UCM", "Cisco CSTA", "elmeg hybird",
                                    "Gigaset hybird", "Gigaset T640", "InterTel Axxess", "InterTel CS",
                                    "IPFX", "LG iPECS", "LG iPECS Cloud", "LG ipLDK", "LG LDK", "LG eMG80", "LG UCP",
                                    "M5", "Mitel 3000", "Mitel 3300", "Mitel 5000", "NEC Aspire", "NEC SL1100",
                                    "NEC SV8100", "NEC SV9100", "NEC XN120", "Panasonic KX", "Panasonic NS", "Quantum",
                                    "Samsung OfficeServ", "Samsung SCM", "ShoreTel", "Snom ONE",
                                    "SpliceCom Maximiser OS", "Tapi (Generic)", "Solvimex Strata CIX", "Solvimex IPedge",
                                    "Unify 3000", "Unify 4000", "Unify OpenScape Business", "Unify OpenScape Office",
                                    "Versatility", "Vodia", "Voicenet"})

      ' Beta builds append further types after a "--Beta--" separator entry.
      If gBeta Then
        pbxType.Items.Add("--Beta--")
        pbxType.Items.Add("4PSA")
        pbxType.Items.Add("Aastra Application Link")
        pbxType.Items.Add("Aastra MX")
        pbxType.Items.Add("Allworx")
        pbxType.Items.Add("Altigen")
        pbxType.Items.Add("Asterisk")
        pbxType.Items.Add("Avaya CCT")
        pbxType.Items.Add("Avaya CS1000")
        pbxType.Items.Add("Axeos")
        pbxType.Items.Add("Broadsoft M6")
        pbxType.Items.Add("Centile Istra")
        pbxType.Items.Add("ClearVox")
        pbxType.Items.Add("Digium Switchvox")
        pbxType.Items.Add("Fonality")
        pbxType.Items.Add("FreePBX")
        pbxType.Items.Add("Genband A2")
        pbxType.Items.Add("Genband Nuvia")
        pbxType.Items.Add("Grandstream UCM")
        pbxType.Items.Add("HTTP Handsets")
        pbxType.Items.Add("Innovaphone")
        pbxType.Items.Add("Intelbras Impacta")
        pbxType.Items.Add("IP Cortex")
        pbxType.Items.Add("IQPBX")
        pbxType.Items.Add("LCC")
        pbxType.Items.Add("Metaswitch")
        pbxType.Items.Add("MyPBX")
        pbxType.Items.Add("MDS Cloud")
        pbxType.Items.Add("NEC SV8300")
        pbxType.Items.Add("NEC SV8500")
        pbxType.Items.Add("NEC SV9500")
        pbxType.Items.Add("NetSapiens")
        pbxType.Items.Add("Nfon")
        pbxType.Items.Add("NTA")
        pbxType.Items.Add("PortaOne")
        pbxType.Items.Add("Sangoma FreePBX")
        pbxType.Items.Add("Skype For Business")
        pbxType.Items.Add("Tadiran Aeonix")
        pbxType.Items.Add("Tadiran Coral")
        pbxType.Items.Add("Telepo")
        pbxType.Items.Add("Tiptel Cloud")
        pbxType.Items.Add("uaCSTA Handsets")
        pbxType.Items.Add("Unify 5000")
        pbxType.Items.Add("Unify 8000")
        pbxType.Items.Add("Unify Realitis")
        pbxType.Items.Add("Universe")
        pbxType.Items.Add("Zultys MX")
        pbxType.Items.Add("Zycoo CooVox")

      End If
    Else
      ' Otherwise the branded list is split on commas and added as it is, without trimming: "A, B"
      ' yields "A" and " B".
      pbxType.Items.AddRange(sShowPbxTypes.Split(","c))
    End If

    ' The -Relay command-line switch, matched in any case, adds a relay entry after all other
    ' types.
    If InStr(Command(), "-Relay", vbTextCompare) Then
      pbxType.Items.Add(QT("Relay Connection"))
    End If

    ' The help form returned by ShowHelp is kept in m_HelpForm.
    m_HelpForm = ShowHelp(Me, 1128)

    ' Special wizard mode shows the panel for the ConfigSpecial text and hides the licence
    ' buttons.
    If Len(sm) > 0 Then
      ShowWizardPanel(sm)
      licButtons.Visible = False
    End If

    ' Cleared last so the form opens unmodified, whatever the earlier steps did to the flag.
    bDirty = False
  End Sub

End Class
