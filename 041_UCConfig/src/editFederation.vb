' Builds and runs an editor for a federation entry: a mode combo decides which of the Domain and
' Server boxes is active and what the notes box says. DrawValues fills the combo, and the text and
' combo handlers copy edits into m_NewValues as they happen. Because the combo handler also fires
' on Domain and Server text changes, the notes stay in step with the typed domain. SaveValues then
' blanks whichever field the chosen mode has disabled.
Imports VB = Microsoft.VisualBasic
Imports UCClient
Partial Public Class editFederation

    Private Sub editFederation_DrawValues() Handles Me.DrawValues
        ' Any runtime error is passed to DealError, tagged with this method's name, and Resume
        ' Next carries on at the following statement. Every handler below uses the same pattern.
        On Error GoTo L0 : GoTo L1
L0:     Call DealError(Err.Description & "  @  editFederation.DrawValues") : Resume Next
L1:     Dim doRequest As Boolean

        Dim xItem As New dbPacket

        ' An entity whose Mode is "REQUEST" in any letter case, for example "Request", gets the
        ' request-style choices. A missing entity counts as not a request.
        doRequest = False
        If Not m_Entity Is Nothing Then
            If VB.UCase(m_Entity.Value("Mode")) = "REQUEST" Then doRequest = True
        End If

        Panel1.Parent = TabPage1 : Panel1.Location = New Point(0, 0) : TabPage1.Text = "Federation"

        ' The Type is set on every draw, whatever the entity held before.
        m_NewValues.Value("Type") = "FEDERATIONDOMAIN"

        ' Clearing first means a repeated draw does not stack duplicate items in the combo.
        cmbMode.Items.Clear()

        If doRequest Then  'adding 'request' mode is only available when adding, and we're not yet editing an old entity
            xItem = New dbPacket("Item", "Id=Request") : xItem.Value("Text") = QT("(Please select)") : xItem.ToStringName = "Text" : cmbMode.Items.Add(xItem)
            xItem = New dbPacket("Item", "Id=Direct") : xItem.Value("Text") = QT("Accept") : xItem.ToStringName = "Text" : cmbMode.Items.Add(xItem)
            xItem = New dbPacket("Item", "Id=Block") : xItem.Value("Text") = QT("Reject") : xItem.ToStringName = "Text" : cmbMode.Items.Add(xItem)
        Else
            xItem = New dbPacket("Item", "Id=Direct") : xItem.Value("Text") = QT("Direct") : xItem.ToStringName = "Text" : cmbMode.Items.Add(xItem)
            xItem = New dbPacket("Item", "Id=Block") : xItem.Value("Text") = QT("Block") : xItem.ToStringName = "Text" : cmbMode.Items.Add(xItem)
        End If

        If Not m_Entity Is Nothing And Not doRequest Then
            SetComboText(cmbMode, m_Entity.Value("Mode"))

            ' A stored mode outside the built-in list, such as "Suspicious", gets its own item
            ' added, so the stored value still shows and survives a save.
            If cmbMode.SelectedIndex = -1 Then
                'it wasn't in the list... so add it right here!!!
                xItem = New dbPacket("Item", "Id=" & m_Entity.Value("Mode")) : xItem.Value("Text") = QT(m_Entity.Value("Mode")) : xItem.ToStringName = "Text" : cmbMode.Items.Add(xItem)

                'now try to set it
                SetComboText(cmbMode, m_Entity.Value("Mode"))
            End If
        Else
            ' New entries and request entries start on the first item, either "(Please select)" or
            ' "Direct".
            cmbMode.SelectedIndex = 0
        End If

    End Sub

    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDomain.TextChanged, txtServer.TextChanged       '<UPGRADE_WARNING: Event was upgraded to a property and may have some usage differences.  Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/upgrade.htm'
        On Error GoTo L0 : GoTo L1
L0:     Call DealError(Err.Description & "  @  editFederation.txt_TextChanged") : Resume Next
L1:     Dim sName As String

        'do the change locally
        sName = VB.Mid(sender.name, 4) 'removes 'txt'
        ' The control name minus its first three letters is the key, so txtDomain writes "Domain"
        ' and txtServer writes "Server".
        m_NewValues.Value(sName, True) = sender.text

    End Sub

    Private Sub cmbMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMode.SelectedIndexChanged, txtDomain.TextChanged, txtServer.TextChanged       '<UPGRADE_WARNING: Event was upgraded to a property and may have some usage differences.  Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/upgrade.htm'
        On Error GoTo L0 : GoTo L1
L0:     Call DealError(Err.Description & "  @  editFederation.cmbMode_SelectedIndexChanged") : Resume Next
' Both boxes are disabled and Trusted is reset before each case, so only the selected mode
' re-enables a field. "Request" matches no case and leaves both disabled.
L1:     txtDomain.Enabled = False
        txtServer.Enabled = False
        m_NewValues.Value("Trusted", True) = "No"

        ' With nothing selected, Mode is left as it was.
        If cmbMode.SelectedIndex = -1 Then Exit Sub

        Select Case DirectCast(cmbMode.SelectedItem, dbPacket).Id
            Case "Direct"
                txtServer.Enabled = True
                m_NewValues.Value("Trusted", True) = "Yes"

                txtNotes.Text = QT("Maintain a direct permanent connection to the specified server. This will automatically accept any reciprocal connections.")
            Case "Block"
                txtDomain.Enabled = True

                txtNotes.Text = QT("Deny any new attempts from either the specified server or domain.")
            Case "Anonymous"
                txtDomain.Enabled = True

                ' The trimmed domain text goes to QT with the message, so the notes follow each
                ' edit of txtDomain.
                txtNotes.Text = QT("Treat any new peer attempts from domains: <1> as a standard request, but change to suspicious if users reject these requests.", False, VB.Trim(txtDomain.Text))
            Case "Suspicious"
                txtDomain.Enabled = True

                txtNotes.Text = QT("Treat any new peer attempts from domains: <1> as suspicious.", False, VB.Trim(txtDomain.Text))
        End Select

        ' Mode is written last and takes the selected item's Id.
        m_NewValues.Value("Mode", True) = DirectCast(cmbMode.SelectedItem, dbPacket).Id

    End Sub

    Private Sub editFederation_SaveValues() Handles Me.SaveValues
        On Error GoTo L0 : GoTo L1
L0:     Call DealError(Err.Description & "  @  editFederation.SaveValues") : Resume Next
L1:
        ' Only the field enabled for the chosen mode keeps its value. Direct keeps Server and
        ' clears Domain; the other modes keep Domain and clear Server.
        If txtServer.Enabled = False Then m_NewValues.Value("Server", True) = ""
        If txtDomain.Enabled = False Then m_NewValues.Value("Domain", True) = ""

    End Sub

End Class
