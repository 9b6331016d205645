' Handles the service pages of the main configuration form. Toolbar searches filter the grids,
' edits mark the settings panels dirty, and a site can be deleted. It also runs a directory
' comparison, switches the language with a restart, and fills the country lists from a local
' database file at startup. The handlers share the form-level bDirty flag, the gSession data
' connection and the global form gfrmMain. The directory comparison runs in a fixed order:
' adCompare_Click saves the settings and queues adCompare_Async on a thread-pool thread, which
' hands its result to adCompare_Result through BeginInvoke. Every handler sends errors to
' DealError and then continues with the statement after the one that failed.
Imports UCClient
Imports UCClientUI
Imports System.Windows.Forms

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' One handler serves every toolbar listed. It works out the target grid from the sender's name
    ''' and then shows or hides each row against the search text.
    ''' </summary>
    Private Sub ts_SearchChanged(ByVal sender As Object, ByVal sText As String) Handles tsUser.SearchChanged, tsGroup.SearchChanged, tsPolicy.SearchChanged, tsDevice_DE.SearchChanged, tsDevice_DT.SearchChanged, tsDevice_DA.SearchChanged, tsDevice_DF.SearchChanged, tsComputer_PC.SearchChanged, tsPackage_PC.SearchChanged, tsUserProfile.SearchChanged, tsCall.SearchChanged, tsSession.SearchChanged, tsFederation.SearchChanged, tsAddressBook.SearchChanged, tsRule.SearchChanged, tsAD.SearchChanged, tsMatching.SearchChanged, tsDevice_DG.SearchChanged, tsCallHistory.SearchChanged, tsDevice_DS.SearchChanged, tsComputer_PM.SearchChanged, tsGeoLocation.SearchChanged, tsAvailability.SearchChanged, tsTenant.SearchChanged
        Dim Grid As DataGridView = Nothing
        Dim Row As DataGridViewRow
        Dim bFound As Boolean
        Dim lCount As Integer

        On Error GoTo ErrorHandler

        ' Mid from position 3 drops the first two characters of the toolbar name. For example,
        ' "tsDevice_DE" becomes "Device_DE", then "DEVICE_DE", which selects grdDevice_DE. A
        ' sender whose suffix is not listed leaves without touching any grid.
        Select Case UCase(Mid(sender.name, 3))
            Case "USER" : Grid = grdUser
            Case "TENANT" : Grid = grdTenant
            Case "GROUP" : Grid = grdGroup
            Case "POLICY" : Grid = grdPolicy
            Case "DEVICE_DA" : Grid = grdDevice_DA
            Case "DEVICE_DE" : Grid = grdDevice_DE
            Case "DEVICE_DF" : Grid = grdDevice_DF
            Case "DEVICE_DG" : Grid = grdDevice_DG
            Case "DEVICE_DS" : Grid = grdDevice_DS
            Case "DEVICE_DT" : Grid = grdDevice_DT
            Case "DEVICE_DP" : Grid = grdDevice_DP
            Case "DEVICE_DV" : Grid = grdDevice_DV
            Case "COMPUTER_PC" : Grid = grdComputer_PC
            Case "COMPUTER_PM" : Grid = grdComputer_PM
            Case "PACKAGE", "PACKAGE_PC" : Grid = grdPackage_PC
            Case "USERPROFILE" : Grid = grdUserProfile
            Case "CALL" : Grid = lstCalls.Grid
            Case "CALLHISTORY" : Grid = lstCallHistory.Grid
            Case "AVAILABILITY" : Grid = grdAvailability
            Case "SESSION" : Grid = grdSession
            Case "ADDRESSBOOK" : Grid = grdAddressBook
            Case "MATCHING" : Grid = grdChannel

            Case "FEDERATION" : Grid = grdFederation
            Case "GEOLOCATION" : Grid = grdGeoLocation

            Case "RULE" : Grid = grdRule
            Case "AD" : Grid = grdAD
            Case Else : Exit Sub
        End Select

        If Grid Is Nothing Then Exit Sub

        For Each Row In Grid.Rows
            ' The comparisons expect upper-case text, because the placeholder is upper-cased
            ' before the check. An empty box or the translated placeholder text makes every row
            ' visible again.
            If Len(sText) = 0 Or sText = UCase(QT("(ENTER SEARCH TEXT)")) Then
                Row.Visible = True
            ElseIf sText = "ENABLED" Then
                ' The "ENABLED" keyword keeps only rows whose Disabled cell is false. The column
                ' name is built from the same suffix, so tsUser looks for "colUSERDisabled".
                Row.Visible = (IsFalse(Row.Cells("col" & UCase(Mid(sender.name, 3)) & "Disabled").Value))
            Else
                bFound = False
                ' Only visible columns are searched. InStr with CompareMethod.Text ignores case
                ' and returns the match position, and any non-zero position counts as found. The
                ' scan stops at the first matching cell.
                For lCount = 0 To Grid.ColumnCount - 1
                    If Grid.Columns(lCount).Visible Then
                        If Row.Cells(lCount).Value IsNot Nothing Then
                            If InStr(Row.Cells(lCount).Value.ToString, sText, CompareMethod.Text) Then
                                bFound = True
                                Exit For
                            End If
                        End If
                    End If
                Next
                Row.Visible = bFound
            End If
            ' Deselecting filtered-out rows means no hidden row is left selected after this pass.
            If Not Row.Visible Then Row.Selected = False
        Next
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  ts_SearchChanged")
        ' Resume Next continues with the statement after the failing one. An error on one row is
        ' reported and the loop goes on.
        Resume Next
    End Sub

    ''' <summary>
    ''' Deletes the equipment record whose Id is held in siteSave.Tag. It then removes the matching
    ''' entry, tagged "Site:" plus that Id, from the equipment panel.
    ''' </summary>
    Private Sub siteRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles siteRemove.Click
        Dim Result As dbResult
        Dim xControl As Control

        On Error GoTo ErrorHandler

        ' DefaultButton2 makes No the default answer, so pressing Enter cancels the delete.
        If MsgBox(QT("Are you sure you want to delete?"), MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo + MsgBoxStyle.Question, gAppDisplayName) <> MsgBoxResult.Yes Then Exit Sub

        Result = gSession.dbDelete("EQUIPMENT", New dbFilter("Id", siteSave.Tag))

        For Each xControl In gEquipPanel.ItemPanel.Controls
            If Result.Success AndAlso xControl.Tag = "Site:" & siteSave.Tag Then
                ' The site's panel entry is removed only when the delete succeeded. The view resets
                ' only on success.
                gEquipPanel.ItemPanel.Controls.Remove(xControl)
                Exit For
            End If
        Next
        ' The panel is resized whether or not the delete succeeded.
        gEquipPanel.RedrawSize()
        If Result.Success Then ItemClick("None")
        Exit Sub
ErrorHandler:
        DealError(Err.Description & " @ frmMain.siteRemove_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Each settings page has a handler like this one. It sets the shared bDirty flag and enables
    ''' only that page's button panel, so the pages can be saved independently.
    ''' </summary>
    Private Sub match_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles matchActivate.CheckStateChanged, matchMinimum.TextChanged
        On Error GoTo ErrorHandler

        bDirty = True
        matchButtons.Enabled = True
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  match_TextChanged")
        Resume Next
    End Sub

    Private Sub online_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles onlineActivate.CheckStateChanged
        On Error GoTo ErrorHandler

        bDirty = True
        onlineButtons.Enabled = True
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  online_TextChanged")
        Resume Next
    End Sub

    Private Sub fed_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles fedActivate.CheckStateChanged, fedDomain.TextChanged
        On Error GoTo ErrorHandler

        bDirty = True
        fedButtons.Enabled = True
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  fed_TextChanged")
        Resume Next
    End Sub
    Private Sub ocs_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ocsActivate.CheckStateChanged, ocsTcpPort.TextChanged, ocsTlsPort.TextChanged
        On Error GoTo ErrorHandler

        bDirty = True
        ocsButtons.Enabled = True
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  ocs_TextChanged")
        Resume Next
    End Sub
    ''' <summary>
    ''' This handler is wired to text edits and to the activate checkbox alike. Any change on the
    ''' page enables parButtons.
    ''' </summary>
    Private Sub par_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles parCdcSwitchWebServiceUrl.TextChanged, parUserIdReplace.TextChanged, parUserIdMatch.TextChanged, parDefaultCdcWebServiceUrl.TextChanged, parActivate.CheckedChanged
        On Error GoTo ErrorHandler

        bDirty = True
        parButtons.Enabled = True
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  par_TextChanged")
        Resume Next
    End Sub

    ''' <summary>
    ''' On success, the chosen certificate's Subject is shown and its Id is kept in the Tag. A
    ''' failed or cancelled selection resets the field to the default label with an empty Tag.
    ''' </summary>
    Private Sub ocsCertificateSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ocsCertificateSelect.Click
        Dim Result As dbResult
        On Error GoTo ErrorHandler

        Result = SelectEntity("Certificate", "", Nothing)
        If Result.Success Then
            ocsCertificate.Text = Result.FirstEntity.Value("Subject")
            ocsCertificate.Tag = Result.FirstEntity.Id
        Else
            ocsCertificate.Text = QT("(Default)")
            ocsCertificate.Tag = ""
        End If

        ' Changing ocsCertificate is not one of ocs_TextChanged's events, so the handler is called
        ' directly to mark the page dirty.
        ocs_TextChanged(sender, Nothing)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  ocsCertificateSelect_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' First stores the server, user, encoded password and threshold in the ACTIVEDIRECTORY system
    ''' page, passing the "CanCreate" option. Then it starts the comparison in the background.
    ''' </summary>
    Private Sub adCompare_Click(sender As Object, e As EventArgs) Handles adCompare.Click
        Dim xCompare As dbValues
        On Error GoTo ErrorHandler

        xCompare = New dbValues
        xCompare.Value("Server") = Trim(adServer.Text)
        xCompare.Value("Username") = Trim(ad2Username.Text)
        xCompare.Value("Password") = EncodeText(Trim(ad2Password.Text))
        ' Val turns non-numeric input into 0, so a blank threshold is saved as 0.
        xCompare.Value("Threshold") = Val(adThreshold.Text)
        gSession.dbSet("SYSTEMPAGE", New dbFilter("ID=ACTIVEDIRECTORY"), xCompare, New dbOptions("CanCreate"))
        adCompare.Text = QT("Please wait") & "..."
        ' The button stays disabled with a wait caption until adCompare_Result restores it.
        adCompare.Enabled = False

        'Optional Param for ADS Syncing.  This should be true in all cases from here because we are on the Config server and comparing to ourself.
        xCompare.Value("CheckOCS") = "1"

        ' The same values object, now carrying CheckOCS as well, is passed to the worker as its
        ' state argument.
        Threading.ThreadPool.QueueUserWorkItem(AddressOf adCompare_Async, xCompare)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  adCompare_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread, so the grid and button are not touched here. BeginInvoke
    ''' queues adCompare_Result to run on the form's UI thread with the result.
    ''' </summary>
    Private Sub adCompare_Async(ByVal state As Object)
        Dim xResult As dbResult

        On Error GoTo ErrorHandler

        xResult = GetADRecommendations(state)
        BeginInvoke(New Delegate_adCompare_Result(AddressOf adCompare_Result), xResult)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  adCompare_Async")
        Resume Next
    End Sub
    ''' <summary>
    ''' Rebuilds the comparison grid from the returned packet and restores the Compare button.
    ''' </summary>
    Private Sub adCompare_Result(ByVal xResult As dbResult)
        Dim xPacket As dbPacket
        Dim lIndex As Integer

        On Error GoTo ErrorHandler

        grdAD.Rows.Clear()
        If xResult.Success Then
            ' Sub-packets are sorted by Name before the rows are added, so the grid lists them in
            ' that order.
            xResult.Packet.Sort("Name", True)
            For Each xPacket In xResult.Packet.SubPackets
                ' A Confidence of "0" or a non-numeric value gives 0 from Val, so those
                ' recommendations are skipped.
                If Val(xPacket.Value("Confidence")) Then
                    ' The picture name joins the packet's Icon value with "Change16". For example,
                    ' "Group" gives "GroupChange16", and a packet with no Icon uses "User", giving
                    ' "UserChange16".
                    lIndex = gfrmMain.grdAD.Rows.Add(GetPicture(xPacket.Value("Icon", "User") & "Change16"), xPacket.Value("Name"), xPacket.Value("Destination"), xPacket.Value("OldValue"), xPacket.Value("NewValue"), Val(xPacket.Value("Confidence")), xPacket.Value("Description"))
                    ' Keeping the whole packet in the row's Tag lets later actions read the full
                    ' recommendation, not just the displayed cells.
                    gfrmMain.grdAD.Rows(lIndex).Tag = xPacket
                End If
            Next
        Else
            MsgBox(xResult.ErrorText, MsgBoxStyle.Exclamation, gAppDisplayName)
        End If
        ' The caption and button are restored on both the success and the error path. The "&"
        ' marks the keyboard accelerator.
        adCompare.Text = QT("&Compare", True)
        adCompare.Enabled = True
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  adCompare_Result")
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows setup steps for the external server that routes calls to this gateway. Each sentence
    ''' goes through QT on its own, so each one is translated separately.
    ''' </summary>
    Private Sub ocsBtnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ocsBtnInfo.Click
        Dim sText As String

        On Error GoTo ErrorHandler

        sText = QT("The following steps are required to be configured in the Microsoft OCS MMC snapin:") & vbCrLf & vbCrLf
        sText = sText & QT("1) Go to the Standard Edition Server and enter the Front End Properties dialog:") & vbCrLf & vbCrLf
        sText = sText & QT("a) On the Routing tab add a Static Route. Choose a domain name (required later), select a protocol and enter details to match the settings for the above gateway.") & vbCrLf
        sText = sText & QT("b) On the Host Authorization tab, add an Authorized Host entry for the gateway and select Throttle As Server and Treat As Authenticated.") & vbCrLf & vbCrLf
        sText = sText & QT("2) For each User, configure the Telephony settings:") & vbCrLf & vbCrLf
        sText = sText & QT("a) Select Enable Remote Call Control") & vbCrLf
        sText = sText & QT("b) Enter the Server URI as sip:rcc@[domain name from above]") & vbCrLf
        sText = sText & QT("c) Enter the Line URI as tel:[extension number]") & vbCrLf & vbCrLf
        sText = sText & QT("3) Restart the Front Edge services")
        MsgBox(sText, MsgBoxStyle.Information, gAppDisplayName)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  ocsBtnInfo_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens the notes for the PBX whose key is stored in lnkNotes.Tag.
    ''' </summary>
    Private Sub lnkNotes_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkNotes.LinkClicked
        On Error GoTo ErrorHandler

        gfrmWeb.ShowPbxNotes(lnkNotes.Tag)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  lnkNotes_LinkClicked")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sends the "Directory" command for the equipment whose Id is held in pbxSave.Tag.
    ''' </summary>
    Private Sub pbxBtnForceDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbxBtnForceDir.Click
        Dim Result As dbResult

        On Error GoTo ErrorHandler

        Result = gSession.dbCommand("EQUIPMENT", "Directory", New dbValues("Id=" & pbxSave.Tag))
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  pbxBtnForceDir_Click")
        Resume Next
    End Sub
    ''' <summary>
    ''' Double-clicking clears the log and writes a timestamped start line, for example "14:03:07.4
    ''' Logging started...".
    ''' </summary>
    Private Sub pbxLog_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbxLog.DoubleClick
        On Error GoTo ErrorHandler

        pbxLog.Items.Clear()
        pbxLog.Items.Add(Format(Now, "HH:mm:ss.f") & "  " & QT("Logging started") & "...")
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  pbxLog_DoubleClick")
        Resume Next
    End Sub

    ''' <summary>
    ''' Switches the interface language by saving the choice and relaunching the application.
    ''' Choosing the current language does nothing.
    ''' </summary>
    Private Sub mainLanguage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mainLanguage.SelectedIndexChanged
        Dim sLang As String
        Dim xTr As Translation
        On Error GoTo ErrorHandler

        sLang = UCase(mainLanguage.SelectedItem.id)
        If Len(sLang) = 0 Then Exit Sub
        ' "#" stands for the default language, which is stored as an empty code.
        If sLang = "#" Then sLang = ""
        If UCase(gDefaultLanguage) <> sLang Then
            xTr = New Translation(gAppDisplayName, sLang)
            ' When the target language has its own wording, the message is shown in both the
            ' current and the new language. Otherwise it is shown once.
            If QT("Changing language requires an application restart. The application will now unload.") <> xTr.Translate("Changing language requires an application restart. The application will now unload.") Then
                MsgBox(QT("Changing language requires an application restart. The application will now unload.") & vbCrLf & vbCrLf & xTr.Translate("Changing language requires an application restart. The application will now unload."), MsgBoxStyle.Exclamation, gAppDisplayName)
            Else
                MsgBox(QT("Changing language requires an application restart. The application will now unload."), MsgBoxStyle.Exclamation, gAppDisplayName)
            End If
            ' The choice is saved under HKEY_CURRENT_USER so it applies to the next start.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\Language", "UC", sLang)
            ' Any earlier "-Language=" argument is renamed to "-Not=" and the new one is appended.
            ' For example, "-Server=A -Language=DE" with FR becomes "-Server=A -Not=DE
            ' -Language=FR". The current process ends only if the new one started.
            If Process.Start(My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe", Replace(gMdiCommand, "-Language=", "-Not=") & " -Language=" & sLang) IsNot Nothing Then End
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  mainLanguage_SelectedIndexChanged")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sets up fonts, the docked layout when running as MDI, and the wizard captions. It also fills
    ''' both country lists from Areas.lib when that file exists.
    ''' </summary>
    Public Sub InitForm()
        Dim LocConn As System.Data.OleDb.OleDbConnection
        Dim LocCom As System.Data.OleDb.OleDbCommand
        Dim LocRead As System.Data.OleDb.OleDbDataReader
        Dim xLoc As Location
        Dim xPacket As dbPacket

        On Error GoTo ErrorHandler

        grdLicenses.ColumnHeadersDefaultCellStyle.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular)
        grdLicenses.DefaultCellStyle.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular)
        If MdiHelper.gRunAsMdi Then
            Status.Visible = False
            pnlFull.Dock = DockStyle.Fill
            Splitter.Visible = False
        End If

        gfrmMain.Text = gProductName
        ' A name ending in "+" is joined with a space, giving "X+ Installation Wizard". Any other
        ' name uses " - ", giving "X - Installation Wizard".
        gfrmMain.lblWizardTitle.Text = gAppDisplayName & IIf(Strings.Right(gAppDisplayName, 1) = "+", " ", " - ") & QT("Installation Wizard")
        gfrmMain.lblWizardText.Text = QT("Welcome to the <1> installation wizard", False, gAppDisplayName)
        If Exist(gCurrPath & "Areas.lib") Then
            gLocConn = New System.Data.OleDb.OleDbConnection
            ' The provider is chosen by process bitness, because the Jet 4.0 provider is available
            ' only to 32-bit processes.
            If Environment.Is64BitProcess Then
                gLocConn.ConnectionString = "Provider=Microsoft.Ace.Oledb.12.0;Data source=" & gCurrPath & "Areas.lib"
            Else
                gLocConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & gCurrPath & "Areas.lib"
            End If
            gLocConn.Open()

            LocCom = New System.Data.OleDb.OleDbCommand("SELECT * FROM Country order by name", gLocConn)
            LocRead = LocCom.ExecuteReader()
            If LocRead IsNot Nothing Then
                While LocRead.Read
                    xLoc = New Location()
                    xLoc.Id = LocRead("Id")
                    ' Appending "" turns DBNull fields into empty strings, so missing values don't
                    ' fail on assignment.
                    xLoc.Name = LocRead("Name") & ""
                    xLoc.LocalName = LocRead("LocalName") & ""
                    xLoc.Code = LocRead("Code") & ""
                    ' A StdAccess value of "1" gives an empty prefix, and any other value is kept
                    ' as is. For example, "00" stays "00".
                    xLoc.Prefix = (IIf((LocRead("StdAccess") & "") <> "1", (LocRead("StdAccess") & ""), ""))
                    siteCountry.Items.Add(xLoc)

                    xPacket = New dbPacket
                    xPacket.Value("Id") = LocRead("Id")
                    ' The "Location:" prefix gives the country its own translation key and is then
                    ' stripped. An untranslated "Location:France" ends up as "France".
                    xPacket.Value("Name") = Replace(QT("Location:" & LocRead("Name")), "Location:", "")
                    ' ToStringName makes the combo box show the packet's Name.
                    xPacket.ToStringName = "Name"
                    licCountry.Items.Add(xPacket)
                End While
                LocRead.Close()
            End If
            LocCom.Dispose()
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmMain.InitForm")
        Resume Next
    End Sub

    ''' <summary>
    ''' Double-clicking the log clears all of its entries.
    ''' </summary>
    Private Sub ocsLog_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ocsLog.DoubleClick
        On Error GoTo ErrorHandler

        ocsLog.Items.Clear()
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmMain.ocsLog_DoubleClick")
        Resume Next
    End Sub

    ''' <summary>
    ''' Clears every entry in the parLog list.
    ''' </summary>
    Private Sub parLog_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error GoTo ErrorHandler

        parLog.Items.Clear()
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmMain.parLog_DoubleClick")
        Resume Next
    End Sub

    ''' <summary>
    ''' Only the FILTER button does anything here. It opens the filter setup of the call history
    ''' list.
    ''' </summary>
    Private Sub tsCallHistory_ButtonClick(sender As Object, sButton As String) Handles tsCallHistory.ButtonClick
        Dim xFilter As dbPacket

        On Error GoTo ErrorHandler
        If UCase(sButton) = "FILTER" Then
            lstCallHistory.ConfigureFilter("", xFilter)
        End If
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmMain.tsCallHistory_ButtonClick")
        Resume Next
    End Sub

    ''' <summary>
    ''' A page change loads new rows, so the current search is applied to them again. The text is
    ''' upper-cased to match the comparisons in ts_SearchChanged.
    ''' </summary>
    Private Sub lstCallHistory_PageChanged() Handles lstCallHistory.PageChanged
        On Error GoTo ErrorHandler

        ts_SearchChanged(tsCallHistory, UCase(tsCallHistory.tsSearch.Text))
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmMain.lstCallHistory_PageChanged")
        Resume Next
    End Sub

    ''' <summary>
    ''' All three recorder panels are hidden first. The one matching the selected Id is then shown,
    ''' and an unlisted Id leaves them all hidden.
    ''' </summary>
    Private Sub recType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles recType.SelectedIndexChanged
        On Error GoTo ErrorHandler

        pnlRetell.Visible = False
        pnlSumi.Visible = False
        pnlInnoventif.Visible = False
        Select Case recType.SelectedItem.Id
            Case "SENSE" : pnlRetell.Visible = True
            Case "EYESDN" : pnlInnoventif.Visible = True
            Case "HYPER" : pnlSumi.Visible = True
        End Select
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmMain.recType_SelectedIndexChanged")
        Resume Next
    End Sub
End Class
