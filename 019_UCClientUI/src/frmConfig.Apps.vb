' Handles the application-integration settings of the configuration form: previewing and picking
' sound files, managing the grid of dialing applications, and discovering and setting up contact
' add-ins. RenderSettingsCrm runs in two passes. Called with Nothing, it scans add-in DLLs and
' stores the result in gxAddins; if the form is visible, it then calls itself through BeginInvoke
' with that packet to fill the setAppType list. Once the list is filled, m_CrmReady is set and any
' queued CRM id is loaded. setAppEnable_Click uses the button's Tag as a small state machine, and
' on setup SetApp builds option panels from the controls the chosen add-in exposes.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports UCClient
Imports UCClient.UCInterfaces

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The sender's name picks both the target box, from characters 4 to 7 (e.g. "btnRingingPlay"
    ''' gives "Ring"), and the action: a name ending in "Play" previews the sound, any other opens a
    ''' file dialog. A name that maps to no sound box exits without doing anything.
    ''' </summary>
    Private Sub btnLoadPlay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRingingLoad.Click, btnRingingPlay.Click, btnWaitingLoad.Click, btnWaitingPlay.Click, btnMessageLoad.Click, btnMessagePlay.Click
        On Error GoTo PROC_ERR

        Dim xPlay As String = ""
        Dim oCtl As System.Windows.Forms.TextBox
        Select Case UCase(Mid(sender.name, 4, 4))
            Case "RING"
                oCtl = Me.setRingingSound
            Case "WAIT"
                oCtl = Me.setWaitingSound
            Case "MESS"
                oCtl = Me.setMessageSound
            Case Else
                Exit Sub
        End Select

        If UCase(Strings.Right(sender.name, 4)) = "PLAY" Then
            ' All three boxes are previewed with SoundType.Message; only the path in the box
            ' differs. Any text left in xPlay afterwards is shown as a warning.
            PlaySound(SoundType.Message, oCtl.Text, xPlay)
            If Len(xPlay) > 0 Then MsgBox(xPlay, MsgBoxStyle.Exclamation, gAppDisplayName)
        Else
            Dim dlgSound As New OpenFileDialog
            dlgSound.CheckFileExists = True
            dlgSound.DefaultExt = "wav"
            dlgSound.DereferenceLinks = True
            dlgSound.FileName = oCtl.Text
            dlgSound.Filter = QT("Sound files") & " (*.wav;*.mid)|*.wav;*.mid|" & QT("All files") & " (*.*)|*.*"
            ' The dialog starts in the per-user application data folder, in a subfolder named
            ' gAppName followed directly by "Sounds", with no separator between them.
            dlgSound.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & gAppName & "Sounds"
            dlgSound.Multiselect = False
            If dlgSound.ShowDialog() = Windows.Forms.DialogResult.OK Then
                oCtl.Text = dlgSound.FileName
            End If
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ frmConfig.btnLoadPlay_Click")
        Resume Next
    End Sub
    Private Sub setDialApp_CheckedChanged(sender As Object, e As EventArgs) Handles setDialApp.CheckedChanged
        On Error GoTo PROC_ERR

        ' The dialing grid can only be used while dialing from applications is switched on.
        grdDialing.Enabled = setDialApp.Checked

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ frmConfig.setDialApp_CheckedChanged")
        Resume Next
    End Sub
    ''' <summary>
    ''' Six buttons are routed by the sender's full name, upper-cased. Edit and Delete act on the
    ''' first selected grid row.
    ''' </summary>
    Private Sub setDialApp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles setDialAppEdit.Click, setDialAppAdd.Click, setDialAppDelete.Click, setDialAppImport.Click, setDialAppExport.Click, setDialAdvanced.Click
        On Error GoTo PROC_ERR

        Dim I As Integer
        Dim dbFile As dbPacket

        Dim dlgResult As DialogResult
        Select Case UCase(sender.name)
            Case "SETDIALAPPADD"
                Dim oForm As New frmDialDetect
                oForm.Owner = Me
                ' frmDialDetect starts from an empty packet. On success, the "Modify" values set
                ' the four dialing check boxes, with each box's current state as the default, and
                ' each sub-packet under "Add" is appended as a new grid row.
                Dim oResult As dbResult = oForm.AttemptConfigure("", New dbPacket())
                If oResult.Success Then
                    dbFile = oResult.Packet

                    setDialApp.Checked = IsTrue(dbFile.Value("Modify\ApplicationOn", setDialApp.Checked))
                    setDialClipboard.Checked = IsTrue(dbFile.Value("Modify\ClipboardOn", setDialClipboard.Checked))
                    setDialTapi.Checked = IsTrue(dbFile.Value("Modify\TapiOn", setDialTapi.Checked))
                    ' The web-link state is read from "Modify\InternetOn", then from
                    ' "Modify\InternetLinkOn", and finally falls back to the box's current state.
                    setDialWebLink.Checked = IsTrue(dbFile.Value("Modify\InternetOn", dbFile.Value("Modify\InternetLinkOn", setDialWebLink.Checked)))

                    For Each oDial As dbPacket In dbFile.SubPacket("Add").SubPackets
                        I = grdDialing.Rows.Add(resBlank)
                        SetDialRow(I, oDial)
                    Next

                End If

            Case "SETDIALAPPEDIT"
                Dim oForm As New frmDialRec
                oForm.Owner = Me
                dbFile = grdDialing.SelectedRows(0).Tag
                Dim oResult As dbResult = oForm.AttemptConfigureDial(QT("Edit"), dbFile)
                If oResult.Success Then
                    ' The Result value is blanked on the returned packet before it replaces the
                    ' selected row's data.
                    oResult.Packet.Value("Result") = ""
                    Call SetDialRow(grdDialing.SelectedRows(0).Index, oResult.Packet)
                End If

            Case "SETDIALAPPDELETE"
                grdDialing.Rows.Remove(grdDialing.SelectedRows(0))
                ' The selection handler is called with Nothing arguments so dependent controls are
                ' refreshed after the row is removed.
                Call grdDialing_SelectionChanged(Nothing, Nothing)

            Case "SETDIALAPPIMPORT"
                dlgImport.FileName = "dial.settings"
                dlgImport.Filter = QT("Settings file") & "|*.settings"
                dlgImport.Title = QT("Import settings")
                dlgResult = dlgImport.ShowDialog
                If dlgResult = Windows.Forms.DialogResult.OK Then
                    ' The file text is parsed into a packet. A Nothing or invalid packet ends the
                    ' handler with no rows added. Otherwise each top-level sub-packet is appended
                    ' as a row, and existing rows are kept.
                    dbFile = UCDatabase.StringToPacket(My.Computer.FileSystem.ReadAllText(dlgImport.FileName))
                    If dbFile Is Nothing Then
                        Exit Sub
                    Else
                        If dbFile.Valid = False Then Exit Sub
                    End If

                    For Each oDial As dbPacket In dbFile.SubPackets
                        I = grdDialing.Rows.Add(resBlank)
                        SetDialRow(I, oDial)
                    Next

                End If

            Case "SETDIALAPPEXPORT"
                dlgExport.FileName = "dial.settings"
                dlgExport.Filter = QT("Settings file") & "|*.settings"
                dlgExport.Title = QT("Export settings")
                dlgResult = dlgExport.ShowDialog
                If dlgResult = Windows.Forms.DialogResult.OK Then
                    ' Each row's Tag packet goes under a "Settings" root, and its XML overwrites
                    ' the chosen file. Import reads back the sub-packets of that root.
                    dbFile = New dbPacket("Settings")
                    For Each oRow As DataGridViewRow In grdDialing.Rows
                        dbFile.Append(oRow.Tag)
                    Next

                    My.Computer.FileSystem.WriteAllText(dlgExport.FileName, dbFile.OuterXml, False)
                End If

            Case "SETDIALADVANCED"
                Dim oForm As New frmEdit
                oForm.Owner = Me
                ' The advanced dialing rules live on the button's Tag. frmEdit receives the
                ' current packet, and whatever it returns replaces it.
                dbFile = setDialAdvanced.Tag
                dbFile = oForm.ShowDialingRules(dbFile)
                setDialAdvanced.Tag = dbFile

        End Select

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ frmConfig.setDialApporWeb_Click")
        Resume Next
    End Sub

    Public Sub RenderSettingsCrm(ByVal state As Object)
        On Error GoTo PROC_ERR

        Dim xAddins As String
        Dim xExclude As String

        ' The include list is wrapped in commas and doubled commas are collapsed. With the
        ' defaults "*" and "", ",*,," becomes ",*," (three characters), which the length test
        ' further down treats as "include everything".
        xAddins = Replace("," & GetBrandingText("AddinInclude", "*") & "," & GetBrandingText("CrmPartners", "") & ",", ",,", ",")
        xExclude = "," & GetBrandingText("AddinExclude", "*") & ","
        Dim xAppName As String                 'Extracted name of the file (from reg key) to see if it has already been set up.
        Dim xTerm As String = ""

        If state Is Nothing Then
            Dim bHide As Boolean = IsTrue(GetBrandingInteger("HideInvalidCrm", "0"))
            Dim xClientCrm As String = GetBrandingText("CLIENT-CRM", "")
            m_CrmReady = False

            ' Each later source overrides the earlier one: branding, then user settings, then
            ' machine settings, then a non-empty registry Include value. Values from these later
            ' sources are used as stored, without re-wrapping in commas.
            xAddins = CStr(xUserSettings.Value("AddinInclude", xAddins))
            xExclude = CStr(xUserSettings.Value("AddinExclude", xExclude))

            xAddins = CStr(xMachineSettings.Value("AddinInclude", xAddins))
            xExclude = CStr(xMachineSettings.Value("AddinExclude", xExclude))

            Dim xInclude As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Classes\Evtavan", "Include", xAddins)
            If Len(xInclude) > 0 Then xAddins = xInclude

            'beta only?
            If m_Beta Then
                Debug.Print("frmConfig.RenderSettingsCrm: BETA, clearing addin(s) settings.")
                ' In beta, both lists are emptied: an empty include list (length 0) admits every
                ' type, and an empty exclude list filters none.
                xAddins = ""
                xExclude = ""
            End If

            Dim xAddinsFound As New dbPacket
            ' Only the top level of the application folder is searched, for "addin*.dll" and
            ' "devOutlook.dll". Any path containing "ADDINS4." in any case is skipped.
            For Each xFoundName As String In My.Computer.FileSystem.GetFiles(My.Application.Info.DirectoryPath, FileIO.SearchOption.SearchTopLevelOnly, "addin*.dll", "devOutlook.dll")

                If InStr(xFoundName, "ADDINS4.", CompareMethod.Text) > 0 Then Continue For

                'check and load assembly..
                Dim assFound As Assembly = Assembly.LoadFile(xFoundName)
                ' A failure in GetExportedTypes is swallowed, leaving assTypes as Nothing, so that
                ' file is listed as "<name> - not installed" instead of being examined.
                On Error Resume Next
                Dim assTypes() As Type = Nothing
                assTypes = assFound.GetExportedTypes
                On Error GoTo PROC_ERR
                If assTypes Is Nothing Then
                    xAppName = FileEnd(xFoundName)
                    ' Taking the value from FileEnd, "addins.Foo.dll" becomes "Foo.dll" and then
                    ' "Foo", and "addinBar.dll" becomes "Bar".
                    xAppName = Replace(xAppName, "addins.", "", 1, , CompareMethod.Text)
                    xAppName = Replace(xAppName, "addin", "", 1, , CompareMethod.Text)
                    xAppName = Strings.Left(xAppName, InStr(xAppName & ".", ".") - 1)
                    ' Filename is stored relative to the application folder; SetApp joins it back
                    ' onto that folder.
                    Dim oNo As New dbPacket("App", "Name=" & xAppName & ",Filename=" & Replace(xFoundName, My.Application.Info.DirectoryPath & "\", "", 1, , CompareMethod.Text))
                    oNo.Value("Description") = xAppName & " - not installed"
                    xAddinsFound.Append(oNo)
                Else
                    'see if it implements the IDeviceContacts interface..
                    For Each assType As Type In assTypes

                        ' Only types exposing IDeviceContacts, looked up case-insensitively, are
                        ' candidates. ContactsBase and names starting with an underscore are
                        ' skipped.
                        If assType.GetInterface("IDeviceContacts", True) IsNot Nothing Then

                            'if we have already defined, ignore..
                            If UCase(assType.Name) = "CONTACTSBASE" Then Continue For
                            If Strings.Left(assType.Name, 1) = "_" Then Continue For

                            ' A type whose name appears between commas in the exclude list is
                            ' dropped before any further test.
                            If InStr(xExclude, "," & assType.Name & ",", CompareMethod.Text) > 0 Then
                                Continue For
                            Else
                                'add join string to the list..
                                xTerm = xTerm & assType.Name & ","
                            End If

                            ' InStr returns a position, and any non-zero value counts as True. An
                            ' include list of three characters or fewer (",*," or empty) admits
                            ' every type; otherwise the type name must appear between commas.
                            If Len(xAddins) <= 3 OrElse InStr(xAddins, "," & assType.Name & ",", CompareMethod.Text) Then
                            Else
                                Continue For
                            End If

                            ' When the HideInvalidCrm branding flag is set in CLIENT mode, only
                            ' types named in the CLIENT-CRM branding list pass.
                            If bHide And m_Mode = "CLIENT" Then
                                If InStr("," & xClientCrm & ",", "," & assType.Name & ",", CompareMethod.Text) = 0 Then Continue For
                            End If

                            'found one.. so now try to load... we do this at the time of rendering to prevent loads of crap being rendered all the time.
                            Dim oInstance As UCClient.Interfaces.IDeviceContacts = CreateNetObjectFrom(xFoundName, assType.FullName)
                            If oInstance Is Nothing Then Continue For

                            Dim oApp As New dbPacket("App", "Name=" & assType.FullName & ",Filename=" & Replace(xFoundName, My.Application.Info.DirectoryPath & "\", "", 1, , CompareMethod.Text))
                            xAppName = CStr(oInstance.GetProperty("Name"))
                            If Len(xAppName) = 0 Then xAppName = assType.Name
                            oApp.Value("Description") = xAppName
                            xAddinsFound.Append(oApp)
                            oInstance = Nothing
                        End If

                    Next
                End If
            Next
            ' gxAddins is updated even when the form is hidden. Rendering is queued onto the UI
            ' thread only when the form is visible; otherwise m_CrmReady stays False.
            gxAddins = xAddinsFound
            If Me.Visible Then BeginInvoke(New Delegate_RenderSettingsCrm(AddressOf RenderSettingsCrm), xAddinsFound)
        Else
            Dim xAddinsFound As dbPacket = state
            ' Rendering pass: the list is rebuilt with a "(Please select)" placeholder at index 0,
            ' which is then selected. Each found packet gets its Id copied from Name and its
            ' description translated, and ToStringName makes the combo display the description.
            setAppType.Items.Clear()

            Dim oApp As New dbPacket("App")
            oApp.Value("Description") = "(" & QT("Please select") & ")"
            oApp.ToStringName = "Description"
            setAppType.Items.Add(oApp)

            For Each oApp In xAddinsFound.SubPackets
                oApp.Value("Id") = oApp.Value("Name")
                oApp.Value("Description") = QT(oApp.Value("Description"))
                oApp.ToStringName = "Description"
                setAppType.Items.Add(oApp)
            Next
            setAppType.SelectedIndex = 0

            ' A CRM id queued in m_CrmPendingId while the list was not ready is loaded now, then
            ' cleared.
            m_CrmReady = True
            If Len(m_CrmPendingId) > 0 Then
                LoadCrmConfig(m_CrmPendingId)
                m_CrmPendingId = ""
            End If
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ frmConfig.RenderSettingsCrm")
        Resume Next
    End Sub

    Private Sub setAppEnable_Click(ByVal sender As Object, ByVal e As EventArgs) Handles setAppEnable.Click
        On Error GoTo PROC_ERR

        ' setAppType is locked in every branch. The Tag moves from SET to DISABLE, and then
        ' toggles between DISABLE and ENABLE, switching the option and test panels on or off.
        setAppType.Enabled = False
        Select Case setAppEnable.Tag
            Case "SET"
                ' A new upper-case GUID on pnlCRM.Tag becomes the id of the configuration being
                ' set up.
                pnlCRM.Tag = UCase(GetGuid())
                Me.HeaderSection.Text = setAppName.Text
                setAppEnable.Text = QT("Disabl&e", True)
                setAppEnable.Tag = "DISABLE"
                ' If SetCrmConfig succeeds, the chosen add-in's options are built under the new
                ' id. Otherwise the current panel name is cleared and the CRM item is clicked
                ' again to redraw it. The button is re-enabled either way.
                If SetCrmConfig() Then
                    SetApp(setAppType.SelectedItem, pnlCRM.Tag)
                Else
                    m_CurrPanel = ""
                    ItemClick("CRM", Nothing)
                End If
                setAppEnable.Enabled = True

            Case "ENABLE"
                setAppEnable.Text = QT("Disabl&e", True)
                setAppEnable.Tag = "DISABLE"
                pnlCRMOptions.Enabled = True
                pnlCRMTest.Enabled = True

            Case "DISABLE"
                setAppEnable.Text = QT("&Enable", True)
                setAppEnable.Tag = "ENABLE"

                pnlCRMOptions.Enabled = False
                pnlCRMTest.Enabled = False

        End Select

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ frmConfig.setAppEnable_Click")
        Resume Next
    End Sub

    Public Sub SetApp(ByVal xApp As dbPacket, ByVal sId As String)
        On Error GoTo PROC_ERR

        ' Exits without change when no packet is given, when it has no Filename, or when the
        ' object cannot be created.
        If xApp Is Nothing Then Exit Sub

        If Len(xApp.Value("Filename") & "") = 0 Then Exit Sub

        Dim oDev As UCClient.Interfaces.IDevice = Nothing
        oDev = CreateNetObjectFrom(My.Application.Info.DirectoryPath & "\" & xApp.Value("Filename"), xApp.Value("Name"))
        If oDev Is Nothing Then Exit Sub

        Dim oCfg As dbPacket = Nothing
        ' An id not found in cfgCrm, such as a freshly generated GUID, gets a new empty
        ' "Configuration" packet.
        If cfgCrm.TryGetValue(sId, oCfg) = False Then
            oCfg = New dbPacket("Configuration")
        End If

        ' Old add-in controls are disposed and the panel height is reset before rebuilding.
        DisposeCrmControls()

        Dim pos As Integer
        pnlCRMOptions.Height = 0

        oDev.SetProperty("Translation", gTranslate)
        oDev.SetProperty("Branding", Branding)

        Dim xControls As dbPacket = oDev.GetProperty("ConfigurationControls")
        Dim xCapabilities As dbPacket = oDev.GetProperty("Capabilities")

        Dim oPanel As ctlConfigPanel
        Dim oControl As System.Windows.Forms.Control
        ' Each ConfigurationControls entry names an Id that the device returns as a control;
        ' entries with no control are skipped. Panels are stacked by accumulating heights: panels
        ' 40 and 60 high put the third at y=100.
        For Each oMember As dbPacket In xControls.SubPackets

            oPanel = New ctlConfigPanel

            oControl = Nothing
            oControl = CType(oDev.GetProperty(oMember.Value("Id")), System.Windows.Forms.Control)
            If oControl Is Nothing Then Continue For

            oPanel.Visible = True
            oControl.Visible = True
            oPanel.Parent = pnlCRMOptions
            oPanel.Location = New System.Drawing.Point(0, pos)
            oPanel.Width = pnlCRMOptions.Width
            System.Windows.Forms.Application.DoEvents()

            ' ShowAppointments is written to the shared configuration before each panel.
            ' First-party builds use the HasAvailability branding value; all others use "2".
            oCfg.Value("ShowAppointments") = IIf(m_FirstParty, GetBrandingInteger("HasAvailability", "0"), "2")
            oPanel.SetConfigControl(QT(oMember.Value("Name")), oControl, oCfg)
            AddHandler oPanel.Resize, AddressOf pnlCRMOptions_Resize
            pos += oPanel.Height

        Next

        ' A false Cache capability forces the box unchecked and locked; a false Live capability
        ' forces it checked and locked. Live is tested second, so it wins when both are false.
        ' With both at their default of "1", the box stays enabled.
        setAppCache.Enabled = True
        If xCapabilities IsNot Nothing Then
            If IsFalse(xCapabilities.Value("Cache", "1")) Then
                setAppCache.Checked = False
                setAppCache.Enabled = False
            End If
            If IsFalse(xCapabilities.Value("Live", "1")) Then
                setAppCache.Checked = True
                setAppCache.Enabled = False
            End If

        End If
        ' Called directly so the panels are laid out once after the rebuild, as well as on each
        ' later panel resize.
        pnlCRMOptions_Resize(Nothing, Nothing)
        pnlCRMTest.Visible = True
        pnlCRMMode.Visible = True


PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ frmConfig.SetApp")
        Resume Next
    End Sub

End Class
