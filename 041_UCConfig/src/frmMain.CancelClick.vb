' Sends each listed Cancel or Back click to one handler, which picks its action from the first
' three letters of the clicked control's name. In wizard mode it steps back to the previous wizard
' panel through ShowWizardPanel. Otherwise it selects the matching page again through ItemClick
' and, for most prefixes, disables a button row. Any runtime error goes to DealError, and
' execution resumes at the next statement. Renamed buttons must keep their prefix for this
' dispatch to work.
Partial Public Class frmMain
    Inherits Form

    Friend WithEvents tapButtons As TableLayoutPanel
    Friend WithEvents parButtons As TableLayoutPanel

#Region "Common"
#Region "Panel Changing"
    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        siteCancel.Click, pbxCancel.Click, extBack.Click, licBack.Click, matchCancel.Click,
        fedCancel.Click, archCancel.Click, ocsCancel.Click, recCancel.Click, adsCancel.Click,
        calCancel.Click, secCancel.Click, advCancel.Click, tapCancel.Click, parCancel.Click, onlineCancel.Click, geoCancel.Click
        On Error GoTo Err_Handler
        If bWizard Then
            ' The prefix comes from the late-bound sender name and is uppercased, so siteCancel
            ' gives "SIT" and extBack gives "EXT". A prefix with no Case here, such as "GEO", does
            ' nothing in wizard mode.
            Select Case UCase(Mid(sender.name, 1, 3))
                Case "LIC"
                    ShowWizardPanel("WIZARD")
                Case "SIT"
                    ' When branding sets CONFIGLICENCES to NONE, the licensing panel is skipped
                    ' and Cancel on the site panel returns straight to the wizard panel.
                    If UCase(libBranding.GetBrandingText("CONFIGLICENCES", "*")) = "NONE" Then
                        ShowWizardPanel("WIZARD")
                    Else
                        ShowWizardPanel("LICENSING")
                    End If
                Case "PBX"
                    ShowWizardPanel("SITE")
                Case "EXT"
                    ShowWizardPanel("PBX")
                ' "MES" is matched but takes no action.
                Case "MES"
            End Select
        Else
            Select Case UCase(Mid(sender.name, 1, 3))
                Case "SIT"
                    ' The key is built from the current page name and id, for example "SITE" and 3
                    ' give "SITE:3", so the same sub-page is selected again.
                    ItemClick(m_CurrentPage & ":" & m_CurrentPageId)
                    siteButtons.Enabled = False
                Case "TAP"
                    ItemClick("TAPIOPTIONS")
                Case "LIC"
                    ItemClick("LICENSING")
                    tapButtons.Enabled = False
                Case "PBX"
                    ItemClick("PBX")
                    pbxButtons.Enabled = False
                Case "REC"
                    ItemClick("REC")
                    recButtons.Enabled = False
                Case "OCS"
                    ItemClick("OCS")
                    ocsButtons.Enabled = False
                Case "PAR"
                    ItemClick("PARTNER")
                    parButtons.Enabled = False
                Case "SEC"
                    ItemClick("SECURITY")
                Case "ADV"
                    ItemClick(m_CurrentPage & ":" & m_CurrentPageId)
                    advButtons.Enabled = False
                Case "ADS"
                    ItemClick("AD")
                    adButtons.Enabled = False
                Case "CAL"
                    ItemClick("CALENDAR")
                    calButtons.Enabled = False
                Case "FED"
                    ItemClick("FEDERATION")
                    fedButtons.Enabled = False
                Case "GEO"
                    ItemClick("GEOLOCATION")
                    geoButtons.Enabled = False
                Case "MAT"
                    ItemClick("MATCHING")
                    matchButtons.Enabled = False
                Case "ONL"
                    ItemClick("ONLINE")
                    onlineButtons.Enabled = False
                Case "ARC"
                    ItemClick("ARCHIVE")
                    archButtons.Enabled = False
            End Select
        End If
        Exit Sub
Err_Handler:
        DealError(Err.Description & "  @  Cancel_Click.site_Changed")
        ' Resume Next continues after the failing statement, so a failed ItemClick still lets the
        ' following Enabled = False run.
        Resume Next
    End Sub
#End Region
#End Region
End Class
