' Modal edit dialogs share one form, each shown through its own Show method: a list of
' availability enter or exit actions, a single availability action, an extension record and a user
' record. Each Show method translates the form, shows only its own panel, fills the controls from
' a dbPacket and blocks in ShowDialogRtl. On OK it writes the control values back into a packet
' and returns it. The extension and user dialogs also save that packet through gSession.dbSet.
' Cancel returns Nothing. Runtime errors go to DealError tagged with the method name, and
' execution then resumes at the next statement.
Imports UCClient

Partial Public Class frmEdit
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Sets DialogResult before closing because each Show method reads DialogResult after
    ''' ShowDialogRtl returns to decide whether to keep the edits.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        m_Quit = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' A Cancel result makes the calling Show method return Nothing and discard every edit made in
    ''' the dialog.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        m_Quit = True
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Loads the sub-packets of xConfig as grid rows, lets the user edit them, then rebuilds a
    ''' fresh packet with keys Action1..ActionN and a generated Description.
    ''' </summary>
    Public Function ShowEnterExitAvailability(ByVal sAvailability As String, ByVal bEnter As Boolean, ByVal xConfig As dbPacket) As dbPacket

        ' On any runtime error, DealError reports it with this method's name and Resume Next
        ' continues with the following statement.
        On Error GoTo ErrorHandler

        Dim ActivityAction As dbPacket

        If xConfig Is Nothing Then xConfig = New dbPacket()

        Translate(Me)
        Me.HelpId = frmHelp.HelpPage.PcSettingsAvailability
        pnlAvailabilityEnter.Visible = True
        ' Builds a title such as "On enter: <availability text>", choosing the prefix from bEnter.
        Me.Text = QT(IIf(bEnter, "On enter", "On exit")) & ": " & QT(UCDatabase.GetText("Availability", sAvailability))
        ' Sizes the form to the visible panel plus a fixed 90 pixels.
        Me.Height = pnlAvailabilityEnter.Height + 90
        ' The branding key is "Availability-" plus the availability name, and the database text
        ' for the same state is the second argument.
        Me.txtAState.Text = QT(GetBrandingText("Availability-" & sAvailability, UCDatabase.GetText("Availability", sAvailability)))

        ' SubPacket is indexed from 1 here, so an empty xConfig adds no rows.
        For i As Integer = 1 To xConfig.Count
            ActivityAction = xConfig.SubPacket(i).Clone
            ' Invalid sub-packets and the stored DESCRIPTION entry (matched in any case) are
            ' skipped, because the description is regenerated on save.
            If Not ActivityAction.Valid Then
            ElseIf UCase(ActivityAction.Name) = "DESCRIPTION" Then
            Else
                ' Adds a row and selects it so that SelectedRows(0) is the new row when its Tag is
                ' set and btn_Click runs.
                grdAvailability.Rows(grdAvailability.Rows.Add).Selected = True
                grdAvailability.SelectedRows(0).Tag = ActivityAction
                btn_Click(Nothing, Nothing)
            End If
        Next

        ShowDialogRtl()
        If DialogResult = System.Windows.Forms.DialogResult.Cancel Then Return Nothing

        ' Starts a new packet, so previous entries, including the old Description, are not carried
        ' into the result.
        xConfig = New dbPacket
        Dim sDescr = ""
        ' Grid rows are 0-based while the Action keys start at 1, hence n - 1.
        For n = 1 To grdAvailability.Rows.Count
            ActivityAction = grdAvailability.Rows(n - 1).Tag
            xConfig.SubPacket("Action" & n) = ActivityAction.Clone
            ' Each row adds ", <Action>" and then " (<remaining fields>)". The Action value is
            ' cleared only after the clone is stored so that it is left out of the bracketed text.
            sDescr = sDescr & ", " & QT(Proper(ActivityAction.Value("Action")))
            ActivityAction.Value("Action") = ""
            sDescr = sDescr & " (" & ActivityAction.TranslatedDebugOutput(gTranslate) & ")"
        Next
        ' Mid from position 3 drops the leading ", ". For example, ", A (x), B (y)" becomes "A
        ' (x), B (y)".
        xConfig.Value("Description") = Mid(sDescr, 3)
        Return xConfig

ExitFunction:
        Exit Function

ErrorHandler:
        DealError(Err.Description & " @ frmEdit.ShowEnterExitAvailability")
        Resume Next
    End Function
    ''' <summary>
    ''' Edits one availability action: its action type, its target device and up to three extra
    ''' values held in controls whose Tag names the packet key.
    ''' </summary>
    Public Function ShowAvailabilityAction(ByVal xConfig As dbPacket) As dbPacket

        On Error GoTo ErrorHandler

        If xConfig Is Nothing Then xConfig = New dbPacket()
        ' Device choices beyond Deskphone are offered only when both the branding flag and the
        ' packet's own NoDeviceSelection flag are false.
        Dim bDevices As Boolean = IsFalse(GetBrandingText("NoDeviceSelection", "0")) And IsFalse(xConfig.Value("NoDeviceSelection", "0"))
        ' A process whose module name starts with "Operator." in any case, for example
        ' "Operator.exe", never gets the extra device choices.
        If UCase(Strings.Left(Process.GetCurrentProcess.MainModule.ModuleName, 9)) = "OPERATOR." Then bDevices = False

        ' Kept in m_Config so that the stored Device value can be read when the device combo is
        ' set below.
        m_Config = xConfig
        Dim port As dbPacket

        Translate(Me)
        Me.HelpId = frmHelp.HelpPage.PcSettingsAvailability
        pnlAvailabilityAction.Visible = True
        Me.Text = QT("Availability action")
        Me.Height = pnlAvailabilityAction.Height + 90

        port = New dbPacket
        port.Value("Name") = QT("Forward")
        port.Value("Id") = "FORWARD"
        port.ToStringName = "Name"
        cmbAvailAction.Items.Add(port)
        port = New dbPacket
        port.Value("Name") = QT("Delayed forward")
        port.Value("Id") = "DELAYED"
        port = New dbPacket
        port.Value("Name") = QT("Do not disturb")
        port.Value("Id") = "DND"
        port.ToStringName = "Name"
        cmbAvailAction.Items.Add(port)
        port = New dbPacket
        port.Value("Name") = QT("Ringer volume")
        port.Value("Id") = "VOLUME"
        port = New dbPacket
        port.Value("Name") = QT("Preferred device")
        port.Value("Id") = "PREFERRED"
        ' The Preferred device action is listed only when device selection is allowed.
        If bDevices Then
            port.ToStringName = "Name"
            cmbAvailAction.Items.Add(port)
        End If
        port = New dbPacket
        port.Value("Name") = QT("Feature code")
        port.Value("Id") = "FEATURE"
        port.ToStringName = "Name"
        cmbAvailAction.Items.Add(port)
        port = New dbPacket
        port.Value("Name") = QT("Absence text")
        port.Value("Id") = "ABSENCE"
        port.ToStringName = "Name"
        cmbAvailAction.Items.Add(port)
        port = New dbPacket
        port.Value("Name") = QT("Send message")
        port.Value("Id") = "MESSAGE"
        port.ToStringName = "Name"
        cmbAvailAction.Items.Add(port)

        ' Deskphone is always the first device entry, so index 0 is a valid fallback even when no
        ' other devices are added.
        port = New dbPacket
        port.Value("Name") = QT("Deskphone")
        port.Value("Id") = "DESKPHONE"
        port.ToStringName = "Name"
        cmbDevice.Items.Add(port)
        If bDevices Then
            port = New dbPacket
            port.Value("Name") = QT("Deskphone") & " 2"
            port.Value("Id") = "DESKPHONE2"
            port.ToStringName = "Name"
            cmbDevice.Items.Add(port)
            port = New dbPacket
            port.Value("Name") = QT("Mobile")
            port.Value("Id") = "MOBILE"
            port.ToStringName = "Name"
            cmbDevice.Items.Add(port)
            port = New dbPacket
            port.Value("Name") = QT("Softphone")
            port.Value("Id") = "SOFTPHONE"
            port.ToStringName = "Name"
            cmbDevice.Items.Add(port)
        End If
        ' When the stored Device matches no entry, SelectedIndex stays -1 and the next line
        ' selects the first item.
        SetComboId(cmbDevice, m_Config.Value("Device", "Deskphone"))
        If cmbDevice.SelectedIndex = -1 Then cmbDevice.SelectedIndex = 0

        ' The action combo falls back to its first entry in the same way when the stored Action is
        ' not found.
        SetComboId(cmbAvailAction, xConfig.Value("Action"))
        If cmbAvailAction.SelectedIndex = -1 Then cmbAvailAction.SelectedIndex = 0

        ShowDialogRtl()
        If DialogResult = System.Windows.Forms.DialogResult.Cancel Then Return Nothing

        ' Each extra control is written only if its Tag holds a key name, and that Tag is used as
        ' the packet key.
        If Len(AATextbox.Tag) > 0 Then xConfig.Value(AATextbox.Tag) = AATextbox.Text
        If Len(AATextbox2.Tag) > 0 Then xConfig.Value(AATextbox2.Tag) = AATextbox2.Text
        If Len(AACombo.Tag) > 0 Then xConfig.Value(AACombo.Tag) = AACombo.Text
        ' SelectedItem is one of the dbPacket entries added above, so Id is its "Id" value, such
        ' as FORWARD or DND.
        xConfig.Value("Action") = cmbAvailAction.SelectedItem.Id
        xConfig.Value("Device") = cmbDevice.SelectedItem.Id

        Return xConfig

ExitFunction:
        Exit Function

ErrorHandler:
        DealError(Err.Description & " @ frmEdit.ShowAvailabilityAction")
        Resume Next
    End Function

    ''' <summary>
    ''' Edits an extension record, then saves it to the DEVICE table by its Id and returns the
    ''' updated packet.
    ''' </summary>
    Public Function ShowExtensionDialog(ByVal xConfig As dbPacket) As dbPacket

        On Error GoTo ErrorHandler

        Dim port As dbPacket

        Translate(Me)
        Me.HelpId = frmHelp.HelpPage.OperatorPresence
        Me.Text = QT("Extension")

        ' Without an Id there is no record to filter on for the save, and without gSession there
        ' is no session to save through, so the dialog is not shown.
        If xConfig Is Nothing OrElse Len(xConfig.Id) = 0 Then Return Nothing
        If gSession Is Nothing Then Return Nothing


        txtEShortname.Text = xConfig.Value("ShortName")
        txtEName.Text = xConfig.Value("Name")
        txtEDepartment.Text = xConfig.Value("Department")
        txtEDDI.Text = xConfig.Value("DDI")

        ' Cleared first so that repeated calls on the same form do not duplicate the availability
        ' entries.
        cmbEAvailability.Items.Clear()
        port = New dbPacket
        port.Value("Name") = QT(UCDatabase.GetText("Availability", "AVAILABLE"))
        port.Value("Id") = "AVAILABLE"
        port.ToStringName = "Name"
        cmbEAvailability.Items.Add(port)
        port = New dbPacket
        port.Value("Name") = QT(UCDatabase.GetText("Availability", "BUSY"))
        port.Value("Id") = "BUSY"
        port.ToStringName = "Name"
        cmbEAvailability.Items.Add(port)
        port = New dbPacket
        port.Value("Name") = QT(UCDatabase.GetText("Availability", "AWAY"))
        port.Value("Id") = "AWAY"
        port.ToStringName = "Name"
        cmbEAvailability.Items.Add(port)
        port = New dbPacket
        port.Value("Name") = QT(UCDatabase.GetText("Availability", "BREAK"))
        port.Value("Id") = "BREAK"
        port.ToStringName = "Name"
        cmbEAvailability.Items.Add(port)
        port = New dbPacket
        port.Value("Name") = QT(UCDatabase.GetText("Availability", "UNAVAILABLE"))
        port.Value("Id") = "UNAVAILABLE"
        port.ToStringName = "Name"
        cmbEAvailability.Items.Add(port)
        port = New dbPacket
        port.Value("Name") = QT(UCDatabase.GetText("Availability", "HOLIDAY"))
        port.Value("Id") = "HOLIDAY"
        port.ToStringName = "Name"
        cmbEAvailability.Items.Add(port)
        ' An unknown or empty stored availability falls back to the first entry, AVAILABLE.
        SetComboId(cmbEAvailability, xConfig.Value("Availability"))
        If cmbEAvailability.SelectedIndex = -1 Then cmbEAvailability.SelectedIndex = 0

        txtEMessage.Text = xConfig.Value("AbsenceText")
        txtENotes.Text = xConfig.Value("Notes")

        pnlExtensionPage.Visible = True
        Me.Height = pnlExtensionPage.Height + 90

        ShowDialogRtl()
        If DialogResult = System.Windows.Forms.DialogResult.Cancel Then Return Nothing

        ' ShortName is written with the one-argument form, while the other fields pass True as a
        ' second argument.
        xConfig.Value("ShortName") = Me.txtEShortname.Text
        xConfig.Value("Name", True) = Me.txtEName.Text
        xConfig.Value("Department", True) = Me.txtEDepartment.Text
        xConfig.Value("DDI", True) = Me.txtEDDI.Text
        xConfig.Value("Availability", True) = Me.cmbEAvailability.SelectedItem.id
        xConfig.Value("AbsenceText", True) = Me.txtEMessage.Text
        xConfig.Value("Notes", True) = Me.txtENotes.Text

        ' Writes the whole packet as XML to the DEVICE record whose Id matches xConfig.Id.
        Dim objResult As dbResult = gSession.dbSet( _
            "DEVICE", _
            New dbFilter("Id", xConfig.Id), _
            xConfig.XmlElement)

        Return xConfig

ExitFunction:
        Exit Function

ErrorHandler:
        DealError(Err.Description & " @ frmEdit.ShowExtensionDialog")
        Resume Next
    End Function
    ''' <summary>
    ''' Edits a user record in the same way as the extension dialog, with extra device,
    ''' current-telephone and email fields, and saves it to the USER table.
    ''' </summary>
    Public Function ShowUserDialog(ByVal xConfig As dbPacket) As dbPacket

        On Error GoTo ErrorHandler

        Dim port As dbPacket

        Translate(Me)
        Me.HelpId = frmHelp.HelpPage.OperatorPresence
        Me.Text = QT("User")

        ' Returns before the dialog is shown when no record Id or no session is available for the
        ' save.
        If xConfig Is Nothing OrElse Len(xConfig.Id) = 0 Then Return Nothing
        If gSession Is Nothing Then Return Nothing

        txtUShortName.Text = xConfig.Value("ShortName")
        txtUName.Text = xConfig.Value("Name")
        txtUDepartment.Text = xConfig.Value("Department")
        txtUDeskphone.Text = xConfig.Value("DeskDevice")
        txtUDeskphone2.Text = xConfig.Value("SecondDevice")
        txtUMobile.Text = xConfig.Value("MobileDevice")
        cmbUCurrentTel.Text = xConfig.Value("CurrentTel")
        txtUEmail.Text = xConfig.Value("Email")

        cmbUAvailability.Items.Clear()
        port = New dbPacket
        port.Value("Name") = QT(UCDatabase.GetText("Availability", "AVAILABLE"))
        port.Value("Id") = "AVAILABLE"
        port.ToStringName = "Name"
        cmbUAvailability.Items.Add(port)
        port = New dbPacket
        port.Value("Name") = QT(UCDatabase.GetText("Availability", "BUSY"))
        port.Value("Id") = "BUSY"
        port.ToStringName = "Name"
        cmbUAvailability.Items.Add(port)
        port = New dbPacket
        port.Value("Name") = QT(UCDatabase.GetText("Availability", "AWAY"))
        port.Value("Id") = "AWAY"
        port.ToStringName = "Name"
        cmbUAvailability.Items.Add(port)
        port = New dbPacket
        port.Value("Name") = QT(UCDatabase.GetText("Availability", "BREAK"))
        port.Value("Id") = "BREAK"
        port.ToStringName = "Name"
        cmbUAvailability.Items.Add(port)
        port = New dbPacket
        port.Value("Name") = QT(UCDatabase.GetText("Availability", "UNAVAILABLE"))
        port.Value("Id") = "UNAVAILABLE"
        port.ToStringName = "Name"
        cmbUAvailability.Items.Add(port)
        port = New dbPacket
        port.Value("Name") = QT(UCDatabase.GetText("Availability", "HOLIDAY"))
        port.Value("Id") = "HOLIDAY"
        port.ToStringName = "Name"
        cmbUAvailability.Items.Add(port)
        ' Uses the same fallback to AVAILABLE as the extension dialog when the stored value is not
        ' listed.
        SetComboId(cmbUAvailability, xConfig.Value("Availability"))
        If cmbUAvailability.SelectedIndex = -1 Then cmbUAvailability.SelectedIndex = 0

        txtUMessage.Text = xConfig.Value("AbsenceText")
        txtUNotes.Text = xConfig.Value("Notes")

        pnlUserPage.Visible = True
        Me.Height = pnlUserPage.Height + 90

        ShowDialogRtl()
        If DialogResult = System.Windows.Forms.DialogResult.Cancel Then Return Nothing

        ' Only AbsenceText and Notes pass True as a second argument here, and the other fields use
        ' the plain form.
        xConfig.Value("ShortName") = Me.txtUShortName.Text
        xConfig.Value("Name") = Me.txtUName.Text
        xConfig.Value("Department") = Me.txtUDepartment.Text
        xConfig.Value("CurrentTel") = Me.cmbUCurrentTel.Text
        xConfig.Value("DeskDevice") = Me.txtUDeskphone.Text
        xConfig.Value("SecondDevice") = Me.txtUDeskphone2.Text
        xConfig.Value("MobileDevice") = Me.txtUMobile.Text
        xConfig.Value("Email") = Me.txtUEmail.Text
        xConfig.Value("Availability") = Me.cmbUAvailability.SelectedItem.id
        xConfig.Value("AbsenceText", True) = Me.txtUMessage.Text
        xConfig.Value("Notes", True) = Me.txtUNotes.Text

        ' Saves the whole packet to the USER record matching xConfig.Id, and the updated packet is
        ' returned to the caller.
        Dim objResult As dbResult = gSession.dbSet( _
            "USER", _
            New dbFilter("Id", xConfig.Id), _
            xConfig.XmlElement)

        Return xConfig

ExitFunction:
        Exit Function

ErrorHandler:
        DealError(Err.Description & " @ frmEdit.ShowUserDialog")
        Resume Next
    End Function

End Class
