' Edits a user profile's "Settings" packet as a tree of nodes. ShowCreate copies the given
' entity's name and settings into m_Entity, and DrawValues copies m_Entity's Settings into
' m_NewValues and rebuilds the tree from it through the recursive AddChildNodes. Each node's Tag
' holds the packet it shows, so edit, rename and remove act on that packet. Merge folds another
' chosen USERPROFILE's Settings into m_NewValues, copies the result back to m_Entity and redraws.
' Every handler shares one error pattern that reports the failure and resumes at the next
' statement.
Imports UCClient


Public Class editUserProfile

  Public Sub ShowCreate(ByVal xEntity As dbPacket)
    ' On an error, control jumps to Err_, DealError reports it with the method's name, and Resume
    ' Next continues after the failing statement; GoTo Cont_ skips the handler on the normal path.
    On Error GoTo Err_
    GoTo Cont_
Err_:
    DealError(Err.Description & "  @  editUserProfile.Create")
    Resume Next
Cont_:

    ' The new m_Entity holds only Name and Settings taken from xEntity.
    m_Entity = New UCClient.dbPacket("Values")
    m_Type = "USERPROFILE"
    m_Entity.Value("Name") = xEntity.Value("Name")
    m_Entity.SubPacket("Settings", True) = xEntity.SubPacket("Settings")

    txtName.Text = xEntity.Value("Name")
    editUserProfile_DrawValues()
    Me.Show()

  End Sub
  Private Sub editUserProfile_DrawValues() Handles Me.DrawValues
    On Error GoTo Err_
    GoTo Cont_
Err_:
    DealError(Err.Description & "  @  editUserProfile.DrawValues")
    Resume Next
Cont_:
    ' Position the panel in the 1st tab
    Panel1.Parent = TabPage1
    Panel1.Location = New Point(0, 0)
    TabPage1.Text = "User settings"
    Me.Text = Replace(Me.Text, "Userprofile", "User settings")

    tvwSettings.Nodes.Clear()
    Dim tn As TreeNode
    tn = tvwSettings.Nodes.Add("Settings")
    If Not m_Entity Is Nothing Then
      ' Every redraw resets m_NewValues' Settings from m_Entity, or to an empty packet when there
      ' is no entity.
      m_NewValues.SubPacket("Settings", True) = m_Entity.SubPacket("Settings")
    Else
      m_NewValues.SubPacket("Settings", True) = New dbPacket
    End If

    AddChildNodes(tn, m_NewValues.SubPacket("Settings"))
    tn.Expand()

    ' Remove the second tab
    If Tabs.TabPages.Count > 1 Then Tabs.TabPages.Remove(Tabs.TabPages.Item(1))

  End Sub

  Sub AddChildNodes(ByVal tn As TreeNode, ByVal xSettings As dbPacket)
    On Error GoTo Err_
    GoTo Cont_
Err_:
    DealError(Err.Description & "  @  editUserProfile.AddChildNodes")
    Resume Next
Cont_:
    Dim n As TreeNode
    Dim i As dbPacket
    Dim sPath As String
    For Each i In xSettings.SubPackets
      ' A packet with no children is shown as Name=value. Because sPath includes the "=", a
      ' 45-character value gives 46 characters, which are cut to the first 40 followed by "...".
      If i.Count = 0 Then
        sPath = "=" & i.ToString
        If Len(sPath) > 40 Then sPath = Mid(sPath, 1, 40) & "..."
        n = tn.Nodes.Add(i.Name & sPath)
      Else
        n = tn.Nodes.Add(i.Name)
        AddChildNodes(n, i)
      End If

      ' The Tag links the node to its packet, which the edit, rename and remove handlers read
      ' back.
      n.Tag = i
    Next
  End Sub
  Private Sub txt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
    On Error GoTo Err_
    GoTo Cont_
Err_:
    DealError(Err.Description & "  @  editUserProfile.txt_TextChanged")
    Resume Next
Cont_:
    ' The field name is the control's name without its first three characters, so txtName writes
    ' the "Name" value.
    Dim sField As String = Mid(sender.name, 4)

    m_NewValues.Value(sField, True) = sender.text

  End Sub


  Private Sub btnMerge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMerge.Click
    On Error GoTo Err_
    GoTo Cont_
Err_:
    DealError(Err.Description & "  @  editUserProfile.btnMerge_Click")
    Resume Next
Cont_:
    Dim dbr As dbResult
    Dim sId As String

    dbr = UCClientUI.UCClientUi.SelectEntity("USERPROFILE", "Select a profile to merge with", Nothing)
    If Not dbr.Success Then Exit Sub
    sId = dbr.FirstEntity.Id
    dbr = gSession.dbGet("USERPROFILE", New dbFilter("Id", sId), New dbFields("Settings"))
    If Not dbr.Success Then
      MsgBox(QT("Could not merge profiles", False, "", ""), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)
      Exit Sub
    End If

    m_NewValues.SubPacket("Settings", True).Merge(dbr.FirstEntity.SubPacket("Settings"), False)
    If m_Entity Is Nothing Then m_Entity = New dbValues
    ' The merged settings are copied back to m_Entity because the redraw that follows reloads the
    ' tree from m_Entity.
    m_Entity.SubPacket("Settings", True) = m_NewValues.SubPacket("Settings")
    editUserProfile_DrawValues()

  End Sub
  Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
    On Error GoTo Err_
    GoTo Cont_
Err_:
    DealError(Err.Description & "  @  editUserProfile.btnRemove_Click")
    Resume Next
Cont_:
    btnRemove.Enabled = False
    If tvwSettings.SelectedNode Is Nothing Then Exit Sub

    ' The packet is read from the Tag before the node is removed, so it can be detached from its
    ' parent packet.
    Dim xSPack As dbPacket = tvwSettings.SelectedNode.Tag
    xSPack.RemoveFromParent()
    tvwSettings.SelectedNode.Remove()

  End Sub

  Private Sub tvwSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tvwSettings.Click, tvwSettings.AfterSelect
    On Error GoTo Err_
    GoTo Cont_
Err_:
    DealError(Err.Description & "  @  editUserProfile.tvwSettings_Click")
    Resume Next
Cont_:
    btnRemove.Enabled = False
    btnEdit.Enabled = False
    If Not tvwSettings.SelectedNode Is Nothing Then
      If tvwSettings.SelectedNode.Tag Is Nothing Then
      Else
        btnRemove.Enabled = True
        ' Only leaf packets can be edited. The root "Settings" node has no Tag, so it can only be
        ' renamed, and the rename handler then disables itself.
        btnEdit.Enabled = CType(tvwSettings.SelectedNode.Tag, dbPacket).Count = 0
      End If
    End If
    btnRename.Enabled = Not tvwSettings.SelectedNode Is Nothing
  End Sub

  Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
    On Error GoTo Err_
    GoTo Cont_
Err_:
    DealError(Err.Description & "  @  editUserProfile.btnEdit_Click")
    Resume Next
Cont_:
    Dim xValue As dbPacket = Nothing
    xValue = CType(tvwSettings.SelectedNode.Tag, dbPacket)
    If xValue Is Nothing Then
      Exit Sub
    End If

    Dim sValue As String
    sValue = xValue.ToString
    sValue = InputBox(xValue.Name, QT("Enter new value for <1>", False, xValue.Name, ""), sValue)
    ' An empty value, which InputBox also returns on Cancel, leaves the entry unchanged.
    If Len(sValue) = 0 Then Exit Sub
    xValue.InnerText = sValue
    ' The node text is rebuilt untruncated, unlike AddChildNodes.
    tvwSettings.SelectedNode.Text = xValue.Name & "=" & sValue

  End Sub
  Private Sub tvwSettings_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tvwSettings.DoubleClick
    On Error GoTo Err_
    GoTo Cont_
Err_:
    DealError(Err.Description & "  @  editUserProfile.btnEdit_DoubleClick")
    Resume Next
Cont_:
    ' A double click edits only when a leaf is selected.
    If btnEdit.Enabled Then btnEdit_Click(Nothing, Nothing)
  End Sub

  Private Sub btnRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRename.Click
    On Error GoTo Err_
    GoTo Cont_
Err_:
    DealError(Err.Description & "  @  editUserProfile.btnRename_Click")
    Resume Next
Cont_:
    Dim xValue As dbPacket = Nothing
    xValue = CType(tvwSettings.SelectedNode.Tag, dbPacket)
    If xValue Is Nothing Then
      btnRename.Enabled = False
      Exit Sub
    End If

    Dim sName As String
    sName = InputBox(xValue.Name, QT("Enter new name for <1>", False, xValue.Name, ""), xValue.Name)
    If Len(sName) = 0 Then Exit Sub
    xValue.Rename(sName)
    ' A packet that still has children shows only its name, while a leaf shows Name=value.
    If xValue.SubPackets.Count Then
      tvwSettings.SelectedNode.Text = xValue.Name
    Else
      tvwSettings.SelectedNode.Text = xValue.Name & "=" & xValue.ToString
    End If

  End Sub
End Class
