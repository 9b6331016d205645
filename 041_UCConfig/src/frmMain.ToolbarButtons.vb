' Handles the main form's toolbar clicks, grid double-clicks, the service start/stop picture box
' and edits on the site, advanced and archive panels. Grid double-clicks and toolbar clicks both
' lead into tsButtonClick2. It splits a type string such as "DEVICE_DT" into a type and a
' sub-class, picks the matching editor dialog and grid, and collects the Ids of the visible
' selected rows into a filter. It then carries out the named button through gSession calls or the
' editor. The change handlers set the shared bDirty flag and enable their panel's buttons, and the
' site handler also rebuilds its dialing explanation and layout.
Imports System.Xml
Imports <xmlns:asp="ASP.NET">
Imports vb = Microsoft.VisualBasic
Imports UCClient
Imports UCClientUI
Imports Microsoft.Win32
Imports System.Data.SqlClient

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Form designer variables"
#End Region

#Region "Buttons"

    ''' <summary>
    ''' A Tag of "RESTART" comes first: it sets Restart=1 on the equipment whose Id is in
    ''' pbxSave.Tag and sends nothing else. Otherwise the Tag holds the service name, and the status
    ''' picture box's Tag decides between starting and stopping it.
    ''' </summary>
    Private Sub pbxStopStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbxStopStart.Click
        On Error GoTo ErrorHandler
        Dim H As dbResult
        If pbxStopStart.Tag = "RESTART" Then
            H = gSession.dbSet("EQUIPMENT", New dbFilter("Id", pbxSave.Tag), New dbValues("Restart=1"))
            Return
        End If
        ' InStr compares without regard to case, so a status Tag found in "OFFLINE,UNKNOWN" starts
        ' the service and any other status stops it.
        If InStr("OFFLINE,UNKNOWN", pbxStatus.Tag, CompareMethod.Text) > 0 Then
            H = gSession.dbCommand("SESSION", "StartService", New dbPacket("Packet", "Service=" & pbxStopStart.Tag))
            Return
        Else
            H = gSession.dbCommand("SESSION", "StopService", New dbPacket("Packet", "Service=" & pbxStopStart.Tag))
            Return
        End If
        Return
' Errors go to DealError tagged with the handler name. Resume Next then carries on with the
' statement after the one that failed, and every handler here uses this pattern.
ErrorHandler:
        Call DealError(Err.Description & "  @  frmMain.pbxStopStart _Click")
        Resume Next
    End Sub
    ''' <summary>
    ''' A double-click on the header row (RowIndex -1) is ignored. Dropping the first three
    ''' characters ("grd") of the grid's name gives the type, so grdDevice_DT becomes "DEVICE_DT"
    ''' and opens its own editor in EDIT mode.
    ''' </summary>
    Private Sub grd_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdUser.CellDoubleClick, grdGroup.CellDoubleClick, grdPolicy.CellDoubleClick, grdDevice_DE.CellDoubleClick, grdDevice_DA.CellDoubleClick, grdDevice_DT.CellDoubleClick, grdDevice_DF.CellDoubleClick, grdComputer_PC.CellDoubleClick, grdUserProfile.CellDoubleClick, grdPackage_PC.CellDoubleClick, grdSession.CellDoubleClick, grdFederation.CellDoubleClick, grdAddressBook.CellDoubleClick, grdRule.CellDoubleClick, grdChannel.CellDoubleClick, grdDevice_DG.CellDoubleClick, grdDevice_DS.CellDoubleClick, grdComputer_PM.CellDoubleClick, grdGeoLocation.CellDoubleClick, grdAvailability.CellDoubleClick, grdTenant.CellDoubleClick, grdDevice_DP.CellDoubleClick, grdDevice_DV.CellDoubleClick
        On Error GoTo ErrorHandler
        If e.RowIndex < 0 Then Return
        tsButtonClick2(UCase(Mid(sender.name, 4)), "EDIT")
        Return
ErrorHandler:
        Call DealError(Err.Description & "  @  frmMain.grd_CellDoubleClick")
        Resume Next
    End Sub
    ''' <summary>
    ''' Each toolbar passes its EntityType in upper case, so toolbar clicks and grid double-clicks
    ''' go through the same dispatch.
    ''' </summary>
    Private Sub tsButtonClick(ByVal sender As Object, ByVal sButton As String) Handles tsUser.ButtonClick, tsGroup.ButtonClick, tsPolicy.ButtonClick, tsDevice_DE.ButtonClick, tsDevice_DT.ButtonClick, tsDevice_DA.ButtonClick, tsComputer_PC.ButtonClick, tsPackage_PC.ButtonClick, tsUserProfile.ButtonClick, tsCall.ButtonClick, tsSession.ButtonClick, tsFederation.ButtonClick, tsAddressBook.ButtonClick, tsRule.ButtonClick, tsMatching.ButtonClick, tsDevice_DG.ButtonClick, tsDevice_DS.ButtonClick, tsComputer_PM.ButtonClick, tsGeoLocation.ButtonClick, tsAvailability.ButtonClick, tsTenant.ButtonClick, tsDevice_DP.ButtonClick, tsDevice_DV.ButtonClick
        On Error GoTo ErrorHandler
        tsButtonClick2(UCase(sender.EntityType.ToString), sButton)
        Return
ErrorHandler:
        Call DealError(Err.Description & "  @  frmMain.tsButtonClick")
        Resume Next
    End Sub
    ''' <summary>
    ''' D is the editor dialog, G is the grid whose selection drives the action, Eq is the Id filter
    ''' and V holds the defaults given to Add.
    ''' </summary>
    Private Sub tsButtonClick2(ByVal sType As String, ByVal sButton As String)
        On Error GoTo ErrorHandler
        Dim H As dbResult
        Dim D As frmEdit = Nothing
        Dim G As ctlMonitorGrid = Nothing
        Dim Eq As New dbFilter()
        Dim V As New dbValues()
        Dim sEntity As String
        Dim sId As String
        ' Appending "_" makes sure InStr finds one. "DEVICE_DT" gives sEntity "DT" and sType
        ' "DEVICE", while "USER" finds the added underscore at position 5 and gives an empty
        ' sEntity with sType "USER".
        sEntity = UCase(Mid(sType, InStr(sType & "_", "_") + 1))
        sType = Mid(sType, 1, InStr(sType & "_", "_") - 1)
        Select Case sType
            Case "USER"
                D = New editUser
                G = grdUser
                ' V carries defaults for a new record, and new users get ClassType UU.
                V.Value("ClassType") = "UU"
            Case "TENANT"
                D = New editTenant
                G = grdTenant
            Case "GROUP"
                D = New editGroup
                G = grdGroup
            Case "POLICY"
                D = New editPolicy
                G = grdPolicy
            Case "CHANNEL"
                D = New editChannel
                G = grdChannel
            Case "RULE"
                D = New editRule
                G = grdRule
            Case "GEOLOCATION"
                D = New editGeoLocation
                G = grdGeoLocation
            Case "FEDERATION"
                D = New editFederation
                G = grdFederation
            Case "DEVICE"
                Select Case sEntity
                    Case "DE"
                        D = New editDeviceDE
                        G = grdDevice_DE
                    Case "DG"
                        D = New editDeviceDG
                        G = grdDevice_DG
                    Case "DT"
                        D = New editDeviceDT
                        G = grdDevice_DT
                    Case "DP"
                        D = New editDeviceDP
                        G = grdDevice_DP
                    Case "DS"
                        D = New editDeviceDS
                        G = grdDevice_DS
                    Case "DA"
                        D = New editDeviceDA
                        G = grdDevice_DA
                    Case "DV"
                        D = New editDeviceDV
                        G = grdDevice_DV
                    Case Else
                        ' An unknown device sub-class ends the method with no action.
                        Return
                End Select
                ' New devices take the sub-class as ClassType and the device grid's Tag as
                ' EquipmentId.
                V.Value("ClassType") = sEntity
                V.Value("EquipmentId") = G.Tag
            Case "COMPUTER"
                Select Case sEntity
                    Case "PC"
                        D = New editComputerPC
                        G = grdComputer_PC
                    Case "PM"
                        D = New editComputerPM
                        G = grdComputer_PM
                End Select
                V.Value("ClassType") = sEntity
            Case "PACKAGE"
                D = New editPackagePC
                G = grdPackage_PC
                V.Value("ClassType") = "PC"
            Case "ADDRESSBOOK"
                G = grdAddressBook
                D = New editAB
            Case "USERPROFILE"
                D = New editUserProfile
                G = grdUserProfile
            Case "SESSION"
                ' Sessions set only the grid, so D stays Nothing and the EDIT case returns early
                ' for them.
                G = grdSession
            Case Else
                Return
        End Select
        ' Build a filter 
        For Each R As DataGridViewRow In G.SelectedRows
            ' Hidden rows are left out even when selected, so edits and deletes made through Eq
            ' skip them. Each row's Tag holds its record Id.
            If R.Visible Then
                Eq.Add("Id", R.Tag.ToString)
            End If
        Next
        Select Case UCase(sButton)
            Case "ADD"
                If sType = "TENANT" Then
                    ' Adding a tenant is refused once the grid holds as many rows as the licensed
                    ' count; for example, a licence value of 5 with 5 rows blocks the add. Val
                    ' turns a non-numeric value into 0, which blocks every add.
                    If grdTenant.Rows.Count >= Val(gLicenses.Value("Licenses\Tenant\Value")) Then
                        MsgBox(QT("Number of licenses exceeded:", False, "", "") & " " & Val(gLicenses.Value("Licenses\Tenant\Value")), MsgBoxStyle.Exclamation, gAppDisplayName)
                        Return
                    End If
                ElseIf sType = "DEVICE" And sEntity = "DV" Then
                    ' Virtual (DV) devices face the same row-count limit, checked against the
                    ' virtual licence value.
                    If grdDevice_DV.Rows.Count >= Val(gLicenses.Value("Licenses\Virtual\Value")) Then
                        MsgBox(QT("Number of licenses exceeded:", False, "", "") & " " & Val(gLicenses.Value("Licenses\Virtual\Value")), MsgBoxStyle.Exclamation, gAppDisplayName)
                        Return
                    End If
                End If
                D.ShowAdd(sType, V)
            Case "EDIT"
                ' The editor gets Eq with the Ids of every visible selected row.
                If D Is Nothing Then Return
                If G.SelectedRows.Count = 0 Then
                    MsgBox(QT("No items are selected", False, "", ""), MsgBoxStyle.Exclamation, gAppDisplayName)
                Else
                    D.ShowEdit(sType, Eq)
                End If
            Case "REMOVE"
                If G.SelectedRows.Count = 0 Then
                    MsgBox(QT("No items are selected", False, "", ""), MsgBoxStyle.Exclamation, gAppDisplayName)
                Else
                    ' DefaultButton2 makes Cancel the default, so pressing Enter does not delete.
                    If MsgBox(QT("Are you sure you want to delete these items?", False, "", ""), MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.OkCancel, gAppDisplayName) = MsgBoxResult.Ok Then
                        H = gSession.dbDelete(sType, Eq)
                        ' When gUseServiceRelease is set, deleting devices also calls
                        ' ServiceRelease with each selected row's colUserId. Unlike Eq, this loop
                        ' walks every selected row, hidden ones included.
                        If gUseServiceRelease Then
                            If sType = "DEVICE" Then
                                For Each R As DataGridViewRow In G.SelectedRows
                                    ServiceRelease(R.Cells("colUserId").Value)
                                Next
                            End If
                        End If
                    End If
                End If
            Case "LOGIN"
                If grdUser.SelectedRows.Count <> 1 Then
                    MsgBox(QT("You must select one user only", False, "", ""), MsgBoxStyle.Exclamation, gAppDisplayName)
                End If
            Case "RESET"
                For Each R As DataGridViewRow In G.SelectedRows
                    ' RESET sends one Reset command per selected row, using the row's Tag as Id
                    ' whether or not the row is visible.
                    gSession.dbCommand(sType, "Reset", New dbPacket("Packet", "Id=" & R.Tag.ToString))
                Next
            Case "CREATEPROFILE"
                ' For each picked user with a non-empty Id, that user's USERPROFILE record is
                ' fetched and cloned. The copy is named after the user and opened in a new profile
                ' editor through ShowCreate.
                H = SelectEntity("USER", QT("Select a user", False, "", ""), Nothing, Nothing, False, True)
                If Not H.Success Then Return
                For Each X As dbPacket In H.Packet.SubPacket("Entities", False).Clone("").SubPackets
                    If Len(X.Id) > 0 Then
                        H = gSession.dbGet("USERPROFILE", New dbFilter("UserId=" & X.Id), New dbFields("Id,UserId,Settings"))
                        Dim Y As dbPacket = H.FirstEntity.Clone("")
                        Y.Value("Name") = QT("Profile based on <1>'s settings", False, X.Value("Name", X.Value("ShortName")), "")
                        ' Clearing Id, UserId, State and Name inside Settings keeps the source
                        ' user's identity out of the new profile.
                        Y.Value("Settings\Id") = ""
                        Y.Value("Settings\UserId") = ""
                        Y.Value("Settings\State") = ""
                        Y.Value("Settings\Name") = ""
                        Dim Y1 As New editUserProfile
                        Y1.ShowCreate(Y)
                    End If
                Next
            Case "SENDSETTINGS"
                ' Only profiles whose UserId is null are offered, so the choice is among public
                ' settings.
                H = SelectEntity("USERPROFILE", QT("Select the public user settings to send", False, "", ""), New dbFilter("UserId=Null"))
                If Not H.Success Then Return
                ' The Id is saved because H is reassigned on the next line.
                sId = H.FirstEntity.Id        ' Get the ID before it gets wiped out
                H = gSession.dbGet("USERPROFILE", New dbFilter("Id", sId), New dbFields("Settings"))
                V = New dbValues
                ' The chosen profile's Settings sub-packet, cloned under a Values root, becomes
                ' the value set that is written for each selected user with the CanCreate option.
                V.XmlElement = H.FirstEntity.SubPacket("Settings", False).Clone("Values").XmlElement
                For Each R As DataGridViewRow In G.SelectedRows
                    ' Only Name changes per row, taken from the row's third cell. Every user
                    ' therefore receives the same settings under a name of their own.
                    V.Value("Name") = QT("User profile", False, "", "") & ": " & R.Cells(2).Value
                    gSession.dbSet("USERPROFILE", New dbFilter("UserID=" & R.Tag.ToString), V, New dbOptions("CanCreate"))
                Next
            Case "IMPORTPACKAGE"
                Dim D1 As New editPackagePC
                ' The package editor's upload handler is called directly on a new instance, with
                ' no sender or event arguments.
                D1.btnUpload_Click(Nothing, Nothing)
            Case "SENDPACKAGE"
                V = New dbValues
                H = SelectEntity("PACKAGE", QT("Select a software package", False, "", ""), Nothing)
                If Not H.Success Then Return
                ' Each selected computer is linked to the chosen package by ComputerId and
                ' PackageId, copying the package's Name and Version and setting InstalledDate to
                ' NULL.
                For Each R As DataGridViewRow In G.SelectedRows
                    V.Value("Name") = H.FirstEntity.Value("Name")
                    V.Value("Version") = H.FirstEntity.Value("Version")
                    V.Value("InstalledDate") = "NULL"
                    gSession.dbSet("LINKCOMPUTERPACKAGE", New dbFilter("ComputerId=" & R.Tag.ToString & ",PackageId=" & H.FirstEntity.Id), V, New dbOptions("CanCreate"))
                Next
        End Select
        Return
ErrorHandler:
        Call DealError(Err.Description & "  @  frmMain.tsButtonClick2")
        Resume Next
    End Sub

#End Region
    ''' <summary>
    ''' Any change marks the form dirty, enables siteButtons and disables siteTest and siteLocal.
    ''' Further down, only an X as the dialing rule's second character enables siteLocal again.
    ''' </summary>
    Private Sub site_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles siteCountry.TextChanged, siteArea.TextChanged, siteLanguage.TextChanged, siteName.TextChanged, siteTapi.CheckedChanged, siteLocal.TextChanged, siteInter.TextChanged, siteTenantId.TextChanged
        On Error GoTo ErrorHandler
        Dim L As basUCConfig.Location

        bDirty = True   ' Has something been changed?
        siteTest.Enabled = False
        siteLocal.Enabled = False
        siteButtons.Enabled = True
        If siteCountry.SelectedItem IsNot Nothing Then
            ' The TAPI option is shown only when the selected country's Code is "1".
            siteTapi.Visible = (siteCountry.SelectedItem.Code = "1")
        End If

        If siteArea.SelectedItem IsNot Nothing Then
            L = siteArea.SelectedItem
            If L Is Nothing OrElse Len(L.DialingRule) = 0 Then
                siteDialExplain.Text = ""
            Else
                Dim S As String
                S = ""
                ' The first character of DialingRule covers calls within the area code: 7 drops
                ' the area code, D keeps it without the leading 1, and X dials full numbers except
                ' the listed local prefixes. The second character applies the same letters to the
                ' codes in OverlayCode.
                If Strings.Left(L.DialingRule, 1) = "7" Then
                    S = QT("Calls to numbers within this area code will be dialed without the area code.", False, "", "")
                ElseIf Strings.Left(L.DialingRule, 1) = "D" Then
                    S = QT("Calls to numbers within this area code will be dialed with the area code but without the leading 1.", False, "", "")
                ElseIf Strings.Left(L.DialingRule, 1) = "X" Then
                    S = QT("Calls will be dialed as full national numbers except numbers that begin with entries in the 'Local numbers' box. These will be dialed as a seven digit number.", False, "", "") & " " & QT("For example, to make calls to <1> as local then enter <2>. You can seperate with commas.", False, "[" & L.Code & "] 123 xxxx", L.Code & "123")
                End If
                S = S & " "
                If Len(L.OverlayCode) > 0 Then
                    If Mid(L.DialingRule, 2, 1) = "7" Then
                        ' Commas in OverlayCode get a following space for display, so "415,628"
                        ' shows as "415, 628".
                        S = S & QT("Calls to numbers within adjacent area codes (<1>) will be dialed without the area code.", False, Replace(L.OverlayCode, ",", ", "), "")
                    ElseIf Mid(L.DialingRule, 2, 1) = "D" Then
                        S = S & QT("Calls to numbers within adjacent area codes (<1>) will be dialed with the area code but without the leading 1.", False, Replace(L.OverlayCode, ",", ", "), "")
                    End If
                End If
                If Mid(L.DialingRule, 2, 1) = "X" Then
                    ' A second character of X replaces all the text built so far and is the only
                    ' case that enables siteLocal. For Code 212 the example reads "[212] 123 xxxx"
                    ' with the entry "212123".
                    S = QT("Calls will be dialed with the leading 1 except to numbers that begin with entries in the 'Local numbers' box. For example, to make calls to <1> as local then enter <2>. You can seperate with commas.", False, "[" & L.Code & "] 123 xxxx", L.Code & "123")
                    siteLocal.Enabled = True
                End If
                siteDialExplain.Text = Trim(S)
            End If
        End If
        ' Do we require an inter:site?
        If gTapiConfig Or gTenants.Count > 0 Then
            ' With TAPI configuration or any tenant, the intersite field is hidden and the
            ' local-numbers row takes its place.
            lsiteInter.Visible = False
            siteInter.Visible = False
            lSiteLocal.Top = lsiteInter.Top
            siteLocal.Top = siteInter.Top
        ElseIf gEquipPanel.ItemPanel.Controls.Count - 2 > 1 And IsTrue(libBranding.GetBrandingInteger("ShowIntersite", 1)) Then
            lsiteInter.Visible = True
            siteInter.Visible = True
            lSiteLocal.Top = lsiteInter.Top + 27
            siteLocal.Top = siteInter.Top + 27
        Else
            lsiteInter.Visible = False
            siteInter.Visible = False
            lSiteLocal.Top = lsiteInter.Top
            siteLocal.Top = siteInter.Top
        End If
        ' Rows stack in 27-pixel steps and the explanation sits 22 pixels below the TAPI box, so
        ' hiding siteLocal pulls both of them up.
        If siteLocal.Enabled Then
            siteTapi.Top = siteLocal.Top + 27
            siteLocal.Visible = True
            lSiteLocal.Visible = True
        Else
            siteLocal.Visible = False
            lSiteLocal.Visible = False
            siteTapi.Top = siteLocal.Top
        End If
        siteDialExplain.Top = siteTapi.Top + 22
        ' siteLocal is disabled at the top of this handler, which takes focus from it while the
        ' user types, so focus is put back when it raised the event.
        If sender Is siteLocal Then
            siteLocal.Focus()
        End If
        Return
ErrorHandler:
        Call DealError(Err.Description & "  @  frmMain.site_Changed")
        Resume Next
    End Sub

    ''' <summary>
    ''' The advanced panel only records that something changed and enables its own buttons. bDirty
    ''' is shared with the site and archive panels.
    ''' </summary>
    Private Sub adv_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles advDISA.TextChanged, advPublicIP.TextChanged, advRegisterTimer.TextChanged, advDomain.TextChanged, advAAMode.CheckedChanged
        On Error GoTo ErrorHandler
        bDirty = True
        advButtons.Enabled = True
        Return
ErrorHandler:
        Call DealError(Err.Description & "  @  frmMain.adv_Changed")
        Resume Next
    End Sub

    ''' <summary>
    ''' The archive fields are marked dirty the same way and enable archButtons.
    ''' </summary>
    Private Sub arch_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles archMessages.TextChanged, archInternalCalls.TextChanged, archExternalCalls.TextChanged
        On Error GoTo ErrorHandler
        bDirty = True
        archButtons.Enabled = True
        Return
ErrorHandler:
        Call DealError(Err.Description & "  @  frmMain.arch_Changed")
        Resume Next
    End Sub

End Class
