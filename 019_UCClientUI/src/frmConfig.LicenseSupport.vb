' Partial form code that gates features on the license mode picked in cmbMode and handles several
' settings-page buttons. Availability grid clicks open an editor for a row's enter or exit event,
' store the returned packet in m_AvailabilityEvents, show its description in the grid and then
' call CheckLicense. CheckLicense lets a feature through or tries to switch cmbMode to the
' required license. The other handlers pick a photo folder, round-trip the dial web-link flag
' through an editor, dump the SIP log to a temp file and open the support link. Every handler
' sends errors to DealError and resumes at the next statement.
Imports UCBase.Cryptography
Imports UCBase.General.Common
Imports UCClient.General


Imports UCClient


Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form


#Region "Declarations"


    Public Delegate Sub Delegate_RenderSettingsCrm(ByVal state As Object)



#End Region

#Region "Availability"
    Private Sub grdAvailability_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdAvailability.CellContentClick
        On Error GoTo lError

        Dim fEdit As New frmEdit
        Dim sResult As dbPacket
        ' The row's Tag is the key prefix; the editor result is stored under the key plus "Enter"
        ' or "Exit".
        Dim sKey As String = grdAvailability.Rows(e.RowIndex).Tag

        ' Column 3 edits the enter event and column 5 the exit event; the description goes into
        ' the column to its left (2 or 4).
        If e.ColumnIndex = 3 Then
            sResult = fEdit.ShowEnterExitAvailability(sKey, True, m_AvailabilityEvents.GetSubPacket(sKey & "Enter", False))
            If Not sResult Is Nothing Then
                grdAvailability.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value = sResult.Value("Description")
                m_AvailabilityEvents.SetSubPacket(sKey & "Enter", True, sResult)
                CheckLicense(m_EventsLicense, "Availability")
            End If
        ElseIf e.ColumnIndex = 5 Then
            sResult = fEdit.ShowEnterExitAvailability(sKey, False, m_AvailabilityEvents.GetSubPacket(sKey & "Exit", False))
            If Not sResult Is Nothing Then
                grdAvailability.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value = sResult.Value("Description")
                m_AvailabilityEvents.SetSubPacket(sKey & "Exit", True, sResult)
                CheckLicense(m_EventsLicense, "Availability")
            End If
        End If

        Exit Sub
lError:
        DealError(Err.Description & "  @  frmConfig.grdAvailability_CellContentClick")
        Resume Next
    End Sub
#End Region
#Region "CheckLicense"
    ''' <summary>
    ''' Returns True when the feature may be used. With On Error, a failing line is reported and
    ''' skipped, so the function can still reach the final Return True.
    ''' </summary>
    Public Function CheckLicense(ByVal sRequired As String, ByVal sCaption As String, Optional ByVal bSupress As Boolean = False) As Boolean
        On Error GoTo lError
        Dim bResult As Boolean
        Dim i As Integer
        Dim xLevel As String
        ' With nothing selected, the first mode is assumed.
        If cmbMode.SelectedItem Is Nothing Then cmbMode.SelectedIndex = 0

        xLevel = CType(cmbMode.SelectedItem, dbPacket).Id
        ' OPERATOR counts as CRM, so it passes every check below.
        If xLevel = "OPERATOR" Then
            xLevel = "CRM"
        End If

        ' The feature is allowed outright when the mode equals sRequired, the mode is CRM, or
        ' sRequired is CLIENT. Example: mode CLIENT with sRequired CRM fails all three and goes
        ' on.
        If xLevel <> sRequired And xLevel <> "CRM" And sRequired <> "CLIENT" Then
            ' The warning is skipped when the command line holds "-silent" in any letter case, or
            ' when bSupress is set.
            If InStr(Command(), "-silent", CompareMethod.Text) = 0 And Not bSupress Then
                MsgBox(QT("The '<1>' license is required for this feature.", False, GetBrandingText("License-" & sRequired, sRequired), ""), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, gAppDisplayName & ": " & QT(sCaption, Nothing, "", ""))

                ' A disabled combo cannot be switched, so the feature is refused.
                If cmbMode.Enabled = False Then Return False
            End If

            ' The current index is saved so it can be restored if no mode matches sRequired.
            i = cmbMode.SelectedIndex
            SetComboId(cmbMode, sRequired)
            If cmbMode.SelectedIndex = -1 Then
                cmbMode.SelectedIndex = i
                Return False
            End If
        End If

        ' Reached when cmbMode now sits on an item after SetComboId, or when no switch was needed.
        bResult = True
        Return bResult
lError:
        DealError(Err.Description & "  @  frmConfig.CheckLicense")
        Resume Next
    End Function
#End Region
#Region "CustomerPhotos"


    Private Sub btnHomePagePhotos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHomePagePhotos.Click
        On Error GoTo lError
        Dim oFile As New OpenFileDialog

        ' Only the folder of the chosen file is kept, so a typed name need not exist.
        oFile.CheckFileExists = False
        oFile.DefaultExt = ""
        oFile.DereferenceLinks = True
        oFile.FileName = ""
        oFile.Filter = QT("Picture files", Nothing, "", "") & " (*.png;*.jpg)|*.png;*.jpg|" & QT("All files", Nothing, "", "") & " (*.*)|*.*"
        oFile.InitialDirectory = setHomePagePhotos.Text()
        oFile.Multiselect = False
        If oFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            setHomePagePhotos.Text = System.IO.Path.GetDirectoryName(oFile.FileName)
        End If

        Exit Sub
lError:
        DealError(Err.Description & "  @  frmConfig.btnHomePagePhotos_Click")
        Resume Next
    End Sub
#End Region

#Region "Dial Helpers"
    Private Sub btnDialHelper_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDialHelper.Click
        On Error GoTo lError

        Dim fEdit As New frmEdit

        fEdit.Owner = Me
        Dim rx As New dbPacket
        ' The checkbox state travels as "1"/"0" in InternetOn and is read back with IsTrue.
        rx.Value("InternetOn") = IIf(setDialWebLink.Checked, "1", "0")
        rx = fEdit.ShowDialingHelpers(rx)

        setDialWebLink.Checked = IsTrue(rx.Value("InternetOn"))

        Exit Sub
lError:
        DealError(Err.Description & "  @  frmConfig.btnHomePagePhotos_Click")
        Resume Next
    End Sub
#End Region

#Region "SipLog"
    Private Sub logSIP_Click(sender As System.Object, e As System.EventArgs) Handles logSIP.Click
        On Error GoTo lError

        Dim s As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\sip.txt"
        Dim t As String = gDevice.GetProperty("SipLog")

        ' Overwrites sip.txt in the temp folder with the device's SipLog property, then opens it
        ' with the shell's associated program.
        My.Computer.FileSystem.WriteAllText(s, t, False)
        System.Diagnostics.Process.Start(s)



        Exit Sub
lError:
        DealError(Err.Description & "  @  frmConfig.logSIP_Click")
        Resume Next
    End Sub
#End Region

#Region "Support Button"
    Private Sub btnSupport_Click(sender As Object, e As EventArgs) Handles btnSupport.Click
        On Error GoTo lError

        ' The RemoteSupport branding text is handed to the shell, which opens it with its default
        ' handler.
        Process.Start(GetBrandingText("RemoteSupport", ""))

        Exit Sub
lError:
        DealError(Err.Description & "  @  btnSupport_Click")
        Resume Next
    End Sub
#End Region

End Class
