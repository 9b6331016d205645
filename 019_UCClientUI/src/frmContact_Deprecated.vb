''' <summary>
''' Shows a contact or company record in a dialog where it can be edited, saved, deleted, dialed, or
''' opened as a web, e-mail or map link. Load reads the record by Id through GetContactData, which
''' also sets m_Table; Save and Delete then write to that table, so Load must run before either of
''' them. When no valid record comes back, a placeholder packet is built so the fields can still be
''' filled. Every handler passes errors to DealError and carries on at the next statement instead of
''' stopping. AddValues lets a caller push a telephone number or a town into the open form.
''' </summary>
Public Class frmContact_Deprecated

    Public Id As String = ""
    Public Packet As UCClient.dbPacket = Nothing
    Dim m_Table As String = "COMPANY"  ' The table the record was read from, where Save and Delete write


#Region "Form Life Cycle"

    Private Sub frmCall_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' On an error, DealError reports it and Resume Next moves on to the following statement,
        ' so one failing control does not stop the rest of the form from filling.
        On Error GoTo ehLoad

        Translate(Me)

        'Hide unneeded tabs
        Me.tabs.TabPages.RemoveAt(1)

        'Retrieve contact data
        If Len(Id) > 0 Then
            ' If GetContactData raises an error, it returns Nothing, and the check below then
            ' builds the fallback packet.
            Packet = Me.GetContactData(Id)
        End If


        If Packet IsNot Nothing AndAlso Packet.Valid Then
            ' Delete is enabled only when a valid record was found and an Id was given, so a new
            ' or missing record cannot be deleted.
            btnDelete.Enabled = Len(Id) > 0
        Else
            'Directory lookup failed, create defaults contact.
            Packet = New UCClient.dbPacket
            ' The fallback keeps the requested Id, so a later Save with that Id still runs dbSet
            ' against it.
            Packet.Value("Id") = Me.Id
            Packet.Value("Contact") = "#" & QT("Deleted")
        End If


        ' The second argument to Value is the default, so a record without a Type shows as
        ' "Contact".
        inpType.Initialize("&Type", "Combo:Contact,Company,Individual", Packet.Value("Type", "Contact"))
        inpName.Initialize("C&ontact", "Textbox", Packet.Value("Contact"))
        inpCompany.Initialize("&Company", "Textbox", Packet.Value("Company"))
        inpTel.Initialize("&Telephone", "Textbox", Packet.Value("Telephone"))
        inpNotes.Initialize("&Notes", "Multiline", Packet.Value("Notes"))

        addTel.Initialize("Telephone", "Add", "")
        addEmail.Initialize("Email", "Add", "")
        addAddress.Initialize("Address", "Add", "")

        pnlAddress.Initialize("Addresses")
        pnlEmail.Initialize("Web and e-mail addresses")
        pnlLocation.Initialize("Location")
        pnlNotes.Initialize("Notes")
        pnlTelephone.Initialize("Telephone numbers")


        'Initialize those fields
        inType.Text = Me.Packet.Value("Type", "Contact")
        txtName.Text = Me.Packet.Value("Contact")
        txtCompany.Text = Me.Packet.Value("Company")
        ' Each of the three phone boxes maps to its own key under Telephone, and Save writes back
        ' to the same keys.
        txtPhone1.Text = Me.Packet.Value("Telephone\Phone1")
        txtPhone2.Text = Me.Packet.Value("Telephone\Phone2")
        txtPhone3.Text = Me.Packet.Value("Telephone\Phone3")
        txtAddress.Text = Me.Packet.Value("Address\Main\Street")
        txtTown.Text = Me.Packet.Value("Address\Main\Town")
        txtZip.Text = Me.Packet.Value("Address\Main\Postalcode")
        txtWeb.Text = Me.Packet.Value("Web")
        txtEmail.Text = Me.Packet.Value("Email")
        txtNotes.Text = Me.Packet.Value("Notes")

        ' The call comes after the fields are filled.
        ShowHelp(Me, 0)


ExitSub:
        Exit Sub

ehLoad:
        DealError(Err.Description & "  @  frmCall.Load")
        Resume Next
    End Sub

#End Region


#Region "Properites"


#End Region


    Private Function GetContactData(ByVal sId As String) As UCClient.dbPacket
        On Error GoTo ehGetExtendedCallInfo

        'Getting data from the session
        Dim xInf As UCClient.dbResult
        ' Only FirstEntity is used, so if several rows match the Id, only the first one is shown.
        xInf = gSession.dbGet("CONTACT", New UCClient.dbFilter("Id", sId))

        ' The CONTACT row is kept when its DirectoryId equals this fixed value or when the lookup
        ' failed. Otherwise the record is read again from COMPANY by Me.Id, which equals sId when
        ' called from Load. A CONTACT row read is saved and deleted in CONTACT.
        If xInf.FirstEntity.Value("DirectoryId") = "10000000-1000-1000-1000-100000000c03" Or Not xInf.Success Then
            ' When the lookup fails, FirstEntity is returned as it is, and m_Table stays
            ' "COMPANY".
            GetContactData = xInf.FirstEntity
            If xInf.Success Then m_Table = "CONTACT"
        Else
            ' This second read replaces xInf, so the CONTACT result is dropped and m_Table keeps
            ' its "COMPANY" value.
            xInf = gSession.dbGet("COMPANY", New UCClient.dbFilter("Id", Me.Id))
            GetContactData = xInf.FirstEntity
        End If


ExitSub:
        Exit Function

ehGetExtendedCallInfo:
        DealError(Err.Description & "  @  frmContact.GetContactData")
        Resume Next
    End Function

#Region "Dialing Buttons"


    Private Sub btnDial1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDial1.Click
        On Error GoTo ehDial
        ' If gDevice does not implement IDeviceTelephony, CType throws, and the handler reports
        ' the error instead of dialing; the number text is passed unchanged.
        CType(gDevice, UCClient.Interfaces.IDeviceTelephony).MakeCall(txtPhone1.Text, "")
ExitSub:
        Exit Sub

ehDial:
        DealError(Err.Description & "  @  frmContact.btnDial1_Click")
        Resume Next
    End Sub

    Private Sub btnDial2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDial2.Click
        On Error GoTo ehDial
        ' Same as btnDial1 but dials the second phone box.
        CType(gDevice, UCClient.Interfaces.IDeviceTelephony).MakeCall(txtPhone2.Text, "")
ExitSub:
        Exit Sub

ehDial:
        DealError(Err.Description & "  @  frmContact.btnDial2_Click")
        Resume Next
    End Sub

    Private Sub btnDial3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDial3.Click
        On Error GoTo ehDial
        ' Same as btnDial1 but dials the third phone box.
        CType(gDevice, UCClient.Interfaces.IDeviceTelephony).MakeCall(txtPhone3.Text, "")
ExitSub:
        Exit Sub

ehDial:
        DealError(Err.Description & "  @  frmContact.btnDial3_Click")
        Resume Next
    End Sub

#End Region

    Private Sub inpType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles inType.SelectedIndexChanged
        On Error GoTo ehTypeChange

        'Make sure that we only show what should be shown
        Select Case UCase(Me.inType.Text)
            ' Each case sets the visibility of every panel it touches, so switching types never
            ' leaves a panel from the previous type showing. Values that match no case leave the
            ' panels unchanged.
            Case "COMPANY"
                pnlName.Visible = False
                pnlCompany.Visible = True
                pnlWeb.Visible = True
                pnEmail.Visible = False

            Case "CONTACT"
                pnlName.Visible = True
                pnlCompany.Visible = True
                pnlWeb.Visible = False
                pnEmail.Visible = True

            Case "INDIVIDUAL"
                pnlName.Visible = True
                pnlCompany.Visible = False
                pnEmail.Visible = True
                pnlWeb.Visible = False

        End Select

ExitSub:
        Exit Sub

ehTypeChange:
        DealError(Err.Description & "  @  frmContact.inpType_SelectedIndexChanged")
        Resume Next
    End Sub

#Region "Buttons"

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        On Error GoTo ehSaveClose
        ' Closes without writing anything, so any edits are discarded.
        Me.Close()
ExitSub:
        Exit Sub

ehSaveClose:
        DealError(Err.Description & "  @  frmContact.btnCancel_Click")
        Resume Next
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        On Error GoTo ehSaveClose

        Dim res As UCClient.dbResult
        ' Starting from a copy of the loaded packet's XML carries over any stored fields that the
        ' form does not show.
        Dim xVal As UCClient.dbValues = New UCClient.dbValues(Me.Packet.XmlElement(""))
        ' The Id is cleared in the values, and the record to update is chosen by the Id filter in
        ' dbSet instead.
        xVal.Value("Id") = ""
        xVal.Value("Type", True) = Me.inType.Text
        xVal.Value("Contact", True) = Me.txtName.Text
        xVal.Value("Company", True) = Me.txtCompany.Text
        xVal.Value("Telephone\Phone1", True) = Me.txtPhone1.Text
        xVal.Value("Telephone\Phone2", True) = Me.txtPhone2.Text
        xVal.Value("Telephone\Phone3", True) = Me.txtPhone3.Text
        xVal.Value("Address\Main\Street", True) = Me.txtAddress.Text
        xVal.Value("Address\Main\Town", True) = Me.txtTown.Text
        xVal.Value("Address\Main\PostalCode", True) = Me.txtZip.Text
        xVal.Value("Web", True) = Me.txtWeb.Text
        xVal.Value("Email", True) = Me.txtEmail.Text
        xVal.Value("Notes", True) = Me.txtNotes.Text


        ' An empty Id creates a new COMPANY record. Otherwise dbSet updates by Id, in the table the
        ' record was read from, and passes the CanCreate option.
        If (Len(Me.Id) = 0) Then
            res = gSession.dbCreate("COMPANY", xVal)
        Else
            ' Because m_Table is set in GetContactData, a record read from CONTACT is written back
            ' to CONTACT, not COMPANY.
            res = gSession.dbSet(m_Table, New UCClient.dbFilter("Id", Me.Id), xVal, New UCClient.dbOptions("CanCreate"))
        End If

        ' The form closes only when the create or set succeeds, so a failed save keeps the edits.
        If res IsNot Nothing AndAlso res.Success Then
            Me.Close()
        Else
            ' This branch also runs when dbCreate or dbSet raised an error, because Resume Next
            ' leaves res as Nothing.
            MsgBox(QT("Could not save"), MsgBoxStyle.Exclamation, gAppDisplayName)
        End If

ExitSub:
        Exit Sub

ehSaveClose:
        DealError(Err.Description & "  @  frmContact.btnSave_Click")
        Resume Next
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        On Error GoTo ehDelete

        ' DefaultButton2 makes No the default, so pressing Enter does not delete.
        If MsgBox(QT("Are you sure you want to delete?"), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, gAppDisplayName) = MsgBoxResult.Yes Then
            Dim res As UCClient.dbResult = gSession.dbDelete(m_Table, New UCClient.dbFilter("Id", Me.Id))
            ' The form closes whether or not the delete succeeded; res is not checked.
            Me.Close()
        End If
ExitSub:
        Exit Sub

ehDelete:
        DealError(Err.Description & "  @  frmContact.btnDelete_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' One handler serves three buttons and tells them apart by the sender's control name, compared
    ''' in upper case.
    ''' </summary>
    Private Sub btnWeb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWeb.Click, btnEmail.Click, btnZip.Click
        On Error GoTo ehWeb

        Dim link As String = ""

        Select Case UCase(sender.name)
            Case "BTNWEB"
                link = txtWeb.Text
                If Len(link) > 0 And UCase(Mid(link, 1, 7)) <> "HTTP://" And UCase(Mid(link, 1, 8)) <> "HTTPS://" Then
                    link = "HTTP://" & link
                End If
            Case "BTNEMAIL"
                link = txtEmail.Text
                If Len(link) > 0 Then
                    link = "mailto:" & link
                End If
            Case "BTNZIP"
                link = txtZip.Text
                If Len(link) > 0 Then
                    ' The postal code is URL-encoded before it is appended as the map search
                    ' query, so spaces and symbols survive the query string.
                    link = "http://maps.yahoo.com/#mvt=m&zoom=17&q1=" & System.Web.HttpUtility.UrlEncode(link)
                End If
        End Select

        If Len(link) > 0 Then
            ' Process.Start hands the link to the shell, which opens the default browser or mail
            ' program; an empty box does nothing.
            Process.Start(link)
        End If

ExitSub:
        Exit Sub

ehWeb:
        DealError(Err.Description & "  @  frmContact.btnWeb_Click")
        Resume Next
    End Sub

#End Region


    Public Sub AddValues(ByVal xNewValues As UCClient.dbPacket)
        On Error GoTo AddError

        ' A number goes into the first empty phone box. For example, if Phone1 is filled and
        ' Phone2 is empty, it lands in Phone2. Only when all three are filled is the user told it
        ' could not be added.
        If xNewValues.HasValue("Tel") Then
            If Len(txtPhone1.Text) = 0 Then
                txtPhone1.Text = xNewValues.Value("Tel")
            ElseIf Len(txtPhone2.Text) = 0 Then
                txtPhone2.Text = xNewValues.Value("Tel")
            ElseIf Len(txtPhone3.Text) = 0 Then
                txtPhone3.Text = xNewValues.Value("Tel")
            Else
                MsgBox(QT("Could not add number"), MsgBoxStyle.Exclamation, gAppDisplayName)
            End If
        End If

        If xNewValues.HasValue("Town") Then
            ' The town always replaces whatever text the box already holds.
            txtTown.Text = xNewValues.Value("Town")
        End If


ExitSub:
        Exit Sub

AddError:
        DealError(Err.Description & "  @  frmContact.AddValues")
        Resume Next
    End Sub

    Private Sub inpType_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles inpType.Changed
        On Error GoTo ehChange

        'Make sure that we only show what should be shown
        Select Case UCase(Me.inpType.Value)
            Case "COMPANY"
                Me.inpCompany.Visible = True
                Me.inpName.Visible = False

            Case "INDIVIDUAL"
                Me.inpCompany.Visible = False
                Me.inpName.Visible = True

            ' Covers "Contact" and any other value, so both inputs show.
            Case Else
                Me.inpCompany.Visible = True
                Me.inpName.Visible = True
        End Select

ExitSub:
        Exit Sub

ehChange:
        DealError(Err.Description & "  @  frmContact.inpType_Changed")
        Resume Next
    End Sub


End Class
