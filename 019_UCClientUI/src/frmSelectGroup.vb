' Lets the user pick one of their saved groups, each a named list of entries with a short name and
' a name, and manage those groups in a modal dialog. AttemptSelect calls Init to load the current
' user's groups from the EXTRADATA store into the combo box, then shows the form. Choosing a group
' fills the grid from the group's numbered Entry sub-packets. Each grid or group edit is written
' straight back through SaveGroup or a create or delete call. On OK, the selected group packet is
' returned.
Imports UCClient.Common
Imports UCClientUI.UCClientUI
Imports UCClient

Public Class frmSelectGroup
    ''' <summary>
    ''' Id of the session user; stays empty when no user is logged in, and it scopes both loading
    ''' and creating groups.
    ''' </summary>
    Dim m_UserId As String = ""

    ''' <summary>
    ''' Returns SUCCESS with the selected group packet only when the dialog ends with OK and a group
    ''' is selected, saving its grid first. Every other outcome returns FAILURE with ABORTED.
    ''' </summary>
    Public Function AttemptSelect(ByVal sCaption As String, ByVal bAllowCreate As Boolean) As dbResult
        ' Any runtime error jumps to L0, is reported through DealError, and Resume Next carries on
        ' after the failing statement, so the method keeps running rather than throwing.
        On Error GoTo L0 : GoTo L1
L0:
        DealError(Err.Description & "  @  frmSelectGroup.AttemptSelect")
        Resume Next
L1:
        Call Init()
        If (Len(sCaption) = 0) Then
            sCaption = "Select group"
        End If
        ' A blank caption falls back to "Select group" before translation.
        Me.Text = Translate(sCaption, False, "", "")
        'Show form
        Dim nResult As System.Windows.Forms.DialogResult = ShowDialog()
        If (nResult = Windows.Forms.DialogResult.OK And Not cmbGroup.SelectedItem Is Nothing) Then
            SaveGroup()
            Return New dbResult("SUCCESS", DirectCast(cmbGroup.SelectedItem, dbPacket))
        End If
        AttemptSelect = New dbResult("FAILURE", "ABORTED")
    End Function

    Private Sub Init()
        On Error GoTo L0 : GoTo L1
L0:
        DealError(Err.Description & "  @  frmSelectGroup.Init")
        Resume Next
L1:

        btnGroupAdd.Image = libBranding.GetBrandingImage("Add16")
        btnGroupDelete.Image = libBranding.GetBrandingImage("Delete16")
        btnGroupEdit.Image = libBranding.GetBrandingImage("Edit16")

        btnMemberAdd.Image = libBranding.GetBrandingImage("Add16")
        btnMemberDelete.Image = libBranding.GetBrandingImage("Delete16")
        btnMemberEdit.Image = libBranding.GetBrandingImage("Edit16")

        Translate(Me)

        If (gSession.User Is Nothing = False) Then
            m_UserId = gSession.User.Id
        End If
        ' Loads only records whose EntityId is this user, EntityType is US and Type is GROUP.
        Dim R As dbResult = gSession.dbGet("EXTRADATA", New UCClient.dbFilter("EntityId=" & m_UserId & ",EntityType=US,Type=GROUP"))
        'Form controls initialization
        Dim oGroup As dbPacket
        For Each oGroup In R.Entities
            ' Makes each packet display its Name value in the combo box.
            oGroup.ToStringName = "Name"
            cmbGroup.Items.Add(oGroup)
        Next

        ' Selects the first group when any exist; with an empty list this gives -1, which leaves
        ' nothing selected.
        cmbGroup.SelectedIndex = Math.Min(0, cmbGroup.Items.Count - 1)
    End Sub

    ''' <summary>
    ''' All three member buttons share this handler. The action comes from the control name after
    ''' its first nine characters, so "btnMemberDelete" yields "DELETE".
    ''' </summary>
    Private Sub btnMember_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMemberAdd.Click, btnMemberEdit.Click, btnMemberDelete.Click
        On Error GoTo L0 : GoTo L1
L0:
        DealError(Err.Description & "  @  frmSelectGroup.btnMember_Click")
        Resume Next
L1:

        Dim nRowIndex As Integer
        Dim nResult As System.Windows.Forms.DialogResult
        Dim oEntry As dbPacket
        Dim Item As DataGridViewRow
        'Button click event
        Select Case UCase(Mid(sender.name, 10))
            Case "ADD"
                Dim oForm As New frmGroupEntry
                oForm.txtUser.Text = ""
                oForm.txtPassword.Text = ""
                If (gTranslate Is Nothing = False) Then oForm.RightToLeft = gTranslate.RightToLeft
                If (gTranslate Is Nothing = False) Then oForm.RightToLeftLayout = gTranslate.RightToLeft
                nResult = oForm.ShowDialog()
                If (nResult = Windows.Forms.DialogResult.OK) Then
                    oEntry = New dbPacket("Entry")
                    oEntry.Value("ShortName") = oForm.txtUser.Text
                    oEntry.Value("Name") = oForm.txtPassword.Text
                    ' Column 0 holds a blank image, column 1 holds ShortName and column 2 holds
                    ' Name. The row's Tag keeps the packet so Edit can change it later.
                    nRowIndex = Me.Grid.Rows.Add(Resources.resBlank, oEntry.Value("ShortName"), oEntry.Value("Name"))
                    Grid.Rows(nRowIndex).Tag = oEntry
                End If
            Case "EDIT"
                If (Grid.SelectedRows.Count = 0) Then Exit Sub
                ' Edits the first selected row's packet in place and then mirrors the new values
                ' into its cells.
                oEntry = Grid.SelectedRows(0).Tag
                If (oEntry Is Nothing) Then Exit Sub
                Dim oForm As New frmGroupEntry
                oForm.txtUser.Text = oEntry.Value("ShortName")
                oForm.txtPassword.Text = oEntry.Value("Name")
                nResult = oForm.ShowDialog()
                If (nResult = Windows.Forms.DialogResult.OK) Then
                    oEntry.Value("ShortName") = oForm.txtUser.Text
                    oEntry.Value("Name") = oForm.txtPassword.Text
                    Grid.SelectedRows(0).Cells(1).Value = oEntry.Value("ShortName")
                    Grid.SelectedRows(0).Cells(2).Value = oEntry.Value("Name")
                End If
            Case "DELETE"
                For Each Item In Grid.SelectedRows
                    Grid.Rows.Remove(Item)
                Next
        End Select
        ' Persists the grid to the selected group after each action; the Exit Sub paths in Edit
        ' skip this.
        SaveGroup()
    End Sub

    ''' <summary>
    ''' The action is taken from the control name from its ninth character, so "btnGroupAdd" yields
    ''' "ADD".
    ''' </summary>
    Private Sub btnGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGroupAdd.Click, btnGroupEdit.Click, btnGroupDelete.Click
        On Error GoTo L0 : GoTo L1
L0:
        DealError(Err.Description & "  @  frmSelectGroup.btnGroup_Click")
        Resume Next
L1:

        Dim oV As New dbValues
        Dim sName As String
        Dim oGroup As dbPacket
        Dim R As dbResult
        'Button click event
        Select Case UCase(Mid(sender.name, 9))
            Case "ADD"
                sName = InputBox(QT("Name", False, "", ""), QT("Add group", False, "", ""))
                ' An empty input box result, as from cancelling, aborts without creating anything.
                If (Len(sName) = 0) Then Return
                oGroup = New dbPacket("Group")
                oGroup.Value("Name") = sName
                oGroup.ToStringName = "Name"
                oGroup.Value("EntityId") = m_UserId
                oGroup.Value("EntityType") = "US"
                oGroup.Value("Type") = "Group"
                oV.XmlElement("") = oGroup.XmlElement("")
                oV.Rename("Values")
                R = gSession.dbCreate("EXTRADATA", oV)
                ' Stores the Id returned by the create call so later SaveGroup and delete calls
                ' can target this record.
                oGroup.Value("Id") = R.Value("Id")
                ' Selecting the new item raises SelectedIndexChanged, which clears the grid for
                ' the empty group.
                cmbGroup.SelectedIndex = cmbGroup.Items.Add(oGroup)
            Case "EDIT"
                oGroup = DirectCast(cmbGroup.SelectedItem, dbPacket)
                sName = InputBox(QT("Name", False, "", ""), QT("Edit group", False, "", ""), oGroup.Value("Name"))
                If (Len(sName) = 0) Then Return
                oGroup.Value("Name") = sName
                ' Reassigning the same item lets the combo box show the changed name.
                cmbGroup.Items.Item(cmbGroup.SelectedIndex) = oGroup
                SaveGroup()
            Case "DELETE"
                ' Deletes the stored record by Id before removing the group from the list.
                R = gSession.dbDelete("EXTRADATA", New dbFilter("Id", cmbGroup.SelectedItem.Id))
                cmbGroup.Items.Remove(cmbGroup.SelectedItem)
        End Select
    End Sub

    ''' <summary>
    ''' Rewrites the selected group from the grid: row n becomes sub-packet "Entry" &amp; n, and
    ''' Entries holds the row count. For example, two rows give Entry1, Entry2 and Entries=2. The
    ''' whole packet is then sent as "Values" to update the record with the same Id.
    ''' </summary>
    Public Sub SaveGroup()
        Dim nCount As Integer
        On Error GoTo L0 : GoTo L1
L0:
        DealError(Err.Description & "  @  frmSelectGroup.SaveGroup")
        Resume Next
L1:

        Dim R As dbResult
        Dim oV As New dbValues
        Dim oGroup As dbPacket = DirectCast(cmbGroup.SelectedItem, dbPacket)
        Dim Item As DataGridViewRow
        Dim oEntry As dbPacket
        For Each Item In Grid.Rows
            nCount += 1
            oEntry = oGroup.SubPacket("Entry" & nCount, True)
            oEntry.Value("ShortName") = Item.Cells(1).Value
            oEntry.Value("Name") = Item.Cells(2).Value
        Next
        oGroup.Value("Entries") = nCount
        oV.XmlElement("") = oGroup.XmlElement("")
        oV.Rename("Values")
        R = gSession.dbSet("EXTRADATA", New dbFilter("Id", oGroup.Id), oV)
    End Sub

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        On Error GoTo L0 : GoTo L1
L0:
        DealError(Err.Description & "  @  frmSelectGroup.OK_Click")
        Resume Next
L1:

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        On Error GoTo L0 : GoTo L1
L0:
        DealError(Err.Description & "  @  frmSelectGroup.Cancel_Click")
        Resume Next
L1:

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmbGroup_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbGroup.SelectedIndexChanged
        On Error GoTo L0 : GoTo L1
L0:
        DealError(Err.Description & "  @  frmSelectGroup.cmbGroup_SelectedIndexChanged")
        Resume Next
L1:

        Dim I As Integer
        ' With no selection an empty packet is used, so the grid is simply cleared.
        Dim oGroup As dbPacket = DirectCast(cmbGroup.SelectedItem, dbPacket)
        If (oGroup Is Nothing) Then oGroup = New dbPacket
        Dim oEntry As dbPacket
        Me.Grid.Rows.Clear()
        ' Val turns a missing or empty Entries value into 0, so no rows are added. This loop reads
        ' back the numbered sub-packets that SaveGroup writes.
        For I = 1 To Val(oGroup.Value("Entries"))
            oEntry = oGroup.SubPacket("Entry" & I, False)
            Me.Grid.Rows(Me.Grid.Rows.Add(Resources.resBlank, oEntry.Value("ShortName"), oEntry.Value("Name"))).Tag = oEntry
        Next
    End Sub

End Class
