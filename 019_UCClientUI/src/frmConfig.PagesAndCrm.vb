' Switches the settings dialog between its pages and edits CRM integration entries. ItemClick
' hides every page panel and saves pending CRM edits through SetCrmConfig when leaving a CRM page.
' It then shows the chosen panel, opens its help topic and fills it: LoadCrmConfig for CRM pages,
' and the version or log grids for the others. CRM entries live in cfgCrm, keyed by the id that
' LoadCrmConfig puts in pnlCRM.Tag and SetCrmConfig reads back, so a load must come before a save.
' Server detection broadcasts a UDP request, waits for a reply on a pool thread and passes the
' sender's address back to the UI thread through BeginInvoke.
Imports UCClient

Partial Public Class frmConfig
    Inherits Form

    ''' <summary>
    ''' The selected item is a dbPacket whose Id names the licence mode that SetCrmConfig checks
    ''' against the integration.
    ''' </summary>
    Public WithEvents cmbMode As ComboBox

    ''' <summary>
    ''' sPage has the form PAGE or PAGE:MODE, and both parts are upper-cased; for example "crm:abc"
    ''' gives page "CRM" and mode "ABC". A Nothing itm leaves the header as it was.
    ''' </summary>
    Public Sub ItemClick(ByVal sPage As String, ByVal itm As ctlItem)
        ' Any runtime error is reported through DealError and execution resumes at the next
        ' statement, so the later steps still run.
        On Error GoTo ErrorHandler : GoTo SkipErrorHandler
ErrorHandler: DealError(Err.Description & "  @  " & "frmConfig.ItemClick") : Resume Next
SkipErrorHandler:

        Dim pnl As Panel
        ' Appending ':' means InStr always finds a colon, so "Log" gives InStr 4 and an empty mode
        ' from Mid(sPage, 5), rather than repeating the name.
        Dim sMode As Object = UCase(Mid(sPage, InStr(sPage & ":", ":") + 1))

        sPage = UCase(Strings.Left(sPage, InStr(sPage & ":", ":") - 1))

        ' This returns before any panel is hidden, so the current page stays on screen.
        If sPage = "AVAILABILITY" And setUserMode3.Checked = True Then
            MsgBox(QT("'Availability' cannot be used unless the user is logged in.", False, "", ""), MsgBoxStyle.Exclamation, gAppDisplayName)
            Exit Sub
        End If

        ' Every page panel is hidden first, so only the one picked below ends up visible;
        ' btnDelete stays hidden unless LoadCrmConfig shows it for an existing entry.
        pnlCRM.Visible = False
        pnlDialing.Visible = False
        pnlInterface.Visible = False
        pnlLog.Visible = False
        pnlTelephony.Visible = False
        pnlVersions.Visible = False
        pnlRecording.Visible = False
        btnDelete.Visible = False
        pnlEvents.Visible = False
        pnlSocial.Visible = False
        pnlMobility.Visible = False
        pnlAudio.Visible = False
        pnlAvailability.Visible = False

        ' The edited fields are committed before m_CurrPanel is overwritten; this also runs when
        ' moving from one CRM entry to another, so the previous entry is saved first.
        If m_CurrPanel = "CRM" Or m_CurrPanel = "BETACRM" Then
            SetCrmConfig()
        End If

        m_CurrPanel = sPage

        ' An unknown page reaches Case Else and returns with every panel hidden and m_CurrPanel
        ' already set to that name.
        Select Case sPage

            Case "TELEPHONY"
                pnl = pnlTelephony
                Help.ShowHelpId(m_HelpForm, Me, 1013)

            Case "LICENSING"
                pnl = pnlTelephony
                Help.ShowHelpId(m_HelpForm, Me, 1013)

            Case "AUDIO"
                pnl = pnlAudio
                Help.ShowHelpId(m_HelpForm, Me, 1123)

            Case "MOBILITY"
                pnl = pnlMobility
                Help.ShowHelpId(m_HelpForm, Me, 1110)

            Case "INTERFACE"
                pnl = pnlInterface
                Help.ShowHelpId(m_HelpForm, Me, 1014)

            Case "DIALING OPTIONS"
                pnl = pnlDialing
                Help.ShowHelpId(m_HelpForm, Me, 1015)

            Case "RECORDING INTEGRATION"
                pnl = pnlRecording
                Help.ShowHelpId(m_HelpForm, Me, 1017)

            Case "ACTIVITIES"
                pnl = pnlTriggers
                Help.ShowHelpId(m_HelpForm, Me, 1111)

            Case "AVAILABILITY"
                pnl = pnlAvailability
                Help.ShowHelpId(m_HelpForm, Me, 1112)

            Case "SOCIAL NETWORKING"
                pnl = pnlSocial
                Help.ShowHelpId(m_HelpForm, Me, 1018)

            Case "CALL EVENTS"
                pnl = pnlEvents
                Help.ShowHelpId(m_HelpForm, Me, 1016)

            Case "CRM", "BETACRM", "LOCKED"
                pnl = pnlCRM
                Help.ShowHelpId(m_HelpForm, Me, 1019)

                ' BETACRM sets m_Beta and re-renders the CRM settings before the entry is loaded.
                If sPage = "BETACRM" Then
                    m_Beta = True
                    RenderSettingsCrm(Nothing)
                End If

                setAppEnable.Enabled = False

                ' The mode part of sPage is the cfgCrm key here; an empty mode opens a blank new
                ' entry.
                LoadCrmConfig(sMode)

                ' LoadCrmConfig shows btnDelete for an existing entry, so LOCKED must hide it
                ' again afterwards; the options and name are then disabled for viewing only.
                If sPage = "LOCKED" Then btnDelete.Visible = False
                pnlCRMOptions.Enabled = Not (sPage = "LOCKED")
                setAppName.Enabled = pnlCRMOptions.Enabled

            Case "VERSIONS"
                pnl = pnlVersions
                Help.ShowHelpId(m_HelpForm, Me, 1020)

                Dim sCopyright As String

                Dim dbv As dbPacket
                Dim sFile As String
                sFile = libBranding.GetBrandingText("VersionUrl", "")
                If Len(sFile) > 0 Then
                    ' The version check runs on a pool thread, and only when branding supplies a
                    ' VersionUrl.
                    System.Threading.ThreadPool.QueueUserWorkItem(AddressOf VersionCheck, sFile)
                End If

                lProduct.Text = gAppDisplayName
                ' Names longer than 20 characters switch to a 15-point bold font.
                If Len(gAppDisplayName) > 20 Then
                    lProduct.Font = New Font(lProduct.Font.FontFamily, 15, FontStyle.Bold)
                End If
                dbv = FileVersionInfo(Process.GetCurrentProcess.MainModule.FileName)
                Dim sBranding As String = libBranding.GetBrandingText("BrandingVersion", "")

                ' One partner id shows the bare version; any other adds the build, for example
                ' revision 412 with branding "X" gives "(Build: 412-X)", or "(Build: 412)" with no
                ' branding.
                If UCase(libBranding.GetBrandingText("PartnerId", "")) = "WELRIREX" Then
                    lVersion.Text = GetVersion()
                Else
                    lVersion.Text = GetVersion() & " (" & QT("Build:", False, "", "") & " " & Revision & IIf(Len(sBranding) > 0, "-", "") & sBranding & ")"
                End If
                verUrl.Text = libBranding.GetBrandingText("ProductUrl", "")

                sCopyright = libBranding.GetBrandingText("Copyright", "Galnotec Ltd")
                lCopyright.Text = QT("Copyright", False, "", "") & " © 2011-2016" & IIf(Len(sCopyright) > 0, " - ", "") & sCopyright

                verGrid.Rows.Clear()
                ' The grid is reset to a single Core row. FileCheck is then queued without the
                ' length test applied to VersionCheck, and it receives the same, possibly empty,
                ' VersionUrl.
                verGrid.Rows.Add(New Object() {libBranding.GetBrandingImage("Versions16"), "Core", GetVersionFull(), sBranding})
                System.Threading.ThreadPool.QueueUserWorkItem(AddressOf FileCheck, sFile)

            Case "LOG"
                pnl = pnlLog
                Help.ShowHelpId(m_HelpForm, Me, 1021)

                ' The SIP log option appears only when the device exposes a non-empty SipLog
                ' property.
                logSIP.Visible = (Len(gDevice.GetProperty("SipLog")) > 0)

                Dim dbLog As dbPacket
                Dim pic As Image
                Dim itmDev As dbPacket
                Dim dev As Interfaces.IDevice

                logDevices.Rows.Clear()
                logGrid.Rows.Clear()

                ' Both grids stay empty when gAccounts is Nothing, even if gDevice holds a log.
                If Not gAccounts Is Nothing Then
                    dbLog = Nothing
                    dbLog = gDevice.GetProperty("Log")
                    If Not dbLog Is Nothing Then
                        ' Each sub-packet of the device log becomes one row with Time, Device and
                        ' Data.
                        For Each itmDev In dbLog.SubPackets
                            logGrid.Rows.Add(New Object() {libBranding.GetBrandingImage("Log16"), itmDev.Value("Time", Nothing), itmDev.Value("Device", Nothing), itmDev.Value("Data", Nothing)})
                        Next
                    End If

                    ' Nothing entries are skipped, and a device without its own Icon16 gets the
                    ' branding Telephony16 image.
                    For Each dev In gAccounts
                        If Not dev Is Nothing Then
                            pic = Nothing
                            pic = dev.GetPicture("Icon16")
                            If pic Is Nothing Then
                                pic = libBranding.GetBrandingImage("Telephony16")
                            End If
                            logDevices.Rows.Add(New Object() {pic, dev.GetProperty("Name"), dev.GetProperty("ShortName"), dev.State})
                        End If
                    Next
                End If

            Case Else
                Exit Sub

        End Select


        If Not itm Is Nothing Then
            HeaderSection.Picture = itm.Pic.Image
            HeaderSection.ForeColor = libBranding.GetBrandingColor("ConfigSectionTextColor", Me.ForeColor)
            HeaderSection.Text = itm.Text
        End If

        ' BringToFront puts the chosen panel above the hidden ones that share its area.
        pnl.BringToFront()
        pnl.Visible = True

    End Sub

#Region "CRM"

    ''' <summary>
    ''' Returns True after saving. Returns False when a licence is missing and cmbMode is disabled,
    ''' and Nothing, which reads as False, when there is no id or no config.
    ''' </summary>
    Public Function SetCrmConfig() As Boolean
        On Error GoTo ErrorHandler : GoTo SkipErrorHandler
ErrorHandler: DealError(Err.Description & " @ " & "frmConfig.SetCrmConfig") : Resume Next
SkipErrorHandler:

        ' Selecting the first mode ensures the DirectCast below has an item to read.
        If cmbMode.SelectedItem Is Nothing Then cmbMode.SelectedIndex = 0

        Dim sId As String = pnlCRM.Tag
        Dim sName As String = gAppDisplayName
        Dim sMode As String = DirectCast(cmbMode.SelectedItem, dbPacket).Id
        Dim sCrm As String

        Dim dbCrm As dbPacket = GetCrmConfig()
        sCrm = "CRM"

        If Len(sId) = 0 Or dbCrm Is Nothing Then Return Nothing

        Dim sDev As String

        ' sDev is the ShortName after its first dot, so "devFoo.Device" gives "Device"; a name
        ' with no dot gives "" because of the appended dot.
        sDev = Mid(dbCrm.Value("ShortName", Nothing), InStr(dbCrm.Value("ShortName", Nothing) & ".", ".") + 1)
        sName = dbCrm.Value("Name", sDev)

        ' For this ShortName the required licence becomes OUTLOOK only when CLIENTLICENSES lists
        ' it, though the loop below can still override it.
        If UCase(dbCrm.Value("ShortName", Nothing)) = "DEVOUTLOOK.DEVICE" Then
            If InStr(libBranding.GetBrandingText("CLIENTLICENSES", ""), "OUTLOOK", CompareMethod.Text) > 0 Then
                sCrm = "OUTLOOK"
                sName = "Microsoft Outlook"
            End If
        End If

        ' Each licence L in CLIENTLICENSES owns a comma list under the branding key "L-CRM", and
        ' the first list holding sDev as a whole entry names the licence. For example, licences
        ' "A,B" with B-CRM "X,Device" give "B"; the wrapping commas stop partial matches.
        For Each sL As String In libBranding.GetBrandingText("CLIENTLICENSES", "").Split(",")
            If InStr("," & libBranding.GetBrandingText(sL & "-CRM", "") & ",", "," & sDev & ",", CompareMethod.Text) > 0 Then
                sCrm = sL
                Exit For
            End If
        Next

        ' OPERATOR mode counts as CRM for the checks below.
        If sMode = "OPERATOR" Then sMode = "CRM"

        If sCrm = "CRM" And Not sMode = "CRM" Then
            MsgBox(QT("The '<1>' license is required for this integration.", False, libBranding.GetBrandingText("License-CRM", "CRM"), ""), MsgBoxStyle.Exclamation, sName)
            ' A disabled combo cannot be corrected, so the save is abandoned. Otherwise the combo
            ' is moved to CRM and the save continues.
            If Not cmbMode.Enabled Then Return False
            SetComboId(cmbMode, "CRM")
            ' When CLIENT mode is chosen, branding offers CRM and the combo has no CRM item, one
            ' is built, added and selected.
            If sMode = "CLIENT" AndAlso (InStr(libBranding.GetBrandingText("ClientLicenses", "CLIENT,CRM"), "CRM") > 0) Then
                If cmbMode.SelectedIndex = -1 Then
                    Dim itmMode As New dbPacket("Item")
                    itmMode.Value("Id", Nothing) = "CRM"
                    itmMode.ToStringName = "Name"
                    itmMode.Value("Name", Nothing) = libBranding.GetBrandingText("License-CRM", "CRM")
                    cmbMode.Items.Add(itmMode)
                    SetComboId(cmbMode, "CRM")
                End If
            End If

        ElseIf ((InStr(sMode, sCrm, CompareMethod.Text) = 0 And (Not sMode = "CRM" Or sCrm = "EMIS" Or sCrm = "BULLH")) And
            (InStr(libBranding.GetBrandingText(sMode & "-CRM", ""), sCrm, CompareMethod.Text) = 0)) Then
            ' Reached when the mode name does not contain the licence and the mode's own
            ' "<mode>-CRM" branding list does not mention it. Plain CRM mode passes unless the
            ' licence is EMIS or BULLH. The combo is switched and the save still continues.
            MsgBox(QT("The '<1>' license is required for this integration.", False, libBranding.GetBrandingText("License-" & sCrm, sCrm), ""), MsgBoxStyle.Exclamation, sName)
            If Not cmbMode.Enabled Then Return False
            SetComboId(cmbMode, sCrm)
        End If

        ' SetApp is rendered before this is called - so we are only overwriting any details changed here

        dbCrm.Value("Id", Nothing) = sId
        ' A Tag of "ENABLE" means the button offers Enable, so the entry is currently disabled and
        ' is stored as Disabled=1.
        dbCrm.Value("Name", Nothing) = setAppName.Text
        dbCrm.Value("Disabled", Nothing) = IIf(setAppEnable.Tag = "ENABLE", "1", "0")
        dbCrm.Value("Cached", Nothing) = IIf(setAppCache.Checked, "1", "0")
        ' Val turns text into a number and appending "" stores it as a string, so "90s" becomes
        ' "90" and non-numeric text becomes "0".
        dbCrm.Value("Frequency", Nothing) = Val(setAppFrequency.Text) & ""

        ' For an existing id the entry is replaced and every menu item tagged "CRM:" plus the id
        ' is renamed; a new id is added to both cfgCrm and the menu.
        If cfgCrm.ContainsKey(sId) Then

            cfgCrm(sId) = dbCrm

            ' Refresh the labels in the menu
            For Each itmCrm As Control In m_secCrm.ItemPanel.Controls
                If itmCrm.Tag = "CRM:" & sId Then
                    itmCrm.Text = setAppName.Text
                End If
            Next

        Else
            cfgCrm.Add(sId, dbCrm)
            m_secCrm.Add("CRM:" & pnlCRM.Tag, setAppName.Text, True)
        End If


        Return True

    End Function

    ''' <summary>
    ''' Until m_CrmReady is set, the id is only parked in m_CrmPendingId, with "*" standing for an
    ''' empty id so the parked value is never empty.
    ''' </summary>
    Public Sub LoadCrmConfig(ByVal sId As String)
        On Error GoTo ErrorHandler : GoTo SkipErrorHandler
ErrorHandler: DealError(Err.Description & " @ " & "frmConfig.LoadCrmConfig") : Resume Next
SkipErrorHandler:

        Dim db As dbPacket = Nothing

        If Not m_CrmReady Then
            m_CrmPendingId = sId
            If Len(m_CrmPendingId) = 0 Then m_CrmPendingId = "*"
            Exit Sub
        End If

        ' "*" marks a parked new entry and maps back to the empty id.
        If sId = "*" Then sId = ""
        ' A missing id yields an empty packet, so every field below takes its default.
        If Not cfgCrm.TryGetValue(sId, db) Then
            db = New dbPacket
        End If

        pnlCRMMode.Visible = False
        pnlCRMTest.Visible = False
        pnlCRMMode.Height = 82
        DisposeCrmControls()
        pnlCRMOptions.Height = 0

        ' Default - for a new option
        pnlCRM.Tag = sId

        If Len(sId) = 0 Then

            ' NEW

            setAppEnable.Text = QT("S&et", True, "", "")
            setAppEnable.Tag = "SET"
            setAppType.Enabled = True
            setAppEnable.Enabled = False

        Else

            ' EDIT

            If IsTrue(db.Value("Disabled", "0")) Then
                ' The Tag records the action the button offers, and SetCrmConfig reads it back.
                setAppEnable.Text = QT("&Enable", True, "", "")
                setAppEnable.Tag = "ENABLE"
                pnlCRMOptions.Enabled = False
                pnlCRMTest.Enabled = False
            Else
                setAppEnable.Text = QT("Disabl&e", True, "", "")
                setAppEnable.Tag = "DISABLE"
                pnlCRMOptions.Enabled = True
                pnlCRMTest.Enabled = True
            End If
            setAppType.Enabled = False
            setAppEnable.Enabled = True
            btnDelete.Visible = True
        End If

        SetComboId(setAppType, db.Value("ShortName", Nothing))

        ' When the stored ShortName is not among the types, a placeholder item built from the
        ' record is added and selected; it displays the record's Name through Description.
        If setAppType.SelectedIndex = -1 Then
            ' Add the ShortName to the filters - because we should be trying to load RELATED settings!
            Dim it As New dbPacket
            it.Value("Id", Nothing) = db.Value("ShortName", Nothing)
            it.Value("Name", Nothing) = db.Value("ShortName", Nothing)
            it.Value("Filename", Nothing) = db.Value("Filename", Nothing)
            it.Value("Description", Nothing) = db.Value("Name", Nothing)
            it.ToStringName = "Description"

            setAppType.Items.Add(it)
            SetComboId(setAppType, db.Value("ShortName", Nothing))
        End If

        setAppName.Text = db.Value("Name", Nothing)
        setAppCache.Checked = IsTrue(db.Value("Cached", Nothing))
        ' The handler is called directly so its dependent controls match the loaded checkbox.
        setAppCache_CheckedChanged(Nothing, Nothing)
        setAppFrequency.Text = db.Value("Frequency", Nothing)
        ' A zero or non-numeric frequency falls back to 60.
        If Val(setAppFrequency.Text) = 0 Then
            setAppFrequency.Text = "60"
        End If
        SetApp(setAppType.SelectedItem, pnlCRM.Tag)
        setAppTestTel.Text = ""
        setAppTestResult.Text = ""

    End Sub

    Private Sub setServerDetect_Click(sender As System.Object, e As System.EventArgs) Handles setServerDetect.Click
        On Error GoTo ErrorHandler : GoTo SkipErrorHandler
ErrorHandler: DealError(Err.Description & " @ " & "frmConfig.setServerDetect_Click") : Resume Next
SkipErrorHandler:

        ' Each click closes and replaces the client that Udp_Async reads from.
        If Not udp Is Nothing Then udp.Close()
        udp = New Net.Sockets.UdpClient

        ' The request is encoded as UTF-16, and Udp_Async decodes the reply the same way.
        Dim data() As Byte = System.Text.Encoding.Unicode.GetBytes("<packet><command>FindServer</command></packet>")

        udp.Send(data, data.Length, "255.255.255.255", 21059)

        ' Receiving runs on a pool thread so the dialog stays responsive.
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Udp_Async, udp)

    End Sub

    Public Sub Udp_Async(ByVal state As Object)
        On Error GoTo ErrorHandler : GoTo SkipErrorHandler
ErrorHandler: DealError(Err.Description & " @ " & "frmConfig.Udp_Async") : Resume Next
SkipErrorHandler:

        Dim client As Net.Sockets.UdpClient = TryCast(state, Net.Sockets.UdpClient)
        Dim recv_data() As Byte
        Dim whoIsThere As Net.IPEndPoint = Nothing
        ' Blocks this pool thread until the first reply or until the client is closed. Only the
        ' sender's address is used.
        recv_data = UdpReceive(client, whoIsThere)
        ' Nothing means the client was closed by another click or by the form closing.
        If recv_data Is Nothing Then Exit Sub
        client.Close()
        Dim returnData As String = System.Text.Encoding.Unicode.GetString(recv_data)

        ' Controls may only be changed on the UI thread, so the address is posted there through
        ' BeginInvoke without waiting.
        Me.BeginInvoke(New Udp_Set_Delegate(AddressOf Udp_Set), whoIsThere.Address.ToString)

    End Sub

    ''' <summary>
    ''' Receive errors caused by a closed client become a Nothing result; other socket errors reach
    ''' the caller's error handler.
    ''' </summary>
    Private Function UdpReceive(ByVal client As Net.Sockets.UdpClient, ByRef remote As Net.IPEndPoint) As Byte()
        Try
            Return client.Receive(remote)
        Catch ex As ObjectDisposedException
            Return Nothing
        Catch ex As Net.Sockets.SocketException When client.Client Is Nothing
            Return Nothing
        End Try
    End Function

    Private Sub udp_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Closing the form ends any receive still pending.
        If Not udp Is Nothing Then udp.Close()
    End Sub

    Delegate Sub Udp_Set_Delegate(ByVal sAddress As String)
    Public Sub Udp_Set(ByVal sAddress As String)
        On Error GoTo ErrorHandler : GoTo SkipErrorHandler
ErrorHandler: DealError(Err.Description & " @ " & "frmConfig.Udp_Set") : Resume Next
SkipErrorHandler:

        ' The first host to reply replaces any address already typed in.
        setServer.Text = sAddress

    End Sub

    Private Sub setUserMode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles setUserMode3.CheckedChanged, setUserMode2.CheckedChanged, setUserMode1.CheckedChanged
        On Error GoTo ErrorHandler : GoTo SkipErrorHandler
ErrorHandler: DealError(Err.Description & "  @  " & "frmConfig.setUserMode_CheckedChanged") : Resume Next
SkipErrorHandler:

        ' The handler is shared by all three options; only mode 2 enables the name and password.
        setUserName.Enabled = setUserMode2.Checked
        setUserPassword.Enabled = setUserName.Enabled

    End Sub

#End Region

    Private Sub verCopy_Click(sender As System.Object, e As System.EventArgs) Handles verCopy.Click
        On Error GoTo ErrorHandler : GoTo SkipErrorHandler
ErrorHandler: DealError(Err.Description & "  @  " & "frmConfig.verCopy_Click") : Resume Next
SkipErrorHandler:

        Dim sb As New System.Text.StringBuilder

        ' Each row becomes one tab-separated line of columns 1 to 3, leaving out the image in
        ' column 0.
        For Each o As DataGridViewRow In verGrid.Rows
            sb.AppendLine(o.Cells(1).Value & vbTab & o.Cells(2).Value & vbTab & o.Cells(3).Value)
        Next

        Clipboard.SetText(sb.ToString)

    End Sub

    Private Sub logCopy_Click(sender As System.Object, e As System.EventArgs) Handles logCopy.Click
        On Error GoTo ErrorHandler : GoTo SkipErrorHandler
ErrorHandler: DealError(Err.Description & "  @  " & "frmConfig.logCopy_Click") : Resume Next
SkipErrorHandler:

        Dim sb As New System.Text.StringBuilder

        ' The log is copied in the same tab-separated form, one line per row without its image.
        For Each o As DataGridViewRow In logGrid.Rows
            sb.AppendLine(o.Cells(1).Value & vbTab & o.Cells(2).Value & vbTab & o.Cells(3).Value)
        Next

        Clipboard.SetText(sb.ToString)
    End Sub

End Class
