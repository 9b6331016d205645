' Turns the configuration form's grids and CRM option panels into dbPacket trees, and runs a test
' contact search against a CRM module before its settings are saved. Each grid row carries its
' packet in its Tag, and the Get*Boxes functions gather those packets in row order. GetCrmConfig
' merges the values reported by each CRM option panel with the chosen type, name, cache and
' frequency fields. setAppTestSearch_Click uses that packet to create, initialize and load a
' module held in devTest, and setAppTestShow_Click later reuses that instance. Every routine sends
' runtime errors to DealError with its own location tag and then resumes at the statement after
' the one that failed.
Imports UCClient
Imports UCClient.Interfaces

Partial Public Class frmConfig
    Inherits Form

    ''' <summary>
    ''' Builds an "ApplicationTextboxes" packet from the dialing grid, keyed Textbox1, Textbox2 and
    ''' so on in display order. With three rows the keys are Textbox1 to Textbox3, and an empty grid
    ''' returns the bare root packet.
    ''' </summary>
    Public Function GetDialingBoxes() As dbPacket
        On Error GoTo errorhandler
        Dim i As Integer
        Dim pkt As dbPacket
        Dim textboxesPacket As New dbPacket("ApplicationTextboxes")
        i = 1
        For Each bRow As DataGridViewRow In grdDialing.Rows
            pkt = Nothing
            pkt = CType(bRow.Tag, dbPacket)
            ' Type is compared in upper case, so "Windows" also matches. A Windows entry whose
            ' Application has no dot, such as "notepad", is blanked, while "notepad.exe" is kept.
            ' This edits the packet taken from the row's Tag before it is added.
            If UCase(pkt.Value("Type")) = "WINDOWS" And InStr(pkt.Value("Application"), ".") = 0 Then pkt.Value("Application") = ""
            textboxesPacket.SubPacket("Textbox" & i) = pkt
            i = i + 1
        Next
        Return textboxesPacket

errorhandler:
        DealError(Err.Description & " @ frmConfig.GetDialingBoxes")
        ' Resume Next continues after the failing statement, so a bad row is reported and the loop
        ' goes on to the next row.
        Resume Next
    End Function

    ''' <summary>
    ''' Same collection pattern over the recording grid, with keys Application1, Application2 and so
    ''' on under a root named "Applications".
    ''' </summary>
    Public Function GetRecordingBoxes() As dbPacket
        On Error GoTo errorhandler
        Dim i As Integer
        Dim pkt As dbPacket
        Dim packet As New dbPacket("Applications")

        i = 1
        For Each bRow As DataGridViewRow In grdRecording.Rows
            pkt = Nothing
            pkt = CType(bRow.Tag, dbPacket)
            packet.SubPacket("Application" & i) = pkt
            i = i + 1
        Next
        Return packet

errorhandler:
        DealError(Err.Description & " @ frmConfig.GetRecordingBoxes")
        Resume Next
    End Function

    ''' <summary>
    ''' Events use the same "Applications" root name as recordings but key their entries Event1,
    ''' Event2 and so on.
    ''' </summary>
    Public Function GetEventBoxes() As dbPacket
        On Error GoTo errorhandler
        Dim i As Integer
        Dim pkt As dbPacket
        Dim packet As New dbPacket("Applications")

        i = 1
        For Each bRow As DataGridViewRow In grdEvents.Rows
            pkt = Nothing
            pkt = CType(bRow.Tag, dbPacket)
            packet.SubPacket("Event" & i) = pkt
            i = i + 1
        Next
        Return packet

errorhandler:
        DealError(Err.Description & " @ frmConfig.GetEventBoxes")
        Resume Next
    End Function

    ''' <summary>
    ''' Returns Nothing when no CRM type is selected, so callers must check for it. Otherwise it
    ''' returns a "Configuration" packet whose declared type is Object.
    ''' </summary>
    Public Function GetCrmConfig() As Object
        On Error GoTo errorhandler

        Dim ctl As Control
        Dim crmPanel As Control
        Dim tabPacket As New dbPacket("Configuration")
        If (setAppType.SelectedItem Is Nothing) Then Return Nothing
        For Each crmPanel In pnlCRMOptions.Controls
            ctl = Nothing
            ' The first control in each option panel that is not a Label is taken as the value
            ' source. Panels that hold only labels are skipped.
            For Each child As Control In crmPanel.Controls
                If Not TypeOf child Is Label Then
                    ctl = child
                    Exit For
                End If
            Next
            If ctl Is Nothing Then Continue For
            Dim pk As dbPacket = Nothing
            ' GetValues is called late bound through CObj, so any control type that exposes that
            ' method works, and a control without it raises a runtime error that goes to the
            ' handler.
            pk = CType(CObj(ctl).GetValues, dbPacket)
            For Each p As dbPacket In pk.SubPackets
                ' ADDINCONFIG sections from every panel, matched case-insensitively, are merged
                ' into one "addinconfig" subpacket. All other sections are appended at the top
                ' level.
                If UCase(p.Name) = "ADDINCONFIG" Then
                    Dim addinPacket As dbPacket = tabPacket.SubPacket("addinconfig", True)
                    For Each a As dbPacket In p.SubPackets
                        addinPacket.Append(a)
                    Next
                Else
                    tabPacket.Append(p)
                End If
            Next
        Next

        'Need to collapse addin packets and add in short name, filename, etc.
        tabPacket.value("ShortName") = setAppType.SelectedItem("Name")
        tabPacket.value("Filename") = setAppType.SelectedItem("Filename")
        tabPacket.Value("Name") = setAppName.Text
        tabPacket.Value("Cached") = IIf(setAppCache.Checked, "1", "0")
        ' Val reads the leading number and stops at the first character it cannot parse, so "15
        ' min" gives "15" and an empty box gives "0".
        tabPacket.value("Frequency") = Val(setAppFrequency.Text) & ""
        Return tabPacket

errorhandler:
        DealError(Err.Description & " @ frmConfig.GetCrmConfig")
        Resume Next
    End Function

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        On Error GoTo errorhandler
        ' The development control is disposed before the form closes.
        If Not m_DevControl Is Nothing Then m_DevControl.dispose()

        Me.Close()
        Exit Sub

errorhandler:
        DealError(Err.Description & " @ frmConfig.btnCancel_Click")
        Resume Next
    End Sub

    Private Sub setAppTestTel_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles setAppTestTel.TextChanged
        On Error GoTo errorhandler
        ' The test search is available only while the phone box has text.
        setAppTestSearch.Enabled = (Len(setAppTestTel.Text) > 0)
        Exit Sub

errorhandler:
        DealError(Err.Description & "  @  frmConfig.setAppTestTel_TextChanged")
        Resume Next
    End Sub

    ''' <summary>
    ''' The module is rebuilt only when its type name or generated configuration differs from the
    ''' signature kept in sTest, so repeated searches with unchanged settings reuse the loaded
    ''' instance.
    ''' </summary>
    Private Sub setAppTestSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles setAppTestSearch.Click
        On Error GoTo errorhandler
        Dim result As New dbResult("SUCCESS")
        Dim defPacket As dbPacket
        Dim selPacket As dbPacket = setAppType.SelectedItem
        defPacket = GetCrmConfig()
        ' Blocking is forced to "1" for the test only, on the packet built here.
        defPacket.Value("Blocking") = "1"
        If Not devTest Is Nothing AndAlso sTest <> selPacket.Value("Name") & ":" & defPacket.DebugOutput Then
            devTest.Unload()
            devTest = Nothing
        End If
        If devTest Is Nothing Then
            sTest = selPacket.Value("Name") & ":" & defPacket.DebugOutput
            ' The module is created from a file in the application directory, named by the
            ' selected item's Filename. The button stays disabled through initialization and
            ' loading and is re-enabled at the end.
            devTest = CreateNetObjectFrom(My.Application.Info.DirectoryPath & "\" & selPacket.Value("Filename"), selPacket.Value("Name"))
            setAppTestSearch.Enabled = False
            If devTest Is Nothing Then
                result = New dbResult("FAILURE", "ABORTED")
            Else
                devTest.SetProperty("Translation", gTranslate)
                devTest.SetProperty("Branding", libBranding.Branding)
                ' Translation and branding are set before Initialize, and Load runs only when
                ' Initialize succeeds.
                result = devTest.Initialize(defPacket)
                If result.Success Then
                    setAppTestResult.Text = QT("Loading") & "..."
                    result = devTest.Load()
                End If
            End If
        End If
        If result.Success Then
            Dim searchPacket As New dbPacket
            searchPacket.Value("Telephone") = Trim(setAppTestTel.Text)
            Dim locPacket As dbPacket = CType(gDevice.GetProperty("Location"), dbPacket)
            searchPacket.Value("CountryCallingCode") = locPacket.Value("Country\Code")
            searchPacket.Value("CountryCode") = locPacket.Value("Country\CountryCode")
            searchPacket.Value("LanguageCode") = locPacket.Value("Country\LanguageCode")
            ' MaxRows of 2 caps the test lookup to two contacts, but only the first is displayed.
            searchPacket.Value("MaxRows") = 2
            result = devTest.Search("CONTACT", searchPacket)
        Else
            ' When creation, initialization or loading fails, devTest is cleared so the next click
            ' builds a fresh instance. A failed search alone keeps the loaded module.
            devTest = Nothing
        End If
        setAppTestShow.Enabled = result.Success
        If result.Success Then
            setAppTestResult.Text = result.FirstEntity.DebugOutput
            ' The first contact's XML is stored in the result box's Tag so the Show button can
            ' read its Id later.
            setAppTestResult.Tag = result.FirstEntity.OuterXml
        Else
            setAppTestResult.Text = result.ErrorText
            setAppTestResult.Tag = ""
        End If
        setAppTestSearch.Enabled = True
        Exit Sub

errorhandler:
        DealError(Err.Description & "  @  frmConfig.setAppTestSearch_Click")
        Resume Next
    End Sub

    Private Sub setAppTestShow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles setAppTestShow.Click
        On Error GoTo errorhandler
        ' Parses the XML kept by the last successful search and asks the loaded module to show
        ' that contact by Id. If no module is loaded, the Show button is disabled instead.
        Dim packet As dbPacket = UCDatabase.StringToPacket(setAppTestResult.Tag)
        If devTest Is Nothing Then
            setAppTestShow.Enabled = False
        Else
            Dim result As dbResult = devTest.DoAction("ShowContact", packet.Value("Id"))
        End If
        Exit Sub

errorhandler:
        DealError(Err.Description & "  @  frmConfig.setAppTestShow_Click")
        Resume Next
    End Sub

    Private Sub grdDialing_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdDialing.CellDoubleClick
        On Error GoTo errorhandler
        ' A double-click acts like pressing Edit, passing the Edit button as sender.
        setDialApp_Click(setDialAppEdit, Nothing)
        Exit Sub

errorhandler:
        DealError(Err.Description & "  @  frmConfig.grdDialing_CellDoubleClick")
        Resume Next
    End Sub

    Private Sub grdDialing_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles grdDialing.SelectionChanged
        On Error GoTo errorhandler
        ' Delete, Edit and Export depend on at least one row being selected. The same rule applies
        ' to the events, recording and social grids, except that the social grid has no Export
        ' button.
        setDialAppDelete.Enabled = (grdDialing.SelectedRows.Count > 0)
        setDialAppEdit.Enabled = setDialAppDelete.Enabled
        setDialAppExport.Enabled = setDialAppDelete.Enabled
        Exit Sub

errorhandler:
        DealError(Err.Description & "  @  frmConfig.grdDialing_SelectionChanged")
        Resume Next
    End Sub

    Private Sub grdEvents_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles grdEvents.DoubleClick
        On Error GoTo errorhandler
        ' Unlike the dialing grid, this only edits when Edit is enabled, which requires a selected
        ' row.
        If setEventEdit.Enabled Then setEvent_Click(setEventEdit, Nothing)
        Exit Sub

errorhandler:
        DealError(Err.Description & "  @  frmConfig.grdEvents_DoubleClick")
        Resume Next
    End Sub

    Private Sub grdEvents_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles grdEvents.SelectionChanged
        On Error GoTo errorhandler
        setEventDelete.Enabled = (grdEvents.SelectedRows.Count > 0)
        setEventEdit.Enabled = setEventDelete.Enabled
        setEventExport.Enabled = setEventDelete.Enabled
        Exit Sub

errorhandler:
        DealError(Err.Description & "  @  frmConfig.grdEvents_SelectionChanged")
        Resume Next
    End Sub

    Private Sub grdRecording_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles grdRecording.SelectionChanged
        On Error GoTo errorhandler
        setRecDelete.Enabled = (grdRecording.SelectedRows.Count > 0)
        setRecEdit.Enabled = setRecDelete.Enabled
        setRecExport.Enabled = setRecDelete.Enabled
        Exit Sub

errorhandler:
        DealError(Err.Description & "  @  frmConfig.grdRecording_SelectionChanged")
        Resume Next
    End Sub

    Private Sub grdSocial_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdSocial.CellDoubleClick
        On Error GoTo errorhandler
        setSoc_Click(setSocEdit, Nothing)
        Exit Sub

errorhandler:
        DealError(Err.Description & "  @  frmConfig.grdSocial_CellDoubleClick")
        Resume Next
    End Sub

    Private Sub grdSocial_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles grdSocial.SelectionChanged
        On Error GoTo errorhandler
        setSocDelete.Enabled = (grdSocial.SelectedRows.Count > 0)
        setSocEdit.Enabled = setSocDelete.Enabled
        Exit Sub

errorhandler:
        DealError(Err.Description & "  @  frmConfig.grdSocial_SelectionChanged")
        Resume Next
    End Sub

    ''' <summary>
    ''' Also fires on Click. The name is filled in only for a new entry (empty CRM panel Tag) or
    ''' when the name box is empty.
    ''' </summary>
    Private Sub setAppType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles setAppType.SelectedIndexChanged, setAppType.Click
        On Error GoTo errorhandler
        If Len(setAppName.Text) = 0 Or Len(pnlCRM.Tag) = 0 Then
            ' Appending "(" guarantees InStr finds a match. "Sample" becomes "Sample(" and yields
            ' "Sample", while "Sample (x)" yields "Sample " with a trailing space kept.
            setAppName.Text = Strings.Left(setAppType.Text, InStr(setAppType.Text & "(", "(") - 1)
            ' Choosing any entry past the first, while the enable control is tagged "SET", runs
            ' its click logic.
            If setAppType.SelectedIndex >= 1 And setAppEnable.Tag = "SET" Then setAppEnable_Click(Nothing, Nothing)
        End If

        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  frmConfig.setAppType_SelectedIndexChanged")
        Resume Next
    End Sub


    ''' <summary>
    ''' pnlCRM.Tag holds the key of the CRM entry being edited, and an empty key means nothing is
    ''' saved to delete.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        On Error GoTo errorhandler
        Dim t As String = pnlCRM.Tag
        If Len(t) = 0 Then Exit Sub
        If cfgCrm.ContainsKey(t) Then                       ' Delete saved value
            cfgCrm.Remove(t)
            For Each ctl As Control In m_secCrm.ItemPanel.Controls
                ' Navigation controls belonging to the entry are found by their "CRM:" plus key
                ' Tag.
                If ctl.Tag = "CRM:" & t Then m_secCrm.ItemPanel.Controls.Remove(ctl)
            Next
        End If
        m_secCrm.RedrawSize()
        m_CurrPanel = ""
        ' After removal the section is resized, the current panel record is cleared and the first
        ' navigation item is selected.
        ItemClick(ctlItem.FirstItem.Tag, ctlItem.FirstItem)

        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  frmConfig.btnDelete_Click")
        Resume Next
    End Sub

    Private Sub setSoundMute_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles setSoundMute.CheckedChanged
        On Error GoTo errorhandler
        ' Only a Checked mute box disables the sound pickers. Unchecked and Indeterminate both
        ' leave them enabled.
        setRingingSound.Enabled = IIf(setSoundMute.CheckState = CheckState.Checked, False, True)
        setWaitingSound.Enabled = setRingingSound.Enabled
        Exit Sub

errorhandler:
        DealError(Err.Description & "  @  frmConfig.setSoundMute_CheckedChanged")
        Resume Next
    End Sub

    Private Sub btnClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClearHistory.Click, btnClearHints.Click, btnClearRecent.Click
        On Error GoTo errorhandler
        ' One handler serves three buttons and branches on the sender's control name, compared in
        ' upper case.
        Select Case UCase(sender.name)

            Case "BTNCLEARHISTORY"
                ContactCacheClear("01/01/01")

            Case "BTNCLEARHINTS"
                ' The hint is removed from the in-memory User section and also saved as an empty
                ' string, so both copies agree.
                m_Config.SubPacket("User").Remove("Hint")
                SaveSetting("User\Hint", "")

            Case "BTNCLEARRECENT"
                gTrayMenu.ClearRecent()
        End Select

        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  frmConfig.btnClear_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Stacks the CRM area vertically. The options panel's height becomes the lowest child bottom
    ''' (bottoms of 40 and 95 give 95, no children give 0), and the mode and test panels are placed
    ''' directly below it.
    ''' </summary>
    Private Sub pnlCRMOptions_Resize(ByVal sender As Object, ByVal e As EventArgs)
        On Error GoTo errorhandler
        Dim h As Integer = 0
        For Each t As Control In pnlCRMOptions.Controls
            h = Math.Max(h, t.Bottom)
            t.Width = pnlCRMOptions.Width
        Next
        pnlCRMOptions.Height = h
        pnlCRMMode.Width = pnlCRMOptions.Width
        pnlCRMMode.Top = pnlCRMOptions.Bottom
        pnlCRMTest.Top = pnlCRMMode.Bottom
        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  frmConfig.pnlCRMOptions_Resize")
        Resume Next
    End Sub

    Private Sub verUrl_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles verUrl.LinkClicked
        On Error GoTo errorhandler
        Diagnostics.Process.Start("http://" & verUrl.Text)
        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  frmConfig.LinkLabel1_LinkClicked")
        Resume Next
    End Sub

    Private Sub privacyUrl_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles PrivacyUrl.LinkClicked
        On Error GoTo errorhandler
        ' The privacy link's target comes from the control's Tag rather than its text.
        Diagnostics.Process.Start(PrivacyUrl.Tag)
        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  frmConfig.privacyUrl_LinkClicked")
        Resume Next
    End Sub
    ''' <summary>
    ''' The result starts as FAILURE/ABORTED and stays that way unless other code replaces it.
    ''' </summary>
    Public m_Result As New dbResult("FAILURE", "ABORTED")
    Public m_Config As New dbPacket
    Public m_DevType As String = "devUC"
    Dim m_DevMode As String = "MACHINE"
    Public m_CurrPanel As String = ""
    Dim m_Mobility As Boolean = False
    Public m_Mode As String = ""
    Dim m_Translated As Boolean = False
    Dim m_Caption As String = ""
    Dim m_CrmReady As Boolean = False
    Dim m_FirstParty As Boolean = False
    Dim m_CrmPendingId As String = ""
    Private m_RecordingLicense As String = ""
    Private m_SocialLicense As String = ""
    Private m_CitrixLicense As String = ""
    Private m_EventsLicense As String = ""
    Private m_SoftphoneLicense As String = ""
    Private m_MobilityLicense As String = ""
    Private m_Loading As Boolean = False
    Private m_Beta As Boolean = False
    Private m_AvailabilityEvents As New dbPacket
    Public m_Brandnumber As Int32 = 0
    Private m_Apply As Boolean = False
    ''' <summary>
    ''' Saved CRM configurations keyed by the same string held in pnlCRM.Tag. btnDelete_Click
    ''' removes entries from it.
    ''' </summary>
    Private cfgCrm As New Dictionary(Of String, dbPacket)

    Public Sub New()
        InitializeComponent()
        ' InitializeComponent must run first, because the toolbar buttons assigned images here are
        ' created there.
        setDialAppAdd.Image = Resources.GetPicture("Add16")
        setDialAppEdit.Image = Resources.GetPicture("Edit16")
        setDialAppDelete.Image = Resources.GetPicture("Delete16")
        setDialAppImport.Image = Resources.GetPicture("Import16")
        setDialAppExport.Image = Resources.GetPicture("Export16")
        setDialAdvanced.Image = Resources.GetPicture("Rule16")
        btnDialHelper.Image = Resources.GetPicture("Dialingoptions16")
        btnEula.Image = Resources.GetPicture("License16")
        setEventAdd.Image = Resources.GetPicture("Add16")
        setEventEdit.Image = Resources.GetPicture("Edit16")
        setEventDelete.Image = Resources.GetPicture("Delete16")
        setEventImport.Image = Resources.GetPicture("Import16")
        setEventExport.Image = Resources.GetPicture("Export16")
        setRecAdd.Image = Resources.GetPicture("Add16")
        setRecEdit.Image = Resources.GetPicture("Edit16")
        setRecDelete.Image = Resources.GetPicture("Delete16")
        setRecImport.Image = Resources.GetPicture("Import16")
        setRecExport.Image = Resources.GetPicture("Export16")
        Me.RightToLeft = gTranslate.RightToLeft
        ' CBool maps RightToLeft.No (0) to False and both Yes (1) and Inherit (2) to True, so
        ' mirrored layout follows any non-No translation setting.
        RightToLeftLayout = CBool(gTranslate.RightToLeft)
        HeaderSection.ImageRight = True
        ' The header takes the navigation panel's background colour and follows the translation's
        ' reading direction.
        HeaderSection.BackColor = NavPanel.BackColor
        HeaderSection.RightToLeft = gTranslate.RightToLeft
    End Sub
End Class
