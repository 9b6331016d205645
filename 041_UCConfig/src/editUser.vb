' Edits a user record: DrawValues fills the tab panels, combos and text boxes from m_Entity, and
' each change handler copies a control's value into m_NewValues under the control name minus its
' three-letter prefix. SaveValues sets m_Cancel when the short name is blank. The photo is held as
' a server file name: drawing downloads it into the common application data UC folder when
' missing, and choosing an image uploads it, stores the returned name and calls the OK handler.
' Handler errors go to DealError and run resumes at the next statement.
Imports System.Xml
Imports UCClient
Imports UCClientUi
Imports UC_Ui

Public Class editUser
    Private Sub editUser_DrawValues() Handles Me.DrawValues
        ' Because eh ends with Resume Next, a failing statement is reported and skipped, so the
        ' rest of the form still fills.
        On Error GoTo eh

        ' Both panels are moved onto the tab pages at the top-left corner, so they fill the tabs
        ' instead of their designer positions.
        Panel1.Parent = TabPage1
        Panel1.Location = New Point(0, 0)
        Panel2.Parent = TabPage2
        Panel2.Location = New Point(0, 0)

        TabPage1.Text = "User"

        lcmbADSync.Visible = gHasCalendar
        cmbADSync.Visible = gHasCalendar
        chkCalendar.Visible = gHasCalendar

        lSecondDevice.Text = QT("Deskpho&ne", True, "", "") + " 2:"

        ' Fill combos
        txtCurrentTel.Items.Clear()
        ' The empty entry lets the current telephone be chosen as blank.
        txtCurrentTel.Items.Add("")

        ' Setting Text here raises TextChanged, so txt_TextChanged runs for these assignments as
        ' it does for user edits.
        txtDeskDevice.Text = m_Entity.Value("DeskDevice", Nothing)
        txtSecondDevice.Text = m_Entity.Value("SecondDevice", Nothing)
        txtMobileDevice.Text = m_Entity.Value("MobileDevice", Nothing)
        pnlExtraTel.Visible = Common.IsFalse(GetBrandingText("NoUsers", "0")) And Common.IsFalse(GetBrandingText("NoExtraTel", "0"))

        If Len(txtCurrentTel.Text) > 0 Then txtCurrentTel.Items.Add(txtCurrentTel.Text)
        ' Each device number is skipped only when it equals the current telephone text, not when
        ' it equals another device, so desk "201" and mobile "201" both appear.
        If Len(txtDeskDevice.Text) > 0 And Not (txtDeskDevice.Text = txtCurrentTel.Text) Then txtCurrentTel.Items.Add(txtDeskDevice.Text)
        If Len(txtSecondDevice.Text) > 0 And Not (txtSecondDevice.Text = txtCurrentTel.Text) Then txtCurrentTel.Items.Add(txtSecondDevice.Text)
        If Len(txtMobileDevice.Text) > 0 And Not (txtMobileDevice.Text = txtCurrentTel.Text) Then txtCurrentTel.Items.Add(txtMobileDevice.Text)

        If Len(txtSoftPassword.Text) > 0 Then txtSoftPassword.Text = "*"

        Dim dbp As dbPacket

        cmbDepartment.Items.Clear()
        If Not gDepartments Is Nothing Then
            For Each dbp In gDepartments
                dbp.ToStringName = "Name"
                cmbDepartment.Items.Add(dbp)
            Next
        End If

        Dim pl As dbPacket

        cmbPolicyId.Items.Clear()
        ' A PolicyId of "*" gets a blank item whose Id is "*", so SetComboId has a matching entry
        ' to select.
        If m_Entity.Value("PolicyId", Nothing) = "*" Then
            pl = New dbPacket("Item")
            pl.Value("Id", Nothing) = "*"
            pl.Value("Name", Nothing) = ""
            pl.ToStringName = "Name"
            cmbPolicyId.Items.Add(pl)
        End If
        For Each dbp In gfrmMain.grdPolicy.m_Entities
            dbp.ToStringName = "Name"
            cmbPolicyId.Items.Add(dbp)
        Next

        cmbADSync.Items.Clear()
        If m_Entity.Value("PolicyId", Nothing) = "*" Then
            pl = New dbPacket("Item")
            pl.Value("Id", Nothing) = "*"
            pl.Value("Name", Nothing) = ""
            pl.ToStringName = "Name"
            cmbADSync.Items.Add(pl)
        End If

        ' The AD options come from an inline XML list with Ids "", "FromAD" and "ToAD", and each
        ' name is passed through QT before it is added.
        For Each dbp In UCDatabase.StringToPacket("<AD>" +
                                                  "<Item><Id></Id><Name>No integration</Name></Item>" +
                                                  "<Item><Id>FromAD</Id><Name>Fetch data from Active Directory</Name></Item>" +
                                                  "<Item><Id>ToAD</Id><Name>Send data to Active Directory</Name></Item>" +
                                                  "</AD>").SubPackets
            dbp.ToStringName = "Name"
            dbp.Value("Name", Nothing) = QT(dbp.Value("Name", Nothing), False, "", "")
            cmbADSync.Items.Add(dbp)
        Next

        ' With no entity, both combos are set to the empty Id.
        If m_Entity Is Nothing Then
            SetComboId(cmbPolicyId, "")
            SetComboId(cmbADSync, "")
        Else
            SetComboId(cmbPolicyId, m_Entity.Value("PolicyId", Nothing))
            SetComboId(cmbADSync, m_Entity.Value("ADSync", Nothing))
        End If

        cmbDepartment.Items.Clear()
        If Not gDepartments Is Nothing Then
            For Each dbp In gDepartments
                dbp.ToStringName = "Name"
                cmbDepartment.Items.Add(dbp)
            Next
        End If

        cmbTenantId.Items.Clear()
        If gShowTenants Then
            dbp = New dbPacket("Tenant")
            dbp.Value("Id", Nothing) = ""
            dbp.Value("Name", Nothing) = QT("(None)", False, "", "")
            dbp.ToStringName = "Name"
            cmbTenantId.Items.Add(dbp)
            For Each dbp In gTenants
                dbp.ToStringName = "Name"
                cmbTenantId.Items.Add(dbp)
            Next
            ' A TenantId of "*" leaves the tenant combo with nothing selected.
            If m_Entity.Value("TenantId", Nothing) <> "*" Then SetComboId(cmbTenantId, m_Entity.Value("TenantId", Nothing))
            lcmbTenant.Visible = True
            cmbTenantId.Visible = True
        End If

        ' Without "-beta" on the command line, the image panel is hidden and Panel3 is widened to
        ' the right edge of Panel1.
        If (InStr(Command(), "-beta") = 0) Then
            Panel3.Width = Panel1.Width - Panel3.Left
            pnlImage.Visible = False
        End If

        ' Show previously selected photo
        If Len(m_Entity.Value("Photo", Nothing)) > 1 Then
            Dim sFN As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\UC\" & m_Entity.Value("Photo", Nothing)
            ' The photo is downloaded and shown only when the joined path resolves inside the UC
            ' folder. A name such as "..\x.png" resolves outside it and is ignored.
            If IsInFolder(sFN, Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\UC") Then
                If Not Exist(sFN) Then
                    ' MkDir errors, for example when the folder already exists, are ignored, and
                    ' error handling then goes back to eh.
                    On Error Resume Next
                    MkDir(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\UC")
                    On Error GoTo eh
                    gSession.DownloadFile(m_Entity.Value("Photo", Nothing), sFN)
                End If
                ShowPhoto(sFN)
            End If
        End If

        Exit Sub
eh:
        DealError(Err.Description + "  @  editUser.DrawValues")
        Resume Next
    End Sub

    ''' <summary>
    ''' Both paths are made absolute and the base gets a trailing backslash, so "C:\Data\UC2\a.png"
    ''' does not match "C:\Data\UC". Any exception, such as invalid path characters, gives False.
    ''' </summary>
    Private Function IsInFolder(sPath As String, sDir As String) As Boolean
        Try
            Dim sFull As String = System.IO.Path.GetFullPath(sPath)
            Dim sBase As String = System.IO.Path.GetFullPath(sDir).TrimEnd("\"c) + "\"
            Return sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Shows a copy of the image, so the file is not kept open; the photo shown before is freed once the new one has loaded.</summary>
    Private Sub ShowPhoto(sPath As String)
        Dim oldImg As Image = picImage.Image
        Using img As Image = Image.FromFile(sPath)
            picImage.Image = New Bitmap(img)
        End Using
        If oldImg IsNot Nothing Then oldImg.Dispose()
    End Sub

    Private Sub cmb_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTenantId.SelectedIndexChanged
        On Error GoTo eh
        ' Mid from position 4 drops the "cmb" prefix, so "cmbTenantId" becomes "TenantId".
        Dim sF As String = Mid(sender.name, 4)

        ' Id is read late-bound from the selected dbPacket. If nothing is selected, the access
        ' fails and is reported through eh.
        m_NewValues.Value(sF, True) = CType(sender, ComboBox).SelectedItem.Id

        Exit Sub
eh:
        DealError(Err.Description + "  @  editUser.cmb_SelectedIndexChanged")
        Resume Next
    End Sub

    Private Sub txt_TextChanged(sender As Object, e As EventArgs) Handles txtName.TextChanged, txtPassword.TextChanged, txtEmail.TextChanged, txtCurrentTel.TextChanged, txtDDI.TextChanged, txtDeskDevice.TextChanged, txtSecondDevice.TextChanged, txtMobileDevice.TextChanged, txtSoftPassword.TextChanged, txtHome.TextChanged, txtMobile.TextChanged, txtShortName.TextChanged, cmbDepartment.TextChanged
        On Error GoTo eh

        Dim sF As String = Mid(sender.name, 4)
        ' Only the soft password is stored encoded. The other fields, including cmbDepartment,
        ' store the displayed text, so a department is saved by its shown name.
        If UCase(sF) = "SOFTPASSWORD" Then
            m_NewValues.Value(sF, True) = EncodeText(sender.Text)
        Else
            m_NewValues.Value(sF, True) = sender.Text
        End If

        Exit Sub
eh:
        DealError(Err.Description + "  @  editUser.txt_TextChanged")
        Resume Next
    End Sub

    Private Sub cmb_TextChanged(sender As Object, e As EventArgs) Handles cmbPolicyId.SelectedIndexChanged, cmbADSync.SelectedIndexChanged
        On Error GoTo eh

        Dim sF As String = Mid(sender.name, 4)
        ' The policy and AD combos share this handler, so the enabled state of the phone fields is
        ' recomputed after either one changes.
        m_NewValues.Value(sF, True) = CType(sender, ComboBox).SelectedItem.id
        ' The "FromAD" item is "Fetch data from Active Directory".
        ' While it is selected, the phone number fields are read-only.
        txtDeskDevice.Enabled = Not (cmbADSync.SelectedIndex >= 0 AndAlso cmbADSync.SelectedItem.Id = "FromAD")
        txtSecondDevice.Enabled = txtDeskDevice.Enabled
        txtMobileDevice.Enabled = txtDeskDevice.Enabled
        txtDDI.Enabled = txtDeskDevice.Enabled
        txtHome.Enabled = txtDeskDevice.Enabled
        txtMobile.Enabled = txtDeskDevice.Enabled

        Exit Sub
eh:
        DealError(Err.Description + "  @  editUser.cmb_TextChanged")
        Resume Next
    End Sub

    Private Sub chk_CheckStateChanged(sender As Object, e As EventArgs) Handles chkDisabled.CheckStateChanged, chkPrivacy.CheckStateChanged, chkHide.CheckStateChanged, chkSelMobile.CheckStateChanged, chkSelSoftphone.CheckStateChanged, chkSelDeskphone.CheckStateChanged, chkCalendar.CheckStateChanged
        On Error GoTo eh

        Dim sF As String = Mid(sender.name, 4)
        ' A checked box stores "1" and an unchecked one stores an empty string, not "0".
        m_NewValues.Value(sF, True) = IIf(sender.checked, "1", "")

        Exit Sub
eh:
        DealError(Err.Description + "  @  editUser.chk_CheckStateChanged")
        Resume Next
    End Sub

    Private Sub editUser_SaveValues() Handles Me.SaveValues
        On Error GoTo eh
        ' Whitespace is trimmed first, so a short name of "   " also cancels the save.
        m_Cancel = (Len(Trim(txtShortName.Text)) = 0)

        Exit Sub
eh:
        DealError(Err.Description + "  @  editUser.editUser_SaveValues")
        Resume Next
    End Sub

    Private Sub btnSelectImage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles btnSelectImage.LinkClicked
        On Error GoTo eh
        Dim xml As New XmlDocument()
        Dim dR As DialogResult
        Dim res As dbResult

        dlg.Filter = QT("Picture file", False, "", "") + "|*.png;*.jpg;*.jpeg;*.bmp"
        dlg.Title = QT("Upload file", False, "", "")
        dR = dlg.ShowDialog

        ' Only Cancel stops here; any other dialog result goes on to the checks below.
        If dR = DialogResult.Cancel Then Return

        If Not Exist(dlg.FileName) Then
            MsgBox(QT("Cannot find file: <1>", False, dlg.FileName, ""), MsgBoxStyle.Exclamation, gAppDisplayName)
            Return
        End If

        ' The limit is 2,000,000 bytes, and a file of exactly that size is still uploaded.
        If FileLen(dlg.FileName) > 1000000 * 2 Then
            MsgBox(QT("The file is too large to upload", False, "", ""), MsgBoxStyle.Exclamation, gAppDisplayName)
            Return
        End If

        ' The file name the server returns in the result is what gets stored as Photo, not the
        ' local path.
        res = gSession.UploadFile(dlg.FileName, True)

        If Not res.Success Then
            MsgBox(QT("Upload unsuccessful", False, "", "") + ": " + res.ErrorText, MsgBoxStyle.Exclamation, gAppDisplayName)
            Return
        End If

        m_NewValues.Value("Photo", Nothing) = res.Value("Filename", Nothing)

        ' The local file is shown directly, so no download is needed right after an upload.
        ShowPhoto(dlg.FileName)
        ' The OK button's handler is called with no sender or event arguments, so the new photo
        ' goes through the same path as a click on OK.
        OK_Button_Click(Nothing, Nothing)

        Exit Sub
eh:
        DealError(Err.Description + "  @  editUser.btnSelectImage_LinkClicked")
        Resume Next
    End Sub

End Class
