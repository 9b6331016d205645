' Part of the main configuration form: it switches between a step-by-step wizard layout and a
' classic splitter layout, shows one section panel at a time, and reacts to edits and to monitor
' status reports. ShowWizard rearranges the shared buttons and panels and then calls
' ShowWizardPanel. ShowWizardPanel hides the sections, shows the requested one and passes a page
' key (with gWizardEquipId appended for equipment pages) to ItemClick. Edit handlers set bDirty
' and enable the button rows. State_Updated moves status packets onto the UI thread and updates
' each monitor's status box and log.
Imports System.Drawing.Printing
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Windows.Forms.VisualStyles
Imports UCClient

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

#Region "Controls"

    ''' <summary>
    ''' Filled by the PARTNER case of State_Updated: parLog takes timestamped messages and parStatus
    ''' takes the translated state.
    ''' </summary>
    Friend WithEvents parLog As System.Windows.Forms.ListBox
    Friend WithEvents parStatus As System.Windows.Forms.TextBox

#End Region

#Region "Events"

    ''' <summary>
    ''' Reloads the area list for the chosen country: it reads that country's areas, skipping
    ''' non-geographic and mobile ones, sorted by name, and builds one Location per row.
    ''' </summary>
    Private Sub siteCountry_SelectedValueChanged(sender As Object, e As EventArgs) Handles siteCountry.SelectedIndexChanged
        On Error GoTo ErrorHandler
        Dim cmd As OleDb.OleDbCommand
        Dim co1 As OleDb.OleDbDataReader
        Dim lo As Location
        Dim lc As Location
        Dim L As Integer
        Dim sArea As String

        lc = New Location
        lc = siteCountry.SelectedItem
        ' OleDb binds "?" markers by position, so the parameter's name is not used and only the
        ' order of the added values matters.
        cmd = New OleDb.OleDbCommand("SELECT Area.* FROM Area inner join Country on Area.CountryId=Country.Id where Country.Id=? and not NonGeographic and not Mobile order by Area.Name", gLocConn)
        cmd.Parameters.AddWithValue("@CountryId", lc.Id)
        co1 = cmd.ExecuteReader
        ' If there is no reader, the method returns before either combo is disabled.
        If co1 Is Nothing Then Exit Sub

        siteArea.Enabled = False
        siteCountry.Enabled = False
        ' The typed area text is kept so it can be put back at the end, after "Please wait..." has
        ' been shown during the load.
        sArea = siteArea.Text
        siteArea.Text = QT("Please wait", False, "", "") & "..."
        siteArea.Items.Clear()

        ' Starts with 1001 slots, grows 1000 at a time when full, and is cut to the row count
        ' after the loop.
        Dim ll(1000) As Location
        Do While co1.Read
            lo = New Location
            lo.Id = CInt(co1.Item("Id"))
            ' Stored area codes begin with the country code, which is swapped for the country
            ' prefix. For example, Code "44", Prefix "0" and area "44207" give Mid from position
            ' 3, "207", so the result is "0207".
            lo.Code = lc.Prefix & Mid(co1.Item("Code"), Len(lc.Code) + 1)
            ' Appending "" turns a DBNull column into an empty string.
            lo.LocalName = co1.Item("LocalName") & ""
            lo.Name = co1.Item("Name")
            ' Errors reading these two columns are ignored, so the area is still listed if either
            ' column is absent or unreadable.
            On Error Resume Next
            lo.DialingRule = Trim(co1.Item("DialingRule") & "")
            lo.OverlayCode = Trim(co1.Item("OverlayCode") & "")
            On Error GoTo ErrorHandler
            ' For country code "1", only the first character of the rule is kept, followed by "X":
            ' "1NXX" becomes "1X" and an empty rule becomes " X".
            If lc.Code = "1" Then
                lo.DialingRule = Mid(lo.DialingRule & " ", 1, 1) & "X"
            End If
            ' When L passes the upper bound (1001 against 1000), the array grows to L + 1000 and
            ' keeps its contents.
            If L > UBound(ll) Then ReDim Preserve ll(L + 1000)
            ll(L) = lo
            L = L + 1
            ' Every 1000 rows the message loop runs so the form keeps painting. Both combos are
            ' disabled, so this handler cannot start again in the meantime.
            If L Mod 1000 = 0 Then System.Windows.Forms.Application.DoEvents()
        Loop
        co1.Close()
        cmd.Dispose()
        ' With no rows L is 0, so this makes an empty array and AddRange adds nothing.
        ReDim Preserve ll(L - 1)

        siteArea.Items.AddRange(ll)
        siteArea.Enabled = True
        ' The area label and combo are shown only when there is a choice. A single area is
        ' selected automatically just below.
        lSiteArea.Visible = (siteArea.Items.Count > 1)
        siteArea.Visible = (siteArea.Items.Count > 1)

        siteCountry.Enabled = True
        siteArea.Text = sArea
        If siteArea.Items.Count = 1 Then
            siteArea.SelectedIndex = 0
        End If
        Exit Sub

' The error is reported, and Resume Next carries on from the statement after the failing one, so
' the load and the re-enabling still happen.
ErrorHandler:
        DealError(Err.Description & "  @  siteCountry_SelectedValueChanged")
        Resume Next
    End Sub
    ''' <summary>
    ''' Shared by every PBX setting control: any change marks the form dirty and enables the PBX
    ''' button row.
    ''' </summary>
    Private Sub pbx_TextChanged(sender As Object, e As EventArgs) Handles pbxTrunk.TextChanged, pbxIP.TextChanged, pbxAutoCreate.CheckedChanged, pbxPassword.TextChanged, pbxUser.TextChanged, pbxLastTrunk.TextChanged, pbxFirstTrunk.TextChanged, pbxPort.TextChanged, pbxTsapiServer.TextChanged, pbxTsapiPassword.TextChanged, pbxTsapiUser.TextChanged, pbxTsapiStream.TextChanged, pbxIP2.TextChanged, pbxVersion.SelectedIndexChanged, pbxMUX.CheckedChanged, pbxDemoNumbers.TextChanged, pbxDemoDuration.TextChanged, pbxDemoExts.TextChanged, pbxDemoAuto.CheckedChanged, pbxDirectoryUser.TextChanged, pbxDirMode.SelectedIndexChanged, pbxTrunkLength.TextChanged, pbxAwPassword.TextChanged, pbxAwUser.TextChanged, pbxFastDevs.TextChanged
        On Error GoTo ErrorHandler

        bDirty = True
        pbxButtons.Enabled = True
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  pbx_TextChanged")
        Resume Next
    End Sub
    Public Sub pbxDirMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles pbxDirMode.SelectedIndexChanged
        On Error GoTo ErrorHandler

        ' The directory user box is disabled only when the selected mode's Id is "SINGLE", in any
        ' case. The Id is read late-bound from the item.
        pbxDirectoryUser.Enabled = (UCase(pbxDirMode.SelectedItem.Id) <> "SINGLE")
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  pbxDirMode_SelectedIndexChanged")
        Resume Next
    End Sub
    ''' <summary>
    ''' Same pattern as the PBX handler, for the TAPI option boxes and their button row.
    ''' </summary>
    Private Sub tapi_TextChanged(sender As Object, e As EventArgs) Handles tapMode1.CheckedChanged, tapMode2.CheckedChanged, tapNumberName.CheckedChanged, tapRepresentTransfer.CheckedChanged
        On Error GoTo ErrorHandler

        bDirty = True
        tapButtons.Enabled = True
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  tap_TextChanged")
        Resume Next
    End Sub

    ''' <summary>
    ''' Both Classic buttons leave the wizard for the splitter layout.
    ''' </summary>
    Private Sub btnClassic_Click(sender As Object, e As EventArgs) Handles btnClassic2.Click, btnClassic.Click
        On Error GoTo ErrorHandler

        ShowWizard(False)
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  btnClassic_Click")
        Resume Next
    End Sub
    ''' <summary>
    ''' Sets the layout mode. The wizard turns Save/Cancel into Next/Back and uses a fixed 600x620
    ''' form. Classic moves every section back into the splitter's right pane at 700x570.
    ''' </summary>
    Public Sub ShowWizard(bShow As Boolean)
        On Error GoTo ErrorHandler

        bWizard = bShow
        pnlFull.Visible = bWizard
        ' Mono lays out no hidden control: the splitter is shown before the form takes its size, and hidden after.
        If Not bWizard Then Splitter.Visible = True

        ' The buttons are removed and re-added at (column, row) cells so their order can swap:
        ' Back/Next in the wizard, Save/Cancel in classic.
        siteButtons.Controls.Clear()
        pbxButtons.Controls.Clear()
        If bWizard Then
            pbxSave.Text = QT("&Next", True, "", "")
            pbxCancel.Text = QT("&Back", True, "", "")
            pbxSave.Image = My.Resources.Next16
            pbxCancel.Image = My.Resources.Back16

            pnlWizard.Parent = pnlFull

            ShowWizardPanel("WIZARD")
            Me.MinimumSize = New Size(600, 620)
            Me.Size = New Size(600, 620)
            ' In the wizard, the grids lose 30 pixels for the button rows that are shown only in
            ' this mode.
            grdDevice_DE.Height = pnlExtensions.Height - 84 - 30
            grdLicenses.Height = licButtons.Top - grdLicenses.Top - 30
            licButtons.Visible = True
            extButtons.Visible = True

            pbxButtons.Controls.Add(pbxCancel, 0, 0)
            pbxButtons.Controls.Add(pbxSave, 1, 0)

            siteButtons.Controls.Add(siteCancel, 0, 0)
            siteButtons.Controls.Add(siteSave, 1, 0)
        Else
            pbxSave.Text = QT("&Save", True, "", "")
            pbxCancel.Text = QT("&Cancel", True, "", "")
            pbxSave.Image = My.Resources.Save16
            pbxCancel.Image = My.Resources.Cancel16

            ' These panels go back into the right pane of the splitter, where classic mode shows
            ' them.
            pnlSite.Parent = Splitter.Panel2
            pnlLicensing.Parent = Splitter.Panel2
            pnlPBX.Parent = Splitter.Panel2
            pnlExtensions.Parent = Splitter.Panel2
            pnlWizard.Parent = Splitter.Panel2

            ItemClick("None")
            grdDevice_DE.Height = pnlExtensions.Height - 84
            pnlRegistered.Height = licButtons.Bottom - pnlRegistered.Top
            licButtons.Visible = False
            extButtons.Visible = False
            Me.MinimumSize = New Size(700, 570)
            Me.Size = New Size(700, 570)

            pbxButtons.Controls.Add(pbxSave, 0, 0)
            pbxButtons.Controls.Add(pbxCancel, 1, 0)

            siteButtons.Controls.Add(siteSave, 0, 0)
            siteButtons.Controls.Add(siteCancel, 1, 0)
        End If
        ' Together with the earlier line, the splitter ends up hidden in the wizard and visible in
        ' classic.
        Splitter.Visible = Not bWizard
        ' The site buttons copy the PBX buttons' text and images, so both sections match in either
        ' mode.
        siteSave.Text = pbxSave.Text
        siteCancel.Text = pbxCancel.Text
        siteSave.Image = pbxSave.Image
        siteCancel.Image = pbxCancel.Image

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  ShowWizard")
        Resume Next
    End Sub
    ''' <summary>
    ''' Shows one section by name. The listed panels are hidden first, then the chosen one is shown,
    ''' brought to front and moved into pnlFull. ItemClick then gets the page key.
    ''' </summary>
    Public Sub ShowWizardPanel(sPage As String)
        On Error GoTo ErrorHandler
        Dim p As Panel

        ' The form is shown first if it is hidden, so the panel changes apply to a visible window.
        If Me.Visible = False Then Me.Show()

        pnlWizard.Visible = False
        pnlSite.Visible = False
        pnlLicensing.Visible = False
        pnlRules.Visible = False
        pnlSessions.Visible = False
        pnlCalls.Visible = False
        pnlPBX.Visible = False
        pnlExtensions.Visible = False
        pnlTrunks.Visible = False
        pnlGroups.Visible = False
        pnlAgents.Visible = False

        ' Page names are matched in any case. Equipment pages get ":" and the equipment id, so
        ' "PBX" with id 5 becomes "PBX:5".
        Select Case UCase(sPage)
            ' The welcome page returns early: it is not reparented, bDirty is left unchanged and
            ' ItemClick is not called.
            Case "WIZARD"
                pnlWizard.Visible = True
                pnlWizard.BringToFront()
                pnlWizard.BackColor = GetBrandingColor("ConfigSectionBackgroundColor", pnlWizard.BackColor)
                Exit Sub
            Case "SITE"
                p = pnlSite
                sPage = "SITE:" & gWizardEquipId
                If gRunAsMdi Then
                    lLanguage.Visible = False
                    siteLanguage.Visible = False
                End If
            Case "LICENSING"
                p = pnlLicensing
            Case "PBX"
                p = pnlPBX
                sPage = "PBX:" & gWizardEquipId
                ' In the wizard, the Next button on the PBX page becomes Save.
                pbxSave.Text = QT("Sa&ve", True, "", "")
                pbxSave.Image = My.Resources.Save16
            Case "DEVICESDE"
                p = pnlExtensions
                sPage = "DEVICESDE:" & gWizardEquipId
            Case "CALLS"
                p = pnlCalls
            Case "CALLHISTORY"
                p = pnlCallHistory
            Case "AVAILABILITY"
                p = pnlAvailability
            Case "SESSIONS"
                p = pnlSessions
            Case "DEVICESDP"
                p = pnlParks
                sPage = "DEVICESDP:" & gWizardEquipId
            Case "DEVICESDT"
                p = pnlTrunks
                sPage = "DEVICESDT:" & gWizardEquipId
            Case "DEVICESDG"
                p = pnlGroups
                sPage = "DEVICESDG:" & gWizardEquipId
            Case "DEVICESDA"
                p = pnlAgents
                sPage = "DEVICESDA:" & gWizardEquipId
            Case "DEVICESDV"
                ' This page reuses the groups panel but passes its own key to ItemClick.
                p = pnlGroups
                sPage = "DEVICESDV:" & gWizardEquipId
            Case "RULES"
                p = pnlRules
            ' An unknown name leaves every listed panel hidden and shows none.
            Case Else
                sPage = ""
                Exit Sub
        End Select
        p.Visible = True
        p.BringToFront()
        p.Parent = pnlFull
        ' When run as MDI, the panel fills the form with no splitter or wizard. The "PBX:…" keys
        ' also shrink the form to 550x550.
        If gRunAsMdi Then
            bWizard = False
            pnlFull.Visible = True
            Splitter.Visible = False
            If Strings.Left(sPage, 3) = "PBX" Then
                Me.MinimumSize = New Size(500, 500)
                Me.Size = New Size(550, 550)
            End If
        End If
        ' bDirty is cleared before ItemClick receives the page key.
        bDirty = False
        Call ItemClick(sPage)
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  ShowWizardPanel")
        Resume Next
    End Sub

    Private Sub btnWizardNext_Click(sender As Object, e As EventArgs) Handles btnWizardNext2.Click, btnWizardNext.Click
        On Error GoTo ErrorHandler

        ' The licensing step is skipped only when the CONFIGLICENCES branding text is "NONE" in
        ' any case. The "*" default keeps it.
        If UCase(GetBrandingText("CONFIGLICENCES", "*")) = "NONE" Then
            ShowWizardPanel("Site")
        Else
            ShowWizardPanel("Licensing")
        End If
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  btnWizardNext_Click")
        Resume Next
    End Sub

    Private Sub extClose_Click(sender As Object, e As EventArgs) Handles extClose.Click
        On Error GoTo ErrorHandler

        Me.Close()
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  extClose_Click")
        Resume Next
    End Sub

#End Region

#Region "Client Events"

    ''' <summary>
    ''' May be called from other threads. In that case the same call is posted to the UI thread with
    ''' BeginInvoke, and this call returns at once.
    ''' </summary>
    Public Sub State_Updated(sMonitor As String, Packet As dbPacket)
        On Error GoTo ErrorHandler
        Dim s As String

        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_State_Updated(AddressOf Me.State_Updated), New Object() {sMonitor, Packet})
            Exit Sub
        End If

        ' The static packet lasts across calls and keeps the last Text for each monitor name. If
        ' "Connected" arrives twice for OCS, the second time s is blanked: the status still
        ' updates but nothing is logged.
        Static l_LastPacket As New dbPacket
        s = Packet.Value("Text", Nothing)
        If s = l_LastPacket.Value(sMonitor, Nothing) Then
            s = ""
        Else
            l_LastPacket.Value(sMonitor, Nothing) = s
        End If

        Select Case sMonitor
            Case "OCS"
                ocsStatus.Text = QT(Packet.Value("State", Nothing), False, "", "")
                ' Log lines start with a time such as "14:03:07.2" (tenths of a second).
                If Len(s) > 0 Then ocsLog.Items.Add(Format(Now, "HH:mm:ss.f") & "  " & s)
            Case "PARTNER"
                parStatus.Text = QT(Packet.Value("State", Nothing), False, "", "")
                If Len(s) > 0 Then parLog.Items.Add(Format(Now, "HH:mm:ss.f") & "  " & s)
            Case "AD"
                adStatus.Text = QT(Packet.Value("State", Nothing), False, "", "")
                If Len(s) > 0 Then adLog.Items.Add(Format(Now, "HH:mm:ss.f") & "  " & s)
            Case "CALENDAR"
                calStatus.Text = QT(Packet.Value("State", Nothing), False, "", "")
                If Len(s) > 0 Then calLog.Items.Add(Format(Now, "HH:mm:ss.f") & "  " & s)
            ' FEDERATION and ONLINE only update a status box and keep no log.
            Case "FEDERATION"
                fedStatus.Text = QT(Packet.Value("State", Nothing), False, "", "")
            Case "MATCHING"
                matchStatus.Text = QT(Packet.Value("State", Nothing), False, "", "")
                If Len(s) > 0 Then matchLog.Items.Add(Format(Now, "HH:mm:ss.f") & "  " & s)
            Case "ONLINE"
                onlineStatus.Text = QT(Packet.Value("State", Nothing), False, "", "")
            Case "PBX"
                ' The raw state is kept in Tag for the checks below, and the translated text is
                ' displayed.
                pbxStatus.Tag = Packet.Value("State", Nothing)
                pbxStatus.Text = QT(pbxStatus.Tag, False, "", "")
                ' With the "TAPI" branding section the buttons are left alone. Otherwise an
                ' OFFLINE or UNKNOWN state in any case offers Start and disables forced directory,
                ' and any other state offers Stop.
                If GetBrandingText("ConfigSections", "") = "TAPI" Then
                    'dont muck with the form...
                ElseIf InStr("OFFLINE,UNKNOWN", pbxStatus.Tag, vbTextCompare) > 0 Then
                    pbxStopStart.Text = QT("S&tart", True, "", "")
                    pbxStopStart.Image = My.Resources.Play16
                    pbxBtnForceDir.Enabled = False
                Else
                    pbxStopStart.Text = QT("S&top", True, "", "")
                    pbxStopStart.Image = My.Resources.Stop16
                    pbxBtnForceDir.Enabled = True
                End If
                If Len(s) > 0 Then pbxLog.Items.Add(Format(Now, "HH:mm:ss.f") & "  " & s)
            Case "REC"
                ' Same Start/Stop switch as the PBX case, with no branding check, no log and no
                ' directory button.
                recStatus.Tag = Packet.Value("State", Nothing)
                recStatus.Text = QT(recStatus.Tag, False, "", "")
                If InStr("OFFLINE,UNKNOWN", recStatus.Tag, vbTextCompare) > 0 Then
                    recStopStart.Text = QT("S&tart", True, "", "")
                    recStopStart.Image = My.Resources.Play16
                Else
                    recStopStart.Text = QT("S&top", True, "", "")
                    recStopStart.Image = My.Resources.Stop16
                End If
        End Select

        Exit Sub

' The error is reported and Resume Next continues after the failing statement, so one bad packet
' field does not stop the other updates.
ErrorHandler:
        DealError(Err.Description & "  @  State_Updated")
        Resume Next
    End Sub

#End Region

End Class
